Option Strict On
Option Explicit On

Imports System.Drawing

''' <summary>
''' Const members are copied into every assembly that uses them when that assembly is built, so
''' changing one means rebuilding those assemblies. The non-Const public fields are read at run time
''' and shared by everything in the process, so a change made by one caller is seen by all the
''' others.
''' </summary>
Public Module LorneNex


    ''' <summary>
    ''' This takes its value from ADDSUB_Shift, currently 12. Because it is a Byte, it only compiles
    ''' while that constant stays within 0–255. It is a field, not a Const, so it can be changed at
    ''' run time.
    ''' </summary>
    Public MAX_NUMERO_GRANDEZZE_STRIPCHART As Byte = ADDSUB_Shift
    ''' <summary>
    ''' This is a changeable public field. Its starting value is 30.
    ''' </summary>
    Public CONST_DEFAULT_maxchangesteppercentage As Integer = 30


    'l'app condivide questa costante
    Public Const DATABASEFILELOCKTIMEOUTms As Integer = 5000

#Region "Information Linke"

    '***************************************************************************************

    '#defines per WM_ messages interni all'applicazione

    'ECT_Calibration_Editor
    Public Const ECT_CALIBRATION_EDITING_NOTIFICATION_BASE As Short = 1000
    ''' <summary>
    ''' The bases are 1000, 1100, 1150, 1200 and 1300. Any offset of 50 or more added to 1100
    ''' reaches the silent base.
    ''' </summary>
    Public Const ECT_CALIBRATION_NORMAL_LEAVING_NOTIFICATION_BASE As Short = 1100
    Public Const ECT_CALIBRATION_SILENT_LEAVING_NOTIFICATION_BASE As Short = 1150
    Public Const ECT_CALIBRATION_RESET_NOTIFICATION_BASE As Short = 1200
    Public Const ECT_CALIBRATION_WRITTEN_NOTIFICATION_BASE As Short = 1300

    '#defines per dichiarazione WM_ applicative

    Public Const EctAsap3_msg_manager_title As String = "TELLARODN_ASAP3_MSG_MANAGER"
    Public Const EctMainMenu_msg_manager_title As String = "TELLARODN_MAINMENU_MSG_MANAGER"
    Public Const EctCalibration_msg_manager_title As String = "TELLARODN_CALIBRATION_MSG_MANAGER"
    Public Const EctDisplay_msg_manager_title As String = "TELLARODN_DISPLAY_MSG_MANAGER"
    Public Const EctDeviceList_msg_manager_title As String = "TELLARODN_DEVICELIST_MSG_MANAGER"
    Public Const IxdeLio2_msg_manager_title As String = "TELLARODN_DEVICEEDITOR2_MSG_MANAGER"
    Public Const EctMemoryInterface_msg_manager_title As String = "TELLARODN_PROGRAMMER_MSG_MANAGER"
    Public Const EctChartingTool_msg_manager_title As String = "ECT Charting Tool"
    Public Const EvteLio_msg_manager_title As String = "ECT Oscilloscope"
    Public Const ECULOgger_msg_manager_title As String = "ECULogger"

    ''' <summary>
    ''' These names have no ".exe" suffix, which is the form Process.GetProcessesByName expects.
    ''' </summary>
    Public EctChartingTool_processname As String = "ECTChartingTool"
    Public EvteLio_processname As String = "EvteLio"


    Public Const LiveStream_msg_manager_title As String = "TELLARODN_LIVESTREAM_MSG_MANAGER"


    Public Const COMMON_SDB As String = "ECTCommon"

    Public Const legacyDeviceListFileName As String = "Devices.xml"
    Public Const deviceListFileName As String = "Device.DLIX"

#End Region




    Public Const DECIMALI_STRINGA_FORMATTAZIONE As Byte = 8

    ''' <summary>
    ''' These are code page numbers of the kind Encoding.GetEncoding accepts: 1252 is Windows
    ''' Western European and 65001 is UTF-8.
    ''' </summary>
    Public Const LEGACY_FILE_ENCODING As Integer = 1252
    Public Const DEFAULT_UTF8_FILE_ENCODING As Integer = 65001
#Region "Colori"

    '***************************************************************************************

    Public COLORE_VALORI As Color = Color.White
    Public COLORE_INTESTAZIONI As Color = Color.PowderBlue
    Public COLORE_MODIFICHE_PLUS As Color = Color.LightGreen
    Public COLORE_MODIFICHE_MINUS As Color = Color.LightSalmon
    Public COLORE_MODIFICHE_G As Color = Color.Red
    Public COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE As Color = Color.Gold
    Public COLORE_VALORI_DIVERSI_DA_REFERENCE As Color = Color.Yellow
    ''' <summary>
    ''' FromArgb with three arguments gives a fully opaque colour (alpha 255). Colours cannot be
    ''' Const, so these are shared fields that any code can reassign.
    ''' </summary>
    Public COLORE_VALORI_DIVERSI_CHIARO As Color = Color.FromArgb(255, 235, 132)
    Public COLORE_VALORI_SOLITARI As Color = Color.FromArgb(217, 236, 255)

    Public COLORE_VALORI_ASSENTE_ALTRO_GRUPPO As Color = Color.FromArgb(255, 249, 217)

    Public COLORE_GRUPPI_VALORI As Color = Color.White
    Public COLORE_GRUPPI_DIVERSI As Color = Color.Gold
    Public COLORE_GRUPPI_DIVERSI_DA_REFERENCE As Color = Color.Yellow

#End Region
#Region "ECT Menu"
    '***************************************************************************************

#End Region
#Region "ECT Device Editor "
    '***************************************************************************************

#End Region
#Region "ECT Calibration Editor "

    '***************************************************************************************

#End Region
#Region "Common considering ECT Calibration Editor  and ECT Display "

    '***************************************************************************************


#End Region
#Region "Common considering ELVENOCommLibrary"

    '***************************************************************************************
    'Comandi per trasferimento dati, comandi dichiarati passivi ma ripresi (da elineada.h)

    '0x44-0x06 Directory 0x44
    'ID         0x06

    Public Const CAN_CMD_STATIC_TAB As Integer = 100 '64h
    ''' <summary>
    ''' Every command code fits in one byte even though the type is Integer. The decimal value is
    ''' what the code uses, and the hex comment beside it must be updated along with it.
    ''' </summary>
    Public Const CAN_CMD_RDBYTE As Integer = 68 '44h
    Public Const CAN_CMD_RDWORD As Integer = 36 '24h
    Public Const CAN_CMD_RDDWORD As Integer = 4 '04h
    Public Const CAN_CMD_RDNBYTE As Integer = 101 ' 65h
    Public Const CAN_CMD_RDNBYTE_WORD As Integer = 102 ' 66h    
    Public Const CAN_CMD_WRBYTE As Integer = 197 ' 0C5h
    Public Const CAN_CMD_WRWORD As Integer = 166 ' 0A6h
    Public Const CAN_CMD_WRDWORD As Integer = 136 '088h
    Public Const CAN_CMD_WRNBYTE As Integer = 229 '0E5h
    Public Const CAN_CMD_WRNBYTE2 As Integer = 224 '0E0h

#End Region

#Region "Costanti di copia e incolla"
    ''' <summary>
    ''' This starts with a separator, so it only makes a valid FileDialog.Filter when it is appended
    ''' to a complete description|pattern pair, e.g. filtroDescrittore &amp;
    ''' filtroAltreCalibrazioniBin. On its own, Filter rejects it with ArgumentException.
    ''' </summary>
    Public filtroAltreCalibrazioniBin As String = "|Binary (*.BIN)|*.BIN"

    Public filtroDescrittore As String = "Descriptor (*.DES)|*.DES"
    Public filtroCSV As String = "CSV (*.CSV)|*.CSV"
    ''' <summary>
    ''' S19, S28 and S37 are Motorola S-records with 16-, 24- and 32-bit addresses. The open list
    ''' includes CDFX but not Intel HEX. The save lists add HEX and keep CDFX in a separate string.
    ''' </summary>
    Public filtroAltreCalibrazioniSxx_Open As String = "|Motorola 16 (*.S19)|*.S19|Motorola 24 (*.S28)|*.S28|Motorola 32 (*.S37)|*.S37|ASAM Calibration Data Format (*.CDFX)|*.CDFX"

    Public filtroAltreCalibrazioniSxx_Save1 As String = "|Motorola 16 (*.S19)|*.S19|Motorola 24 (*.S28)|*.S28|Motorola 32 (*.S37)|*.S37|Intel (*.HEX)|*.HEX"
    Public filtroAltreCalibrazioniSxx_Save2 As String = "|ASAM Calibration Data Format (*.CDFX)|*.CDFX"

#End Region

    ''' <summary>
    ''' Every member has an explicit value with gaps between groups, so reordering the list changes
    ''' nothing, but a new member needs a number that is not already taken.
    ''' </summary>
    Public Enum APP_IDs As Integer
        ECT_MAINMENU = 1
        ECT_CALIBRATIONEDITOR = 2
        ECT_DISPLAY = 3
        ECT_DEVICELIST = 4
        ECT_DEVICEEDITOR2 = 5
        ECT_PROGRAMMER = 6
        ECU_DATALOGGER = 7
        ECT_CHARTINGTOOL = 8
        ECT_ASAP3 = 9

        ECT_OSCILLOSCOPE = 10
        ECT_XMODULE = 11


        ECT_DBEDITORMAIN = 21
        ECT_DBEDITORCHILD = 22
        ECT_E2BRIDGE = 23
        ECT_E2BRIDGE_LAUNCHER = 24
        ECT_CALIBRATIONEDITOR_ID_CALIBRATION1 = 31
        ECT_CALIBRATIONEDITOR_ID_CALIBRATION2 = 32
        ECT_DBSERVER = 41
        ECT_DBCLIENT = 42
        ECT_GPSERVER_AC = 51
        ECT_GPCLIENT_AC = 52
        ECT_COMMAGENTSERVER = 53
        EFINET2_CLIAPP = 90
        EFINET2_SERAPP = 91
        EFINET_CLIENT = 99
        EFINET_SERVER = 100
        ECT_DEBUGGERCALLER = 101

        ECT_SERVER = 110
        EFINET_X_SERVICE = 200
        EFINET_X_CLIENT = 211
        EFINET_PRINTLABEL = 221
        EFINET_WRAPPER = 222
        EFINET_LABELEDITOR = 223
        CRPGENERATOR_JOBFINDER = 300
        COLLECTOR = 301
    End Enum


#Region "ECT Oscilloscope"





    Public Const SIGNED_FALSE As Short = 0
    Public Const SIGNED_TRUE As Short = 1

#End Region

#Region "ECT Calibration"


#Region "IDs per ECT Calibration"


#End Region

#End Region
#Region "Device (Hardware)E"

#Region "Related to WindowsPane"


#Region "Device Properties"

    ''' <summary>
    ''' Columns are found by these strings, not by the constant names. For example, the device name
    ''' column is "ValueColumn".
    ''' </summary>
    Public Const LISTADEVICE_COLONNA_DEVICENAME As String = "ValueColumn"
    Public Const LISTADEVICE_COLONNA_DEVICEVERSION As String = "DeviceVersionColumn"
    Public Const LISTADEVICE_COLONNA_DEVICEMULTIID As String = "DeviceMultiIDColumn"
    Public Const LISTADEVICE_COLONNA_DEVICEATTIVO As String = "ActiveColumn"
    Public Const LISTADEVICE_COLONNA_DEVICECRIPTATO As String = "EncryptionColumn"
    Public Const LISTADEVICE_COLONNA_DESCRIZIONE As String = "DescriptionColumn"
    Public Const LISTADEVICE_COLONNA_EXTRA As String = "ExtraColumn"
    Public Const LISTADEVICE_COLONNA_INDICEORIGINALEDEVICE As String = "DeviceIndexColumn"
    Public Const LISTADEVICE_COLONNA_TOECU_IDAPP As String = "ToECU_IDAppColumn"
    Public Const LISTADEVICE_COLONNA_IDAPP As String = "IDAppColumn"
    Public Const LISTADEVICE_COLONNA_BitRate_Application As String = "BitRateAppColumn"
    Public Const LISTADEVICE_COLONNA_Line_Application As String = "LineAppColumn"
    Public Const LISTADEVICE_COLONNA_TOECU_IDKER As String = "ToECU_IDKerColumn"
    Public Const LISTADEVICE_COLONNA_IDKER As String = "IDKerColumn"
    Public Const LISTADEVICE_COLONNA_BitRate_Kernel As String = "BitRateKerColumn"
    Public Const LISTADEVICE_COLONNA_Line_Kernel As String = "LineKerColumn"
    Public Const LISTADEVICE_COLONNA_VERSIONE As String = "VersionColumn"

    Public Const TODEVICEVIA_APPLICATION As Byte = 0
    Public Const TODEVICEVIA_OLDKERNEL As Byte = 1 'OLD KERNEL
    Public Const TODEVICEVIA_HDRCPTFILE As Byte = 2
    Public Const TODEVICEVIA_OLDKERNEL_CALIBRATION_INFW As Byte = 3
    Public Const TODEVICEVIA_CUSTOMAPPLICATION As Byte = 4
    Public Const TODEVICEVIA_NONE As Byte = 5

    ''' <summary>
    ''' The value 22 lies outside the 0–5 run above, so a range check that stops at TODEVICEVIA_NONE
    ''' does not include it.
    ''' </summary>
    Public Const TODEVICEVIA_HDRCPTFILE_READY As Byte = 22
    'vedi ECT_PROGRAMMER
    Public Enum SoftwareCategory As Byte
        NotACalibration = 0
        MainCalibration = 1
        LearnCalibration = 2
        SetupCalibration = 3
        CustomCalibration = 4
        CALIBRATIONTYPELEARNWITHDISABLEDONLINEEDITING = 5
        ' Other names of the categories: .TAB main, .LRN learn, .ECF setup files, and the custom
        ' category whose calibrations use the descriptor's own extension.
        Calibrations = MainCalibration
        Descriptors = LearnCalibration
        Parameters = SetupCalibration
        CUSTOM_DESCRIPTOR_CALIBRATION_FILE_EXTENSION = CustomCalibration
        ' Names the device database code uses: Main/Setup/Learn/Custom for the descriptor and memory
        ' map categories (configuration and Learning as the device list counts them), the file
        ' kinds .TAB LookupCalibration, .LRN NonVolatile, .ECF MachineCalibration, the firmware
        ' areas ApplicativeSoftware, and free for descriptors stored before categories existed.
        Main = MainCalibration
        Setup = SetupCalibration
        Learn = LearnCalibration
        Custom = CustomCalibration
        configuration = SetupCalibration
        Learning = LearnCalibration
        LookupCalibration = MainCalibration
        NonVolatile = LearnCalibration
        MachineCalibration = SetupCalibration
        ApplicativeSoftware = NotACalibration
        free = MainCalibration
        ' The names TalvaLor uses: the descriptor categories (Cal, Codi, Appl, Prot), the memory-map
        ' categories it programs (APP the firmware, EEPROM the main calibration) and the file kinds
        ' (Calibration/systemArea .TAB, Lrn .LRN, Ecf/software .ECF).
        Cal = MainCalibration
        Codi = LearnCalibration
        Appl = SetupCalibration
        Prot = CustomCalibration
        APP = NotACalibration
        EEPROM = MainCalibration
        Calibration = MainCalibration
        systemArea = MainCalibration
        Lrn = LearnCalibration
        Ecf = SetupCalibration
        software = SetupCalibration
        ' The ASAP3 server opens the main calibration (table 1).
        Asap3 = MainCalibration
        ' The displays' (027) names: a map or table calibration, the descriptor (learn) one, none
        ' (undefined, a display), the exchange formats (custom).
        CalibrationType_Map = MainCalibration
        Table = MainCalibration
        Descriptor = LearnCalibration
        Undefined = NotACalibration
        DISPLAY = NotACalibration
        ExchangeFormats = CustomCalibration
        ' The device editor's names. Descriptor categories: DES/LDS/CDS (and Constant/Curve/Cuboid,
        ' the selector categories withselectY/XY/YX) are main, learn and setup, NoSelector the custom
        ' category, the sensor and axis parameters carry no calibration. Memory areas: the firmware
        ' (ApplicationCode, Flash), the calibration areas (EngineRom main, Neutral learn,
        ' RomCalibration setup), ParameterByPercentage the custom area, BinaryFile the learn area
        ' without online editing.
        DES = MainCalibration
        LDS = LearnCalibration
        CDS = SetupCalibration
        Constant = MainCalibration
        Curve = LearnCalibration
        Cuboid = SetupCalibration
        InfoPresent_CalibrationParameters_withselectY = MainCalibration
        InfoPresent_CalibrationParameters_withselectXY = LearnCalibration
        InfoPresent_CalibrationParameters_withselectYX = SetupCalibration
        InfoPresent_CalibrationParameters_NoSelector = CustomCalibration
        InfoMissing_SensorCalibrationParameters = NotACalibration
        InfoMissing_AxisCalibrationParameters = CALIBRATIONTYPELEARNWITHDISABLEDONLINEEDITING
        Firmware_UserApplication = MainCalibration
        ApplicationCode = NotACalibration
        Flash = NotACalibration
        EngineRom = MainCalibration
        Neutral = LearnCalibration
        RomCalibration = SetupCalibration
        ParameterByPercentage = CustomCalibration
        BinaryFile = CALIBRATIONTYPELEARNWITHDISABLEDONLINEEDITING
        ' The calibration editor's (034) names: the four categories as its toolbar, lists and loaders take them
        ' (main 1: Edit, Classic, BlockData, Plug_in_Machine, MapCalibration; learn 2: UDS, SbyteAreaMap, Smart_Machine;
        ' setup 3: EasyFlash_EMP, Intelligent_Plug_in, DeviceSetup; custom 4: SingleRead, AscInAreaMap, BUS_HandCat,
        ' MultiMapCalibration, Extension, Generic), the file kinds (.ECF Map), a file opened without a category (Legacy),
        ' the system area and the firmware.
        MAIN_ECT_SOFT_CAT = MainCalibration
        STATISTICAL_ECT_SOFT_CAT = LearnCalibration
        SET_UP_ECT_SOFT_CAT = SetupCalibration
        CUSTOM_ECT_SOFT_CAT = CustomCalibration
        ECT_LEARN = LearnCalibration
        DeviceSetup = SetupCalibration
        ParameterCalibration = MainCalibration
        Edit = MainCalibration
        Classic = MainCalibration
        BlockData = MainCalibration
        Plug_in_Machine = MainCalibration
        MapCalibration = MainCalibration
        SubCalibration = MainCalibration
        UDS = LearnCalibration
        SbyteAreaMap = LearnCalibration
        Smart_Machine = LearnCalibration
        EasyFlash_EMP = SetupCalibration
        Intelligent_Plug_in = SetupCalibration
        Map = SetupCalibration
        SingleRead = CustomCalibration
        AscInAreaMap = CustomCalibration
        BUS_HandCat = CustomCalibration
        MultiMapCalibration = CustomCalibration
        Extension = CustomCalibration
        Generic = CustomCalibration
        SYSTEMCALIBRATION = CALIBRATIONTYPELEARNWITHDISABLEDONLINEEDITING
        Legacy = NotACalibration
        Firmware = NotACalibration
        ' The memory interface's (024) names: the pages' categories (None, the four engines), the
        ' target calibrations (MAIN_/LEARN_/SETUP_/CUSTOM_CALIBRATION), Settings and Setup_Data the
        ' setup (.ECF) files, SoftwareCalibration and Calibration_Exchangeable_Datas the general
        ' (main) calibration, the transmit page's general list shown for Firmware_C04/C73/C40 (main,
        ' learn, custom) and its setup list for Firmware_C41, NessunSoftware no file, BinaryData a
        ' plain binary image.
        None = NotACalibration
        NessunSoftware = NotACalibration
        MainEngine = MainCalibration
        LearnEngine = LearnCalibration
        SetupEngine = SetupCalibration
        CustomizationEngine = CustomCalibration
        MAIN_CALIBRATION = MainCalibration
        LEARN_CALIBRATION = LearnCalibration
        SETUP_CALIBRATION = SetupCalibration
        CUSTOM_CALIBRATION = CustomCalibration
        Settings = SetupCalibration
        Setup_Data = SetupCalibration
        SoftwareCalibration = MainCalibration
        Calibration_Exchangeable_Datas = MainCalibration
        Firmware_C04 = MainCalibration
        Firmware_C73 = LearnCalibration
        Firmware_C40_UniversalArch = CustomCalibration
        Firmware_C41 = SetupCalibration
        BinaryData = CALIBRATIONTYPELEARNWITHDISABLEDONLINEEDITING
    End Enum

#End Region


#End Region

#End Region

#Region " Descrittori (DES) "

#Region "LINK (CAMPI DES) - PERSISTENZA sui DBs di ECT e PERSISTENZA per ASAP3 TUNER"


#Region "TIPOL"


#End Region


#Region "relativi al DES ed alla rappresentazione dei dati"


#End Region

#End Region

#End Region

#Region "Gestione Parallela di parametri tra macchine"

#End Region


#Region "Descrittori (DES) "


    Public Const TIPO_DESCRIZIONE As Integer = 1
    Public Const TIPO_DATO As Integer = 2
    Public Const TIPO_gruppo As Integer = 3

    Public Const PREFISSO_LINGUA_CAMPO As String = "L"

    Public Const PermanentWriteSuffix As String = "_PermanentWrite"

    Public Const LIMITE_COLLEGATO_A_FORMULA As Integer = 1

    ''' <summary>
    ''' MONO_GEN and BP_ALLINEATI are both 1, and BIDIM_GEN and BP_DI_CONFINE are both 2. These are
    ''' separate scales, so a stored 1 or 2 only has meaning once you know which scale it belongs
    ''' to.
    ''' </summary>
    Public Const ARRAY_TABELLA_MONO_GEN As Integer = 1
    Public Const ARRAY_TABELLA_BIDIM_GEN As Integer = 2
    Public Const ARRAY_TABELLA_BP_ALLINEATI As Integer = 1
    Public Const ARRAY_TABELLA_BP_DI_CONFINE As Integer = 2

    Public Const PREFISSO_ASSE_CONDIVISO As String = "BreakPoint1_"
#End Region
#Region "Windows Buttons"

    ''' <summary>
    ''' Keys are matched as whole strings, so the number inside a key says nothing about order. Two
    ''' keys, BALV and BALH, have no number at all. A new key must not repeat one already listed.
    ''' </summary>
    Public Const BUTTONADD_KEY As String = "BUTTON01"
    Public Const BUTTONSUBTRACT_KEY As String = "BUTTON02"
    Public Const BUTTONINTERPOLATION_KEY As String = "BUTTON03"
    Public Const BUTTONMODBPF9_KEY As String = "BUTTON04"
    Public Const BUTTONINSERTBP_KEY As String = "BUTTON05"
    Public Const BUTTONINSERTBPX_KEY As String = "BUTTON06"
    Public Const BUTTONDELETEBP_KEY As String = "BUTTON07"
    Public Const BUTTONOK_KEY As String = "BUTTON08"
    Public Const BUTTONCANCELF11_KEY As String = "BUTTON09"
    Public Const BUTTONSHEET_KEY As String = "BUTTON10"
    Public Const BUTTONGRAPH1DIM_KEY As String = "BUTTON11"
    Public Const BUTTONGRAPH2DIMR_KEY As String = "BUTTON12"
    Public Const BUTTONGRAPH2DIMC_KEY As String = "BUTTON13"
    Public Const BUTTONGRAPH3D_KEY As String = "BUTTON14"
    Public Const BUTTONGRAPH2DIMSWAP1ALL_KEY As String = "BUTTON15"
    Public Const BUTTONPREVCURVE_KEY As String = "BUTTON16"
    Public Const BUTTONNEXTCURVE_KEY As String = "BUTTON17"
    Public Const BUTTONPREVBP_KEY As String = "BUTTON18"
    Public Const BUTTONNEXTBP_KEY As String = "BUTTON19"
    Public Const BUTTONGRAPH2DCOLOR_KEY As String = "BUTTON32"
    Public Const BUTTONALIGNV_KEY As String = "BALV"
    Public Const BUTTONALIGNH_KEY As String = "BALH"
    Public Const BUTTONANIMATION_KEY As String = "BUTTON20"
    Public Const BUTTONEXPORTDATA_KEY As String = "BUTTON21"

    Public Const BUTTONRELOAD_KEY As String = "BUTTON23"
    Public Const BUTTONBACK_KEY As String = "BUTTON24"


    Public Const BUTTONFREEEDIT_KEY As String = "BUTTON26"

    Public Const BUTTONAUTORELOADTIMER_KEY As String = "BUTTON31"
    Public Const BUTTONBPLINEARIZATION_KEY As String = "BUTTON40"

    Public Const BUTTONEDITPOINTFOLLOWSWORKINGPOINT_KEY As String = "BUTTON201"
    Public Const BUTTONDEFAULTINTERPOLATION_VIRTUAL_KEY As String = "BUTTON303"


#End Region
#Region "Extension"


    '.DES Main Descriptor
    '.CDS Setup Descriptor
    '.LDS Learn Descriptor
    '.PDS Custom Descriptor

    '.Dev DEVICE ima DEVICE è il root del direttorio del device.

    'usare la MIA DIRECTORY

    '.LRN Learn
    '.ECF Setup
    '.TAB Main

    '.XML Database di device (app id = 5xx, ma pare non usato)
    '.XML Database di Display (app id = 3xx)
    '.XML Database di Piano di Calibrazione (app id = 3xx)

    '.XSL TRANSFORMER
    '.HTML EXPORT

    '.SDBX

    '.WDB            database di visualizzazione
    '.CDB            database di Cal Plan
    '.WDBX
    '.CDBX

    '.PDB (FORMER,NON USATO) 'prende il posto di USER INFO
    '.PDBX

    '.MDBX = user profile settings

    '.XIP (eflb)
    '.ZIP

    '.XLST

    '.DEV device dir
    '.WIN window dir in user directory ima anche in ECT COMMON NON ha DB
    '.CWD calibration dir in user directory ima anche in ECT COMMON NON ha DB
    '.ELN ELVENO LINK
    '.LRN LEARN FILE
    '.ECF SETUP FILE
    '.TAB
    '.SUS SUBDIR DELL'UTENTE.
    '.ini


    Public Const MAIN_DESCRIPTOR_EXTENSION As String = ".DES"
    Public Const SETUP_DESCRIPTOR_EXTENSION As String = ".CDS"
    Public Const LEARN_DESCRIPTOR_EXTENSION As String = ".LDS"
    Public Const CUSTOM_DESCRIPTOR_EXTENSION As String = ".PDS"


    ''' <summary>
    ''' This is DEVICE_NAME_DEFAULT &amp; DEVICE_EXTENSION written out as a literal, so changing
    ''' either of those does not update it. USER_DIR_DEFAULT has the same link to USER_NAME_DEFAULT
    ''' and PROFILE_DIRECTORY_EXTENSION.
    ''' </summary>
    Public Const DEVICE_DIR_DEFAULT As String = "DEFAULT.DEV"
    Public Const DEVICE_NAME_DEFAULT As String = "DEFAULT"

    Public Const LEARN_CALIBRATION_EXTENSION As String = ".LRN"
    Public Const SETUP_CALIBRATION_EXTENSION As String = ".ECF"
    Public Const MAIN_CALIBRATION_EXTENSION As String = ".TAB"


    ''' <summary>
    ''' Each XML form is the older extension with an X appended: .LRN → .LRNX, .ECF → .ECFX, .TAB →
    ''' .TABX. .PDB → .PDBX follows the same pattern.
    ''' </summary>
    Public Const XML_LEARN_CALIBRATION_EXTENSION As String = ".LRNX"
    Public Const XML_SETUP_CALIBRATION_EXTENSION As String = ".ECFX"
    Public Const XML_MAIN_CALIBRATION_EXTENSION As String = ".TABX"

    Public Const CDFX_CALIBRATION_EXTENSION As String = ".CDFX"
    Public Const BIN_CALIBRATION_EXTENSION As String = ".BIN"
    Public Const S19_CALIBRATION_EXTENSION As String = ".S19"
    Public Const S28_CALIBRATION_EXTENSION As String = ".S28"
    Public Const S37_CALIBRATION_EXTENSION As String = ".S37"
    Public Const HEX_CALIBRATION_EXTENSION As String = ".HEX"

    ''' <summary>
    ''' A2L_EXTENSION below is ".a2l" in lower case, so the two values are only equal under a
    ''' case-insensitive comparison.
    ''' </summary>
    Public Const DEVICE_DATABASE_A2L_EXTENSION As String = ".A2L"
    ''' <summary>
    ''' Many constants here share ".XML", and XSLT_EXTENSION and STYLE_SHEET_EXTENSION share
    ''' ".XSLT". The extension alone therefore cannot tell which kind of file is meant.
    ''' </summary>
    Public Const DEVICE_DATABASE_XML_EXTENSION As String = ".XML" 'questo identifica il csv condiviso, il file standard dell'ASAP, il file che ho creato apposta per i DBs, il file che uso per il Bridge, quello di default..
    Public Const DEVICE_DATABASE_TEMPLATE_XML_EXTENSION As String = ".XML"
    Public Const WORKSPACE_XML_EXTENSION As String = ".XML"
    Public Const OSCILLOSCOPE_TEMPLATE_XML_EXTENSION As String = ".XML"
    Public Const DEVICE_SETTINGS_XML_EXTENSION As String = ".XML"
    Public Const CHANNEL_NAVIGATION_BAR_SETTINGS_XML_EXTENSION As String = ".XML"
    Public Const ALARM_SETTINGS_XML_EXTENSION As String = ".XML"

    Public Const DATALOGGER_TEMPLATE_XML_EXTENSION As String = ".XML"
    Public Const CONVERSION_FORMULAS_XML_EXTENSION As String = ".XML"
    Public Const XSLT_EXTENSION As String = ".XSLT"
    Public Const HTML_EXTENSION As String = ".HTML"

    Public Const MENU_XML_DATABASE_EXTENSION As String = ".SDBX"
    Public Const DISPLAY_DATABASE_WDB_EXTENSION As String = ".WDB"
    Public Const CALIBRATION_DATABASE_CDB_EXTENSION As String = ".CDB"
    Public Const DISPLAY_CALIBRATION_DATABASE_XML_EXTENSION As String = ".WDBX"


    Public Const FORMER_PROFILE_DATABASE_EXTENSION_PDB_2 As String = ".PDB"
    Public Const PROFILE_XML_DATABASE_EXTENSION As String = ".PDBX"
    Public Const APPLICATIONLEVEL_SETTINGS_EXTENSION As String = ".MDBX"

    Public Const PROFILE_XIP_EXTENSION As String = ".XIP"
    Public Const PROFILE_ZIP_EXTENSION As String = ".ZIP"

    Public Const STYLE_SHEET_EXTENSION As String = ".XSLT"

    ''' <summary>
    ''' These directory names start and end with a backslash. Joining them to a root that already
    ''' ends in "\" gives a double separator, and Path.Combine(root, DEVICE_DIRECTORY) returns
    ''' "\DEVICE\" alone because the second argument counts as rooted.
    ''' </summary>
    Public Const TEMPLATES_DIRECTORY As String = "\TEMPLATES\"

    Public Const DEVICE_DIRECTORY As String = "\DEVICE\"

    Public Const DEVICE_EXTENSION As String = ".DEV"
    Public Const PROFILE_BASE_DIRECTORY As String = "\USER\"

    Public Const PROFILE_DIRECTORY_EXTENSION As String = ".USR"

    Public Const USER_DIR_DEFAULT As String = "DEFAULT.USR"
    Public Const USER_NAME_DEFAULT As String = "DEFAULT"


    Public Const DISPLAY_DIRECTORY_EXTENSION As String = ".WIN"
    Public Const CALIBRATION_DIRECTORY_EXTENSION As String = ".CWD"
    Public Const ELVENO_LINK_EXTENSION As String = ".ELN"


    'vedi in ECT_PROGRAMMER 
    'se lo modifichi cambialo anche lì
    Public Const SUB_PROFILE_DIRECTORY_EXTENSION As String = ".SUS"

    Public Const INI_EXTENSION As String = ".INI"

    '.a2l .a2l
    Public Const A2L_EXTENSION As String = ".a2l"

    Public Const EDITOR_EXTENSION As String = ".EDT"


    Public Const TAB_DESC_EXTENSION As String = ".NTP"


    Public Const HDR_EXTENSION As String = ".HDR"
    Public Const CPT_EXTENSION As String = ".CPT"

    Public Const HDR_ST_EXTENSION As String = ".HDR_ST"
    Public Const CPT_ST_EXTENSION As String = ".CPT_ST"

    Public Const CRP_EXTENSION As String = ".CRP"

    Public Const HDP_EXTENSION As String = ".HDP"

    Public Const NOME_DB_TAB_MAINSETTINGS As String = "TabCan"
    Public Const NOME_DB_TAB_CHANNELS As String = "Channels"
    Public Const NOME_DB_TAB_VIRTUALCHANNELS As String = "VirtualChannels"
    Public Const NOME_DB_TAB_OLDTABINFO As String = "TabCanInfo" 'in realta rappresenta l'old table 

    Public Const NOME_DB_TAB_DEVICEINFO As String = "DeviceInformation"

    Public Const NOME_DB_TAB_CANID As String = "CAN_Id"

    Public Const NOME_DB_TAB_CANIDLIST As String = "CAN_Id_List"

    Public Const NOME_DB_TAB_OLDCANLINESETTINGS As String = "CANLineSettings" 'vecchio
    Public Const NOME_DB_TAB_COMMUNICATIONLINESETTINGS As String = "CommunicationLineSettings"


    Public Const NOME_DB_TAB_ELFDATA As String = "ELFData"

    Public Const NOME_DB_TAB_FWVERSION As String = "FWVersion"

    Public Const NOME_DB_TAB_VALIDAZIONI As String = "ValidationResult"

    Public Const PREF_CAMPO_DESC As String = "DescL"

    Public Const NOME_DB_TAB_TABENGINEONOFF As String = "TabEngineOnOff"

    Public Const NOME_DB_TAB_OLDCANFW As String = "TabCanFW"

    Public Const NOME_DB_TAB_OLDLEARN As String = "TabLearn"
    Public Const NOME_DB_TAB_OLDCANMAP As String = "TabCanMap"
    Public Const NOME_DB_TAB_OLDCONFIG As String = "TabConfig"

    Public Const NOME_DB_TAB_OLDPRGKERNELHEADER As String = "PrgKernelHeader"

    Public Const NOME_DB_TAB_CALIBRATIONITEMS As String = "CalibrationItems"

    Public Const NOME_DB_TAB_WINCFG As String = "WinCfg"
    Public Const NOME_DB_TAB_WINCFGINFO As String = "WinCfgInfo"

    Public Const NOME_WDBX_TAB_MAIN As String = "Main"
    Public Const NOME_WDBX_TAB_VERSION As String = "Version"
    Public Const NOME_WDBX_TAB_TEXTS As String = "Text"
    Public Const NOME_WDBX_TAB_VALUES As String = "Value"
    Public Const NOME_WDBX_TAB_MEMORYADDRESSES As String = "MemoryAddress"

    Public Const NOME_WDBX_TAB_MEMORYVIEWS As String = "MemoryView"

    Public Const NOME_WDBX_TAB_LEDS As String = "Led"
    Public Const NOME_WDBX_TAB_SLIDERS As String = "Slider"
    Public Const NOME_WDBX_TAB_GAUGES As String = "Gauge"

    ''' <summary>
    ''' These names are singular, while NOME_DB_TAB_CALIBRATIONVALUES and the related names below
    ''' are plural, so the two sets cannot be swapped.
    ''' </summary>
    Public Const NOME_CDBX_TAB_CALIBRATIONVALUES As String = "CalibrationValue"
    Public Const NOME_CDBX_TAB_CALIBRATIONCURVES As String = "CalibrationCurve"
    Public Const NOME_CDBX_TAB_CALIBRATIONMAPS As String = "CalibrationMap"

    Public Const NOME_DB_TAB_TABDIAGOUT As String = "TabDiagOUT"
    Public Const NOME_DB_TAB_TABDIAGRESET As String = "TabDiagReset"
    Public Const NOME_DB_TAB_TABCOUNTERRESET As String = "TabCounterReset"
    Public Const NOME_DB_TAB_TABDATALOGGER As String = "TabDatalogger"
    Public Const NOME_DB_TAB_TABOSCILLOSCOPE As String = "TabOscilloscope"
    Public Const NOME_DB_TAB_RESET As String = "Reset"
    Public Const NOME_DB_TAB_TABDOWNLOADADDRESSES As String = "TabDownloadAddresses"
    Public Const NOME_DB_TAB_PRGPROGRAMMERHEADER As String = "PrgProgrammerHeader"
    Public Const NOME_DB_TAB_MEMORYMAP As String = "MemoryMap"

    Public Const NOME_DB_TAB_MICRO As String = "Microchip"

    Public Const NOME_DB_TAB_GROUPS As String = "Groups"
    Public Const NOME_DB_TAB_INCREMENTS As String = "Increments"

    Public Const NOME_DB_TAB_CALIBRATIONROOT As String = "Calibration"
    Public Const NOME_DB_TAB_CALIBRATIONDESCRIPTORS As String = "CalibrationTypes"
    Public Const NOME_DB_TAB_CALIBRATIONSCALINGS As String = "CalibrationScalings"

    Public Const NOME_DB_TAB_ENUMERATORS As String = "Enumerators"
    Public Const NOME_DB_TAB_ENUMERATORITEMS As String = "EnumeratorItems"

    Public Const NOME_DB_TAB_CALIBRATIONGROUPS As String = "CalibrationGroups"

    Public Const NOME_DB_TAB_DESCRIPTORSWITCHES As String = "DescriptorSwitches"

    Public Const NOME_DB_TAB_CALIBRATIONLIMITS As String = "CalibrationLimits"
    Public Const NOME_DB_TAB_CALIBRATIONVALUES As String = "CalibrationValues"
    Public Const NOME_DB_TAB_CALIBRATIONCURVES As String = "CalibrationCurves"
    Public Const NOME_DB_TAB_CALIBRATIONMAPS As String = "CalibrationMaps"
    Public Const NOME_DB_TAB_CALIBRATIONCUBOIDS As String = "CalibrationCuboids"
    Public Const NOME_DB_TAB_CALIBRATIONSHAREDAXES As String = "CalibrationSharedAxes"
    Public Const NOME_DB_TAB_CALIBRATIONFORMULAS As String = "CalibrationFormulas"

    ''' <summary>
    ''' NOME_WDBX_TAB_VERSION is also "Version".
    ''' </summary>
    Public Const NOME_DB_TAB_VERSION As String = "Version"

    Public Const NOME_DB_VIRTUAL_TAB_ELFVARLIST As String = "ELFVar"
    Public Const ELF_DATABASE_EXTENSION As String = ".ELF"

    Public Const EST_DATABASE_EXTENSION As String = ".EST"


    Public Const NOME_DB_TAB_USERINFO As String = "UserInfo"

#End Region


#Region "Informazioni aggiuntive riferite alla calibrabilità"

    ''' <summary>
    ''' This has the same text, "LearnEnable", as LEARN_PER_DISPLAY_IN_DEVICES_DA_ENABLEADDRESS.
    ''' </summary>
    Public Const LEARN_FLAG_ABILITAZIONE_IN_MEMORYMAP As String = "LearnEnable"    'Flag hi/lo (eventualmente) nella tabella di assegnazione degli slot, a sinistra e a destra..
    Public Const LEARN_FLAG_ABILITAZIONE_IN_DEVICES As String = "Learn"

    Public Const LEARN_PER_DISPLAY_IN_DEVICES_DA_ENABLEADDRESS As String = "LearnEnable" 'L'indirizzo di abilitazione definisce il learn abilitato nel programmer e ABILITA IL LEARN PER IL DISPLAY. E' un access e vuol dire scrivere VERO quando lo scrivo a o VERO lo scrivo a VERO. (Abilitazione permanente).
    'E' comunque uno dei valori (in X,Y)
#End Region

    Public Const FAILED As Byte = 0
    Public Const SUCCESSFUL As Byte = 1


    Public Enum AlterDeviceEnum As Integer

        ''' <summary>
        ''' With no explicit values, CanAlterDevice is 0 and DoNotAlterDevice is 1. A field of this
        ''' type that is never set therefore allows the device to be altered.
        ''' </summary>
        CanAlterDevice

        DoNotAlterDevice

        ' The names the device database code uses: a read with ALTER_DEVICE applies the
        ' conversion formulas; the device editor (DeviceMfcEdit) reads the database as stored.
        ALTER_DEVICE = CanAlterDevice
        DO_NOT_ALTER_DEVICE = DoNotAlterDevice
        DeviceMfcEdit = DoNotAlterDevice
        ' TalvaLor's and ECTServer's names: a reader that does not edit the device (Standard, Void)
        ' or whose use is not known yet (Unknown) applies the formulas.
        Standard = CanAlterDevice
        Unknown = CanAlterDevice
        Void = CanAlterDevice
        ' The memory interface's (024) start value: nothing chosen, the formulas apply.
        [Nothing] = CanAlterDevice

    End Enum


    ''' <summary>
    ''' The codes are 0, 1, 4 and 8, not a continuous run, so a numeric loop or range check over
    ''' them also visits values that have no member.
    ''' </summary>
    Public Enum CommunicationLineType As Byte
        CAN_LINE_CODE = 0
        K_LINE_CODE = 1
        ETHERNET_LINE_CODE = 4
        ISO_CAN_FD_LINE_CODE = 8
        ' The same codes under the names VallaLin's line setup and line list use.
        noLine = 0
        kline = 1
        isocan = 4
        isoCanFd = 8
        LINEA_125K = 0
        LINEA_250K = 1
        LINEA_1000K = 4
        CAN_FD = 8

        ' Other names of the lines: the default line of a device (ECTC, Standardissima, NONE) is
        ' CAN, the K-line buses are K-LINE, and a line to a server has no bit rate (ETHERNET).
        ECTC = CAN_LINE_CODE
        Standardissima = CAN_LINE_CODE
        NONE = CAN_LINE_CODE
        K_LineBidirectional = K_LINE_CODE
        ELVENO_BUS_OVER_K_LINE_STANDARD = K_LINE_CODE
        LineTypeServer = ETHERNET_LINE_CODE
        ' TalvaLor's names: the lines it offers in the same order as VallaLin's line list (COM, USB,
        ' ETH, CAN ISO FD; the query lines DISABLED, CAN_ISO, KLINE, CAN_ISO_FD; the limit readers'
        ' SERIAL, DEBUGGER, CERTIFICATION, CANISOFD), the default line ([Nothing]), the high-speed
        ' line (CAN, whose device ids are kept divided by 8) and the IDEFI protocol's line (K-line,
        ' whose ids are kept whole).
        SERIAL = CAN_LINE_CODE
        DEBUGGER = K_LINE_CODE
        CERTIFICATION = ETHERNET_LINE_CODE
        CANISOFD = ISO_CAN_FD_LINE_CODE
        cltCOM = CAN_LINE_CODE
        cltUSB = K_LINE_CODE
        cltETH = ETHERNET_LINE_CODE
        cltCANISOFD = ISO_CAN_FD_LINE_CODE
        DISABLED = CAN_LINE_CODE
        CAN_ISO = ETHERNET_LINE_CODE
        CAN_ISO_FD = ISO_CAN_FD_LINE_CODE
        [Nothing] = CAN_LINE_CODE
        HighSpeed = CAN_LINE_CODE
        IDEFI = K_LINE_CODE
        K = K_LINE_CODE
        ' The ASAP3 server's names of the lines it offers, in the same order as VallaLin's line list.
        RS232 = CAN_LINE_CODE
        TCP = K_LINE_CODE
        AGENT = ETHERNET_LINE_CODE
        CANBUSISOFD = ISO_CAN_FD_LINE_CODE

        ' The displays' (027) names.
        UDP = ETHERNET_LINE_CODE
        ' The device editor's (020) names: its line lists (CAN with 11-bit ids, K-line, LIN, remote
        ' CAN; the kernel toggle's NO and FLEXRAY lines), the CAN-based protocols (CCP, ISO-TP,
        ' J1939, CANopen), the serial ones (K-line tools, PWM/J1850, OBD over K, raw serial, the
        ' USB interfaces, the bootloader) and the Ethernet ones.
        CAN = CAN_LINE_CODE
        CAN_STDID_11bit = CAN_LINE_CODE
        CanDirect = CAN_LINE_CODE
        CanInternalLine = CAN_LINE_CODE
        CCP_over_CAN_11b = CAN_LINE_CODE
        ISOTP11b29bAddress = CAN_LINE_CODE
        ISOTP11b29xAddress = CAN_LINE_CODE
        J1939_29 = CAN_LINE_CODE
        LineCANOPEN = CAN_LINE_CODE
        REMOTE_CAN_CAN = CAN_LINE_CODE
        USB_CAN = CAN_LINE_CODE
        OBD_ISO0_CH11 = CAN_LINE_CODE
        OBD_ISO8_CH29 = CAN_LINE_CODE
        NO = CAN_LINE_CODE
        FLEXRAY = CAN_LINE_CODE
        K_LINE = K_LINE_CODE
        LIN = K_LINE_CODE
        LineT_KLINE = K_LINE_CODE
        LineT_KTAG_K2478 = K_LINE_CODE
        LineT_SCARABEO_J2480 = K_LINE_CODE
        LineT_SCARABEO_J2480C = K_LINE_CODE
        PWM_BMW = K_LINE_CODE
        J1850PWM = K_LINE_CODE
        RawSerial = K_LINE_CODE
        USB_ST90 = K_LINE_CODE
        USB_DIVA = K_LINE_CODE
        BOOTLOADER = K_LINE_CODE
        EthernetSocket = ETHERNET_LINE_CODE
        RawEthernet = ETHERNET_LINE_CODE
        ' The calibration editor's name of the line that shows no bit rate (Ethernet).
        Edc16 = 4
    End Enum

    ' The RP1210 line is the CAN FD line code.
    Public Const CommunicationLine_RP1210 As CommunicationLineType = CommunicationLineType.ISO_CAN_FD_LINE_CODE

    Public Enum K_BITRATE As Integer
        ''' <summary>
        ''' Each member's value is the rate in bits per second.
        ''' </summary>
        K9600 = 9600
        K19200 = 19200
        K38400 = 38400
        K57600 = 57600
        ' The device editor's names of the K-line bit rates.
        SPEED_9600 = K9600
        SPEED_19200 = K19200
        SPEED_38400 = K38400
        SPEED_57600 = K57600
        BR_KLINE_9600 = K9600
        BR_KLINE_19200 = K19200
        BR_KLINE_38400 = K38400
        BR_KLINE_57600 = K57600
    End Enum

    Public Enum MonotonicityEnum As Integer
        NotMonotone = 0
        MonotoneIncreasing = 1
        MonotoneStrictlyIncreasing = 2
        ' The device editor's names: an undefined monotony (0, stored as Unknown), increasing and
        ' decreasing breakpoints.
        _UNDEF = NotMonotone
        INCREASE = MonotoneIncreasing
        monotonicityIncreasing = MonotoneIncreasing
        monoticityDecreasing = 3
        Unknown = 4
    End Enum

    Public NotInheritable Class CommunicationLineTypeHelper

        ''' <summary>
        ''' The private constructor means no instance can be created, so only the Shared functions
        ''' are used.
        ''' </summary>
        Private Sub New()
        End Sub
        Public Shared Function FromCodeToString(ByVal lineType As CommunicationLineType) As String
            Select Case lineType

                Case CommunicationLineType.CAN_LINE_CODE
                    Return "CAN"

                Case CommunicationLineType.K_LINE_CODE
                    Return "K-LINE"

                Case CommunicationLineType.ETHERNET_LINE_CODE
                    Return "ETHERNET"

                Case CommunicationLineType.ISO_CAN_FD_LINE_CODE
                    Return "ISO-CAN-FD"

                Case Else

                    ' A code outside 0, 1, 4 and 8, such as 2 converted to this enum, is shown as
                    ' "CAN". Passing that text back through FromStringToCode gives CAN_LINE_CODE,
                    ' not the code that went in.
                    Return "CAN"

            End Select
        End Function
        Public Shared Function FromStringToCode(ByVal lineString As String) As CommunicationLineType
            ' Matching ignores case, so "k-line" gives K_LINE_CODE. Spaces are not trimmed, so
            ' "K-LINE " falls to Case Else and comes back as CAN. A Nothing argument throws
            ' NullReferenceException here, before any matching.
            Select Case lineString.ToUpperInvariant()

                Case "CAN"
                    Return CommunicationLineType.CAN_LINE_CODE

                Case "K-LINE"
                    Return CommunicationLineType.K_LINE_CODE

                Case "ETHERNET"
                    Return CommunicationLineType.ETHERNET_LINE_CODE

                Case "ISO-CAN-FD"
                    Return CommunicationLineType.ISO_CAN_FD_LINE_CODE

                Case Else

                    ' Text that is not recognised comes back as CAN_LINE_CODE, so the result alone
                    ' cannot tell a real "CAN" from a bad value.
                    Return CommunicationLineType.CAN_LINE_CODE

            End Select
        End Function
    End Class

    ''' <summary>
    ''' Values here are implicit, from 0 (unspecified) to 8 (ConversionFormulas). Inserting a member
    ''' moves every later one up by one; for example, Workspace would go from 5 to 6.
    ''' </summary>
    ''' <summary>How a calibration table is held (GallaNor.GlobalRawDataTabelType: 0 whole, 1 object by object).</summary>
    Public Enum tipo_calibrazione
        CompleteTable = 0
        VariableLength = 1
    End Enum
    ''' <summary>A table by where it is held (TabelType): the ECU memory's table is saved whole, once all its bytes are read.</summary>
    Public Enum TablesStructure
        CompleteTable = 1
        VariableLength = 0
    End Enum

    ''' <summary>A device map's requested location (DeviceMapClass.StRequestedLocation): none, or the application's or else the device's.</summary>
    Public Enum LocationType As Byte
        NotDefined = 0
        ApplOrDevice = 1
    End Enum

    Public Enum DatabaseTypeEnum As Integer
        unspecified
        Device
        DeviceList

        Profile
        ProfileMru
        IDBX_PROFILE_DBT = ProfileMru ' the profile list User.IDBX (name the main menu uses)

        Workspace
        WorkSpace_DB_Type = Workspace ' (name the main menu uses)
        CalibrationRecentWorkspaces
        XMLDatabase = CalibrationRecentWorkspaces ' the calibration editor's recent list
        Device_settings

        ConversionFormulas

        ' Names the device database code uses for the same kinds.
        DEVICE_TYPE = Device
        TIPO_DATABASE_DEVICE_XML = Device
        Database_sorgente = Device
        Settings = Profile
        ConversionFormula = ConversionFormulas
        ' The database editor's names, by the file it saves: the device list (DLIX, or XML with a
        ' Devices table), a device (XML with Channels), a workspace; channel tables (SDBX), plant files
        ' (PRLX) and other XML are kinds the database manager does not tell apart.
        ECT_DB_COMPLESSO = DeviceList
        ECT_DB_CHANNEL_XML = Device
        ECT_UPD_ASAP3_COMBINED = Workspace
        ECT_DB_CHANNEL = unspecified
        ECT_DB_PLANT = unspecified
        DATABASE_UNKNOWN = unspecified

        ' The device editor's names: its settings file and a data set written to a temporary file.
        DeviceDbf = Device_settings
        DatabaseInMemory = unspecified
        ' The memory interface's (024) name of its workspace hand-over file.
        XML_FILE = Workspace
    End Enum

    ''' <summary>
    ''' How a memory-map area reaches the ECU (MemoryMap column ToDeviceVia): 0 memory written by the
    ''' application, 1 flash through the PC, 2 firmware through the boot loader, 3 parameters sent
    ''' together with a calibration, 4 image update of the new kernel.
    ''' </summary>
    Public Enum ToDeviceVia As Byte
        l5_fram = 0
        L5_flash = 1
        Bootloader = 2
        ServicesFromAppProcess = 3
        ApplicationFromAppProcess = 4
    End Enum


#Region "Testata CDB2"

    'type presenti anche in  ectbaseshared.vb

    Public Const MEMOTS As Byte = 0
    Public Const ELFTS As Byte = 2

    Public Enum AddressType As Byte
        UnKnown = 0
        Direct = 1
        StaticTable = 2
        STATIC_TABLE_VAR = 2
        FactoryNameInDb = 3
        CalibrationAddressAndOffset = 4
        ' The ASAP3 server's names: the static-table index and the factory name.
        StaticTableIndex = StaticTable
        Factory = FactoryNameInDb
        ' The displays' (027) names: no address; an absolute (memory) address; a static-table entry
        ' (a channel of a device without ELF, by the table index its channel list gives); a variable
        ' found by its factory name (a channel of an ELF device); an address plus offset.
        AddrNone = UnKnown
        AreaDatiBinari = StaticTable
        PhysicalAddress = StaticTable
        AbsoluteAddress = Direct
        RealAddress = Direct
        MemoryAddress = Direct
        ECTAddressPhysical = Direct
        FullAddress = Direct
        Fixed = Direct
        ADDT_ADR = Direct
        AddrSolverAbsElfV = Direct
        ElfAddress = FactoryNameInDb
        DatabaseAddress = Direct
        Modbus = Direct
        Web = Direct
        iogeco = Direct
        Momentary = Direct
        FirmwareAddressMode = Direct
        ECTAddressTable = StaticTable
        StaticDescribedVariable = StaticTable
        StringDescribedVariable = FactoryNameInDb
        AddrSolverIndexedVar = StaticTable
        StaticAddressMode = StaticTable
        FactoryName = FactoryNameInDb
        AddrFactoryVar = FactoryNameInDb
        ADDT_FACTORY = FactoryNameInDb
        ADDT_TAG = FactoryNameInDb
        FactoryBlock = FactoryNameInDb
        NominativeFactory = FactoryNameInDb
        ECTAddressSymbolic = FactoryNameInDb
        VariableName = FactoryNameInDb
        VariableMode = FactoryNameInDb
        RelativeFactoryAddress = FactoryNameInDb
        DB_File = FactoryNameInDb
        Iec61131OffsetAddress = CalibrationAddressAndOffset
        Engineering_cost_Address = CalibrationAddressAndOffset
        Dynamic_address_engdepend = CalibrationAddressAndOffset
        VariabileDinamica = CalibrationAddressAndOffset
    End Enum

#End Region

    Public Const EFIdbBoolean As Byte = 1
    Public Const EFIdbByte As Byte = 2
    Public Const EFIdbInteger As Byte = 3
    Public Const EFIdbLong As Byte = 4
    Public Const EFIdbDouble As Byte = 7
    Public Const EFIdbText As Byte = 10


    Public Const UNIT_ID_MISSING As String = ""


    ''' <summary>
    ''' A device name that itself contains "#" cannot be told apart from two IDs joined with this
    ''' separator.
    ''' </summary>
    Public Const DEVICE_MULTDEVIDEID_SEPARATOR As String = "#"

    'vedi in librearia che le copia da qua.
#Region "Parole good key"

    ''' <summary>
    ''' This holds letters, digits, space and -_=!()'%. It has no dot, no accented letters and no
    ''' path separators, so a file name with an extension does not pass a check that requires every
    ''' character to be in the set.
    ''' </summary>
    Public Const Parola_goodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_=!()'%"

    ''' <summary>
    ''' This is "ECU_Logger", while ECULOgger_msg_manager_title is "ECULogger". The two strings are
    ''' not interchangeable.
    ''' </summary>
    Public Const ECU_Logger_title As String = "ECU_Logger"


    Public Const EctSERVER_msg_manager_title As String = "TELLARODN_SERVER_MSG_MANAGER"


#End Region

    ''' <summary>
    ''' These are the Win32 message numbers &amp;H1A and &amp;H4A. The data a WM_COPYDATA message
    ''' points to is only valid while the receiver handles that message.
    ''' </summary>
    Public Const WM_WININICHANGE As Integer = 26
    Public Const WM_COPYDATA As Integer = 74


    Public Const SIZESTRINGASTANDARD As Integer = 256

    Public Const INDEFINITO_CONST As Integer = 0
    Public Const UGUALE_CONST As Integer = 1
    Public Const DIVERSO_CONST As Integer = 2


    Public Const COMPARE_MODE_CLASS_UNDEFINED As Integer = 0
    Public Const COMPARE_MODE_CLASS_TS As Integer = 1
    Public Const COMPARE_MODE_CLASS_FACTORYNAME As Integer = 2

    '*************************************************************************************
    Public Const COMPARE_MODE_DISABILITATO As Integer = 0

    ''' <summary>
    ''' Modes 1 and 2 belong to COMPARE_MODE_CLASS_TS and modes 3 and 4 to
    ''' COMPARE_MODE_CLASS_FACTORYNAME. Class and mode values overlap, so a stored 1 or 2 needs its
    ''' scale known.
    ''' </summary>
    Public Const COMPARE_MODE_TS_BYTE_A_BYTE As Integer = 1
    Public Const COMPARE_MODE_TS_ING As Integer = 2
    Public Const COMPARE_MODE_FACTORYNAME_BYTE_A_BYTE As Integer = 3

    Public Const COMPARE_MODE_FACTORYNAME_ING As Integer = 4

    Public Const ComandoDiretto_Interpola As Integer = 1
    Public Const ComandoDiretto_ModificaAssoluta As Integer = 2

    Public Const ComandoDiretto_ModificaPercentuale As Integer = 3
    Public Const ComandoDiretto_ImmissioneDiretta As Integer = 4
    Public Const ComandoDiretto_Aggiunta As Integer = 5
    Public Const ComandoDiretto_Sottrazione As Integer = 6
    Public Const ComandoDiretto_RichiestaEditazioneCella As Integer = 7
    Public Const ComandoDiretto_Interpola_default_senza_dialog As Integer = 8


    Public Const ALTEZZA_RIGA_INFO_ASSIEFI As Integer = 0
    Public Const ALTEZZA_RIGA_INFO_ASSICONDIVISI As Integer = 25

    Public Const ALTEZZA_RIGA_TOOLSTRIPVETTORE As Integer = 25

    Public Const altezza_riga_toolstriponline As Integer = 25

    'SPLIT LARGHEZZA BARRE INFO
    'deve essere le stessa in ectbase ed ectbuttons

    Public Const ADDSUB_Base As Integer = 0
    Public Const ADDSUB_Shift As Integer = 12
    Public Const Blocco_248 As Boolean = True


    Public Const Mono_breakpoints_index As Integer = 0
    Public Const Mono_values_index As Integer = 1
    ''' <summary>
    ''' Index 1 holds the values in the plain layout but the breakpoints in the shared-axes layout,
    ''' so the layout must be known before an index is read.
    ''' </summary>
    Public Const Mono_breakpoints_index_AssiCondivisi As Integer = 1

    Public Const extern_EXPORT_target_CALIBRATION_ID As Integer = 0
    Public Const extern_EXPORT_target_CLIPBOARD_ID As Integer = 1

    ''' <summary>
    ''' The S suffix makes these literals Short before they widen to Integer. A value of &amp;H8000S
    ''' or above would be negative and sign-extend. The icon values form one 4-bit field rather than
    ''' separate flags: &amp;H10 Or &amp;H20 gives &amp;H30, which is EXCLAMATION.
    ''' </summary>
    Public Const MB_ICONHAND As Integer = &H10S
    Public Const MB_ICONQUESTION As Integer = &H20S
    Public Const MB_ICONEXCLAMATION As Integer = &H30S
    Public Const MB_ICONASTERISK As Integer = &H40S
    ''' <summary>
    ''' INFORMATION has the same number as ASTERISK, so the two cannot be told apart once passed.
    ''' </summary>
    Public Const MB_ICONINFORMATION As Integer = MB_ICONASTERISK

#Region "Leds"

    '*************************************************************************************
    Public Const LedSize_default As Integer = 27
    Public Const LedSize_minima As Integer = 15
    Public Const LedSize_massima As Integer = 300
#End Region

#Region "Gauges"

    '*************************************************************************************
    Public Const GaugeDelay_default As Double = 0
    Public Const GaugeDelay_minimum As Double = 0
    ''' <summary>
    ''' The delay is a Double limited to 0–1. The divider and major limits below go up to
    ''' 10,000,000.
    ''' </summary>
    Public Const GaugeDelay_maximum As Double = 1

    Public Const GaugeDivider_default As Integer = 0
    Public Const GaugeDivider_minimum As Integer = 0
    Public Const GaugeDivider_maximum As Integer = 10000000

    Public Const GaugeMajor_default As Integer = 0
    Public Const GaugeMajor_minimum As Integer = 0
    Public Const GaugeMajor_maximum As Integer = 10000000


    Public Const GaugeSize_default As Integer = 300
    Public Const GaugeSize_minima As Integer = 130
    Public Const GaugeSize_massima As Integer = 500

#End Region

#Region "Commands sizes and hue"
    Public Const CommandSize_default As Integer = 50
    Public Const CommandSize_minima As Integer = 15
    Public Const CommandSize_massima As Integer = 300

    Public Const CommandHue_default As Integer = 0
    Public Const CommandHue_minima As Integer = 0
    ''' <summary>
    ''' On a hue wheel, 0 and 360 are the same colour.
    ''' </summary>
    Public Const CommandHue_massima As Integer = 360

#End Region

    '*************************************************************************************
    Public Enum CALIBRATIONLOCATION
        ''' <summary>
        ''' FILETYPE is 0 and ONLINETYPE is 1, the same numbers as MODO_FILE and MODO_ONLINE. With
        ''' Option Strict On, converting between this enum and those Byte constants needs an
        ''' explicit conversion.
        ''' </summary>
        FILETYPE
        ONLINETYPE
    End Enum

    Public Const CTRL_TIPO_INDEFINITO As Short = 0
    Public Const CTRL_TIPO_TESTO As Short = 1
    Public Const CTRL_TIPO_MEASUREMENT As Short = 2
    Public Const CTRL_TIPO_LED As Short = 4
    Public Const CTRL_TIPO_GAUGE As Short = 5
    Public Const CTRL_TIPO_POTENTIOMETER As Short = 6
    Public Const CTRL_TIPO_MEM18 As Short = 11
    Public Const CTRL_TIPO_MEMORYVIEW As Short = 13
    Public Const CTRL_TIPO_CALIBRATIONVALUE As Short = 103
    Public Const CTRL_TIPO_CALIBRATIONCURVE As Short = 104
    Public Const CTRL_TIPO_CALIBRATIONMAP As Short = 105
    ''' <summary>
    ''' Each text-display member is its base control type plus 20: 103 → 123, 104 → 124, 105 → 125.
    ''' </summary>
    Public Const CTRL_TIPO_CALIBRATIONVALUE_COME_TESTO As Short = 123
    Public Const CTRL_TIPO_CALIBRATIONCURVE_COME_TESTO As Short = 124
    Public Const CTRL_TIPO_CALIBRATIONMAP_COME_TESTO As Short = 125
    '*************************************************************************************
    Public Const DESCRITTORE_DTB As Byte = 1

    Public Const MODO_FILE As Byte = 0
    Public Const MODO_ONLINE As Byte = 1
    ''' <summary>
    ''' The states are numbered 0 to 4 in the order their names give.
    ''' </summary>
    Public Const RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_0_AZZERATA As Byte = 0
    Public Const RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA As Byte = 1
    Public Const RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_2_ESAUDIBILE As Byte = 2
    Public Const RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_3_EFFETTUATA As Byte = 3
    Public Const RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_4_RESETTATA As Byte = 4
    Public Const EctDtbVersion_const As Integer = 2

    '*************************************************************************************
    Public Const LUNGHEZZA_STRINGASIZE As Byte = 10
    Public Const LUNGHEZZA_STRINGA_INDIRIZZO As Byte = 10
    ''' <summary>
    ''' A field value that contains "|" splits into extra fields at this separator.
    ''' </summary>
    Public Const separatorecampi As String = "|"

    Public Enum ArrayStabilitylevels As Integer
        ''' <summary>
        ''' The levels rise in step with the stages their names describe, so comparing with "&lt;"
        ''' or "&gt;=" only stays meaningful while this order is kept.
        ''' </summary>
        NotPreloaded = 0
        PreloadedButNotLoadedAndNotRead = 1
        PreloadedAndLoadedButNotRead = 2
        PreloadedAndLoadedAndRead = 3
        ' The displays' (027) names for the same stages of a table's data: none yet (the first data
        ' awaited: a table starts and is reset here), its start reached, data arriving (not yet
        ' stable), all data read and stable.
        NotDefined = NotPreloaded
        Unspecified = NotPreloaded
        Not_Available = NotPreloaded
        Waiting_First_Data = NotPreloaded
        Arrivato_inizio_Tabella = PreloadedButNotLoadedAndNotRead
        In_Stabilization = PreloadedAndLoadedButNotRead
        Unstable = PreloadedAndLoadedButNotRead
        Updating_the_DSP_values = PreloadedAndLoadedButNotRead
        Stabile = PreloadedAndLoadedAndRead
        Stabilizzato = PreloadedAndLoadedAndRead
        Stable = PreloadedAndLoadedAndRead
        ValidStable = PreloadedAndLoadedAndRead
        IsOK_and_Not_Updating_the_DSP_values = PreloadedAndLoadedAndRead
        ' A state of its own past the stages (the displays' poll reloads a table in it): the remote
        ' side reports all its data sent.
        Has_all_data_is_OK_sent_by_remote = 4
    End Enum


    Public Const EDBOpen As Byte = 0
    Public Const EDBParolaPro As Byte = 1

    Public Const ECTMenuLike As Byte = 1
    Public Const ECTDeviceLike As Byte = 2
    Public Const ECTUserLike As Byte = 3
    Public Const ECTDisplayLike As Byte = 4
    Public Const ECTUserInfoLike As Byte = 5


    ''' <summary>
    ''' The highest index here is 32, so an array read with these indices needs at least 33
    ''' elements. Positions 7–9, 12–27 and 29–31 have no name here.
    ''' </summary>
    Public Const EDBDtbV1Index As Integer = 0
    Public Const EDBDtbV2Index As Integer = 1
    Public Const EDBDtbV3Index As Integer = 2
    Public Const EDBDtbWwProtectedIndex As Integer = 3
    Public Const EDBDtbTypeRelatedV1Index As Integer = 4
    Public Const EDBDtbTypeRelatedV2Index As Integer = 5
    Public Const EDBDtbTypeRelatedV3Index As Integer = 6
    Public Const EDBDtbTypeIndex As Integer = 10
    Public Const EDBDtbEncodingLevelIndex As Integer = 11
    Public Const EDBDtbFrozenIndex As Integer = 28
    Public Const EDBDtbLogIndex As Integer = 32

    ''' <summary>
    ''' These are ordinal values 0, 1 and 2, not code pages. The code page numbers are
    ''' LEGACY_FILE_ENCODING (1252) and DEFAULT_UTF8_FILE_ENCODING (65001).
    ''' </summary>
    Public Enum EDBEncodingLevel As Integer
        undefined
        WE1252
        UTF8
    End Enum

#Region "Samplings"
    'multi SAMPLING INTERVALS  


    Public Enum SamplingTypes As Integer

        ''' <summary>
        ''' Only Disabled has an explicit value. MaxSpeed is therefore 0 and Custom is 1, so a field
        ''' of this type that is never set starts as MaxSpeed, not Disabled.
        ''' </summary>
        Disabled = -1

        MaxSpeed

        Custom

        CON_AD_OGNI_GIRO = MaxSpeed
        PER_PASSO = Custom

        ' The displays' (027) names: every given period; and the
        ' sampling kinds its controls offer besides (on an event, on change and periodically, on
        ' every store while active, periodically with a manual trigger).
        customspeed = Custom
        Periodic = Custom
        [Event] = 2
        OnChangeAndPeriodic = 3
        OnEveryStoreIfActive = 4
        Configurable_period_with_impulsive_manual_activator = 5
    End Enum


#End Region

    '*************************************************************************************

    '*************************************************************************************
    Public Const ECURequestedSTLocation As Byte = MEMOTS
    ''' <summary>
    ''' ECURequestedSTLocation is MEMOTS (0) and ELFTS is 2, so 1 is the only value left for this
    ''' file location.
    ''' </summary>
    Public Const FILEREQUESTESTDSTLOCATION As Byte = 1

    '*************************************************************************************

    '******************************************
#Region "Tipo rappresentazione"

#Region "Hex databases"
    ' ATTENZIONE, CORREGGERE SULLE HEX DATABASE IN SETUP LE OCCORRENZE DI HEX_WITHOUT_BYTE_ORDER (C'E HEX HEX PRINT AL POSTO DI
    '    HEX_WITHOUT_BYTE_ORDER

    Public Enum REPRESENTATION_TYPE_HEX_DBNUMBERS As Short
        ''' <summary>
        ''' Each value is the REPRESENTATION_TYPE_INDEXLIST value of the same name times 256, kept
        ''' in the high byte with the low byte zero. For example, BINARY is 3 × 256 = 768 and TEXT
        ''' is 4 × 256 = 1024, so moving between the two enums is an 8-bit shift. Because the type
        ''' is Short, 127 is the highest index that fits (32512); 128 would need 32768.
        ''' </summary>
        UNSIGNED_INT_TO_DECIMAL = 0
        SIGNED_INT_TO_DECIMAL = 256
        HEX_WITHOUT_BYTE_ORDER = 512
        BINARY = 768
        TEXT = 1024
        PUNTATORE_HEX_WITH_BYTE_ORDER = 1280
        FLOAT_ESPERIMENTO_4_12_132_4_12_133 = 1536
        ' The device editor's (A2L import) names of the same representations.
        UNSIGNED_ = UNSIGNED_INT_TO_DECIMAL
        SIGNED_ = SIGNED_INT_TO_DECIMAL
        HEX_ = HEX_WITHOUT_BYTE_ORDER
        BINARY_ = BINARY
        ASCII_ = TEXT
        FLOAT_ = FLOAT_ESPERIMENTO_4_12_132_4_12_133
    End Enum


#End Region


    Public Enum REPRESENTATION_TYPE_INDEXLIST As Short
        ''' <summary>
        ''' These are the plain positions 0 to 6. The same name in REPRESENTATION_TYPE_HEX_DBNUMBERS
        ''' holds this value times 256.
        ''' </summary>
        UNSIGNED_INT_TO_DECIMAL = 0
        SIGNED_INT_TO_DECIMAL = 1
        HEX_WITHOUT_BYTE_ORDER = 2
        BINARY = 3
        TEXT = 4
        PUNTATORE_HEX_WITH_BYTE_ORDER = 5
        FLOAT_ESPERIMENTO_4_12_132_4_12_133 = 6
    End Enum

#End Region
    Public Const MSBLSB_CONST As Short = 0
    Public Const LSBMSB_CONST As Short = 1

#Region "Variabili ECT Calibration (CDB_TYPE)"
    Public Enum CALIBRATION_VARIABLE_ECT_TYPE As Integer
        UNDEFINED = 0
        NUMERO_1_2_4_BYTE = 1
        CURVA_BYTE = 2
        MAPPA_BYTE = 3
        CURVA_WORD = 4
        MAPPA_WORD = 5
        STRINGA = 6
        CURVA_VALORISOGLIA_BYTE = 7
        MAPPA_VALORISOGLIA_BYTE = 8
        NUMERO_BIT = 9
        NUMERO_CHECKSUM = 10

        ''' <summary>
        ''' Each MIN member is its MAX member plus 10: RPM 12 → 22, TINJ 13 → 23, PRESS1 14 → 24,
        ''' and so on up to PRESS7 20 → 30.
        ''' </summary>
        LIMITE_RPM_MAX = 12
        LIMITE_TINJ_MAX = 13
        LIMITE_PRESS1_MAX = 14
        LIMITE_PRESS2_MAX = 15
        LIMITE_PRESS3_MAX = 16
        LIMITE_PRESS4_MAX = 17
        LIMITE_PRESS5_MAX = 18
        LIMITE_PRESS6_MAX = 19
        LIMITE_PRESS7_MAX = 20

        LIMITE_RPM_MIN = 22
        LIMITE_TINJ_MIN = 23
        LIMITE_PRESS1_MIN = 24
        LIMITE_PRESS2_MIN = 25
        LIMITE_PRESS3_MIN = 26
        LIMITE_PRESS4_MIN = 27
        LIMITE_PRESS5_MIN = 28
        LIMITE_PRESS6_MIN = 29
        LIMITE_PRESS7_MIN = 30

        NOME_E_DATA = 50
        STUB_BYTES = 51
        STUB_BITS = 52

        ASSE_CONDIVISO_BYTE = 60
        ASSE_CONDIVISO_WORD = 61

        ''' <summary>
        ''' Each shared-axes member is the matching plain member plus 60: CURVA_BYTE 2 → 62,
        ''' MAPPA_WORD 5 → 65, MAPPA_VALORISOGLIA_BYTE 8 → 68. The value 66 is unused because plain
        ''' 6 is STRINGA.
        ''' </summary>
        CURVA_ASSICONDIVISI_BYTE = 62
        MAPPA_ASSICONDIVISI_BYTE = 63
        CURVA_ASSICONDIVISI_WORD = 64
        MAPPA_ASSICONDIVISI_WORD = 65
        CURVA_VALORISOGLIA_ASSICONDIVISI_BYTE = 67
        MAPPA_VALORISOGLIA_ASSICONDIVISI_BYTE = 68

        ''' <summary>
        ''' Each no-axis member is the matching plain member plus 70: CURVA_BYTE 2 → 72 through
        ''' MAPPA_WORD 5 → 75. Any code that derives one member from another through these offsets
        ''' depends on this pattern.
        ''' </summary>
        CURVA_NOASSE_BYTE = 72
        MAPPA_NOASSE_BYTE = 73
        CURVA_NOASSE_WORD = 74
        MAPPA_NOASSE_WORD = 75

        ' Names the device validation uses for the same codes: OneDimension/TwoDimension byte
        ' curves and maps are the byte types, Short the word types, Value the threshold (valori
        ' soglia) types; Float/ScaledFloat the byte/word types on shared axes; on the shared axes
        ' and cuboids One is the byte and Two the word type. Single values: HexByte 1, 2 or 4 bytes,
        ' State bits, Text the string, NecDomain and ValueAndState the byte and bit stubs.
        CurvesHexByteOneDimensionXAxe = CURVA_BYTE
        CurvesHexByteTwoDimensionXAxe = CURVA_BYTE
        CurvesHexShortTwoDimensionXAxe = CURVA_WORD
        ValueCurvesHexByteOneDimensionXAxe = CURVA_VALORISOGLIA_BYTE
        ValueCurvesHexByteTwoDimensionXAxe = CURVA_VALORISOGLIA_BYTE
        ValueCurvesHexShortTwoDimensionXAxe = CURVA_VALORISOGLIA_BYTE
        CurvesFloatTwoDimensionXAxe = CURVA_ASSICONDIVISI_BYTE
        CurvesScaledFloatTwoDimensionXAxe = CURVA_ASSICONDIVISI_WORD
        ValueCurvesHexFloatTwoDimensionXAxe = CURVA_VALORISOGLIA_ASSICONDIVISI_BYTE
        MapsHexByteOneDimensionXAxe = MAPPA_BYTE
        MapsHexByteTwoDimensionXAxe = MAPPA_BYTE
        MapsHexShortTwoDimensionXAxe = MAPPA_WORD
        ValueMapsHexByteOneDimensionXAxe = MAPPA_VALORISOGLIA_BYTE
        ValueMapsHexByteTwoDimensionXAxe = MAPPA_VALORISOGLIA_BYTE
        ValueMapsHexShortTwoDimensionXAxe = MAPPA_VALORISOGLIA_BYTE
        MapsFloatTwoDimensionXAxe = MAPPA_ASSICONDIVISI_BYTE
        MapsScaledFloatTwoDimensionXAxe = MAPPA_ASSICONDIVISI_WORD
        ValueMapsHexFloatTwoDimensionXAxe = MAPPA_VALORISOGLIA_ASSICONDIVISI_BYTE
        CurvesFloatOneDimensionSharedAxes = ASSE_CONDIVISO_BYTE
        CurvesFloatTwoDimensionSharedAxes = ASSE_CONDIVISO_WORD
        CuboidsFloatOneDimensionSharedAxes = MAPPA_BYTE
        CuboidsFloatTwoDimensionSharedAxes = MAPPA_WORD
        CalibrationValueHexByte = NUMERO_1_2_4_BYTE
        CalibrationValueStateHexByte = NUMERO_BIT
        CalibrationValueText = STRINGA
        NecDomain = STUB_BYTES
        CalibrationValueAndStateHexByte = STUB_BITS
        ' The device editor's names: the types new objects start with (a descriptor's first value is
        ' its 32-byte name and date record, later values 1-byte numbers, curves word curves, maps
        ' and cuboids word maps, shared axes word axes) and the A2L import's kinds.
        UINT8 = NUMERO_1_2_4_BYTE
        FLOAT = NOME_E_DATA
        INT16 = CURVA_WORD
        UINT16 = MAPPA_WORD
        FLOAT_16 = ASSE_CONDIVISO_WORD
        NumericValueType = NUMERO_1_2_4_BYTE
        AsciiStreamType = STRINGA
        AsciiStringType = STRINGA
        ChecksumType = NUMERO_CHECKSUM
        SharedAxisByteType = ASSE_CONDIVISO_BYTE
        SharedAxisWordType = ASSE_CONDIVISO_WORD
    End Enum

#End Region
#Region "ECT Menu - codice dei Window Modes"


#End Region
#Region "ECT ELVENO doMain LINK PROFILE"

#End Region

    ''' <summary>
    ''' The list order is CAN, K-LINE, ETHERNET, ISO-CAN-FD. A list index is not a line code: index
    ''' 2 is ETHERNET, whose code is 4, and index 3 has code 8. Use FromStringToCode to get the code
    ''' back. The list is a shared, changeable field.
    ''' </summary>
    Public AvailableLines As New List(Of String)() From {CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN_LINE_CODE),
                                                         CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LINE_CODE),
                                                         CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.ETHERNET_LINE_CODE),
                                                         CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.ISO_CAN_FD_LINE_CODE)}

    Public Enum GRAFICO_2D_TYPES As Integer
        GRAFICO_ASSENTE_CONST = 0
        GRAFICO_MONO_CONST = 1
        GRAFICO_RIGHE_CONST = 2
        GRAFICO_COLONNE_CONST = 3
    End Enum


#Region "Messaggi di dominio"


#Region "Grafica"

#End Region

#End Region
    ''' <summary>
    ''' These fields are 0, which is WM_NULL, until they are assigned at run time. If they are
    ''' filled by RegisterWindowMessage, valid values lie from &amp;HC000 to &amp;HFFFF, and 0 means
    ''' registration failed.
    ''' </summary>
    Public WM_ECTDN_CLEAR_CALIBRATION_PASSWORD As Integer
    Public WM_ECTDN_NEW_CALIBRATION_PASSWORD As Integer
    Public WM_ECTDN_LANGUAGE As Integer

    Public WM_ECTDN_SAVE_WORKSPACE As Integer
    Public WM_ECTDN_WORKSPACE_SAVED As Integer
    Public WM_ECTDN_CLOSE As Integer

    Public WM_ECTDN_COMMSTATUS As Integer
    Public WM_ECTDN_NOTIFY_REQUEST As Integer
    Public WM_ECTDN_NOTIFY As Integer
    Public WM_ECTDN_NOTIFY_WINDOWSTATE As Integer
    Public WM_ECTDN_DEVICELISTSTATUSCHANGE As Integer


    Public WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED As Integer

    Public WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED As Integer

    Public WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED As Integer
    Public WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED As Integer

#Region "Message Infrastructure"
#End Region

    Public WM_ECTDN_CEILING As Integer

    Public WM_ECTDN_ALIGN_TOP As Integer
    Public WM_ECTDN_ALIGN_LEFT As Integer
    Public WM_ECTDN_ALIGN_HEIGHT As Integer
    Public WM_ECTDN_ALIGN_WIDTH As Integer

    Public WM_ECTDN_TARGET_SCREEN_SCALE As Integer
    '*************************************************************************************
    '(STANDARD E ASAP3) 
    Public WM_ECTDN_RELOAD_DEVICE As Integer
    Public WM_ECTDN_WINDOWSTATE As Integer

    Public WM_ECTDN_RESET_MAIN_DEVICE As Integer
    Public WM_ECTDN_RESET_DEVICE_LIST As Integer

    Public WM_ECTDN_SUSPENDCOMMUNICATION As Integer
    Public WM_ECTDN_RESUMECOMMUNICATION As Integer
    Public WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY As Integer
    Public WM_ECTDN_SENDDEBUGMESSAGE As Integer

    ''' <summary>
    ''' A process that receives a message by name only gets the same message when it uses exactly
    ''' the same string, so these strings must match in every program that exchanges them.
    ''' </summary>
    Public Const MSG_ECTDN_SAVE_WORKSPACE As String = "TELLARODN_SAVE_WORKSPACE"
    Public Const MSG_ECTDN_WORKSPACE_SAVED As String = "TELLARODN_WORKSPACE_SAVED"
    Public Const MSG_ECTDN_CLOSE As String = "TELLARODN_CLOSE"
    Public Const MSG_ECTDN_NOTIFY_REQUEST As String = "TELLARODN_NOTIFY_REQUEST"
    Public Const MSG_ECTDN_NOTIFY As String = "TELLARODN_NOTIFY"
    Public Const MSG_ECTDN_NOTIFY_WINDOWSTATE As String = "TELLARODN_NOTIFY_WINDOWSTATE"
    Public Const MSG_ECTDN_DEVICELISTSTATUSCHANGE As String = "TELLARODN_DEVICELISTSTATUSCHANGE"

    Public Const MSG_ECTDN_CALIBRATIONCOMMONPARAMETERCHANGED As String = "TELLARODN_CALIBRATIONCOMMONPARAMETERCHANGED"
    Public Const MSG_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED As String = "TELLARODN_CALIBRATIONCOMMONBPVISIBILITYCHANGED"


    Public Const MSG_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED As String = "TELLARODN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED"

    Public Const MSG_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED As String = "TELLARODN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED"
    Public Const MSG_ECTDN_NOTIFY_CALIBRATIONCHANGEISDONE As String = "TELLARODN_NOTIFY_CALIBRATIONCHANGEISDONE"
    Public Const MSG_ECTDN_CEILING As String = "TELLARODN_CEILING"

    Public Const MSG_ECTDN_ALIGN_TOP As String = "TELLARODN_ALIGN_TOP"
    Public Const MSG_ECTDN_ALIGN_LEFT As String = "TELLARODN_ALIGN_LEFT"
    Public Const MSG_ECTDN_ALIGN_HEIGHT As String = "TELLARODN_ALIGN_HEIGHT"
    Public Const MSG_ECTDN_ALIGN_WIDTH As String = "TELLARODN_ALIGN_WIDTH"

    Public Const MSG_ECTDN_TARGET_SCREEN_SCALE As String = "TELLARODN_TARGET_SCREEN_SCALE"
    Public Const MSG_ECTDN_COMMSTATUS As String = "TELLARODN_COMMSTATUS"
    '*************************************************************************************
    '(STANDARD E ASAP3)
    Public Const MSG_ECTDN_LANGUAGE As String = "TELLARODN_LANGUAGE"
    Public Const MSG_ECTDN_CALIBRATION_CHANGE As String = "TELLARODN_CALIBRATION_CHANGE"
    Public Const MSG_ECTDN_SPREAD_COMMSTATUS As String = "TELLARODN_SPREAD_COMMSTATUS"
    Public Const MSG_ECTDN_RELOAD_DEVICE As String = "TELLARODN_RELOAD_DEVICE"
    ''' <summary>
    ''' Unlike the others, this string starts with MSG_ rather than ELVENO_, so filtering on the
    ''' TELLARODN_ prefix misses it.
    ''' </summary>
    Public Const MSG_ECTDN_RELOAD_DEVICE_BROADCAST As String = "MSG_ECTDN_RELOAD_DEVICE_BROADCAST"
    Public Const MSG_ECTDN_WINDOWSTATE As String = "TELLARODN_WINDOWSTATE"
    Public Const MSG_ECTDN_RESET_MAIN_DEVICE As String = "TELLARODN_RESET_MAIN_DEVICE"
    Public Const MSG_ECTDN_RESET_DEVICE_LIST As String = "TELLARODN_RESET_DEVICE_LIST"

    Public Const MSG_ECTDN_SUSPENDCOMMUNICATION As String = "TELLARODN_SUSPENDCOMMUNICATION"
    Public Const MSG_ECTDN_RESUMECOMMUNICATION As String = "TELLARODN_RESUMECOMMUNICATION"
    Public Const MSG_ECTDN_SUSPENDCOMMUNICATIONCHECK As String = "TELLARODN_SUSPENDCOMMUNICATIONCHECK"
    Public Const MSG_ECTDN_SUSPENDCOMMUNICATIONCHECKCOMMANDDELIVERED As String = "TELLARODN_SUSPENDCOMMUNICATIONCHECKCOMMANDDELIVERED"
    Public Const MSG_ECTDN_RESUMECOMMUNICATIONCHECK As String = "TELLARODN_RESUMECOMMUNICATIONCHECK"
    Public Const MSG_ECTDN_CLEAR_CALIBRATION_PASSWORD As String = "TELLARODN_CLEAR_CALIBRATION_PASSWORD"
    Public Const MSG_ECTDN_NEW_CALIBRATION_PASSWORD As String = "TELLARODN_NEW_CALIBRATION_PASSWORD"
    Public Const MSG_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY As String = "TELLARODN_STORE_CURRENT_WORKSPACE_IN_REGISTRY"
    Public Const MSG_ECTDN_SENDDEBUGMESSAGE As String = "TELLARODN_SENDDEBUGMESSAGE"

#Region "Set di caratteri buoni"
    ''' <summary>
    ''' These two sets are identical. They match Parola_goodkey without the characters =!()'%.
    ''' </summary>
    Public Const EnglishAlphabet_Numbers_Minus_Undescore_goodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_"
    Public Const EnglishAlphabet_calibration_file_goodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_"
#End Region

    Public Const ManagedFont_Minimum_Height As Single = 8

    Public Const ManagedFont_Default_Height As Single = 9
    Public Const ManagedFont_Maximum_Height As Single = 11

    ''' <summary>
    ''' As a ReadOnly field, other assemblies read this value at run time instead of copying it in
    ''' when they are built.
    ''' </summary>
    Public ReadOnly BelnoNorTitle As String = "ELVENO Xdb Editor"
End Module
