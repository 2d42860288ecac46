Namespace MelriZa
''' <summary>
''' State of a bit-flag command control and the bit operation a write does: a set bit (on) or a
''' cleared one (off), a partial match, a disabled control, or a radio group that can't be changed.
''' </summary>
Public Enum BitOperation As Byte
    VOCE_OFF = 0
    stato0 = 0
    ClearBits = 0
    VOCE_ON = 1
    stato1 = 1
    SetBits = 1
    BIT_FLAG_ON = 1
    VOCE_INCOMPLETA = 2
    Disabled = 3
    BitsButtonAndRadioCheckedAndSignalCantModify = 4
End Enum

''' <summary>
''' The kind of a log: general (F3), manual, fixed area, the single row written at once, and the
''' strip chart's snapshot; the values are the log kinds LogManager counts and indexes by
''' (CountLogDisplays 0 general, 1 fixed area, 4 manual; BuildLogEntryIndex takes every display for 3).
''' </summary>
Public Enum LogModeEnum
    GENERAL = 0
    MANUAL = 4
    FIXEDAREA = 1
    ONE = 2
    STRIPCHARTSNAPSHOT = 3
End Enum
End Namespace

Namespace MelriZa
''' <summary>
''' The kind of a display control (CtrlWinClass.tipo), under every name the files use: labels,
''' measure boxes, LEDs and bars, gauges, knobs, memory address and dump, command buttons and the
''' calibration controls (a calibration that is missing from the device reads 20 more, 123-125).
''' </summary>
Public Enum CtrlTypeEnum As Short
    OPERATING_LABEL = 1
    CTRL_DEVICE = 1
    _TEXT = 1
    MEASURE_SWITCH = 2
    _NUMERIC = 2
    FIXED_TEXT = 3
    VARIABLE_SWITCH = 4
    CTRL_LED = 4
    _LED = 4
    LEVEL_VARIABLE = 5
    _GAUGE = 5
    _POT = 6
    CT_POTENZIOMETRO = 6
    RECTANGLE = 7
    ELLIPSE = 8
    COMPLEX_VARIABLE_BUTTON = 9
    CTRL_PUSHBUTTON = 9
    FRAME = 10
    _MEMRD = 11
    VXD_TABLE = 12
    _DUMPMEM = 13
    CTRL_CHECKBUTTON = 14
    CTRL_ZERO_COMPARATOR = 15
    CTRL_ROUTINE_ACTIVATOR = 16
    CTRL_IMAGE_MIRRORING = 17
    CT_EXPORT = 20
    CT_MAIL = 21
    CT_BUS_INPUT = 22
    CALIBRATION_VARIABLE = 103
    CALIBRATION_LABEL = 103
    _CALIBVALUE = 103
    CALIBRATION_SCALAR = 104
    _CALIBCURVE = 104
    CTRL_COMPARATOR = 104
    CT_INDICATORE_PAD_X = 104
    CALIBRATION_ARRAY = 105
    _CALIBMAP = 105
    CTRL_HISTERESIS_COMPARATOR = 105
    CT_INDICATORE_PAD_X_2 = 105
    indicatore = 1
    lettura = 2
    indicatore_tielle = 3
    led = 4
    potenziometro = 6
    multilinelettura = 11
    PlotTrace = 12
    MemoryDump = 13
    grafico = 103
    CTRL_TIPO_TESTO = 1
    CTRL_TIPO_MIS = 2
    CTRL_TIPO_LED = 4
    CTRL_TIPO_GAUGE = 5
    CTRL_TIPO_POT = 6
    CTRL_TIPO_MEM = 11
    CTRL_TIPO_MEMDUMP = 13
    CTRL_TIPO_CALIBRAZIONE = 103
    CTRL_TIPO_CALIBRAZIONE_CURVA = 104
    CTRL_TIPO_CALIBRAZIONE_MAPPA = 105
    ARRAY_CALIBRAZIONE = 104
    ARRAY_CALIBRAZIONE_2D = 105
    ARRAY_MATRIX = 105
    ConfigurAzione_LISTA_CALIBRAZIONE = 103
    ConfigurAzione_LISTA_LINEARIZZAZIONE = 104
    ConfigurAzione_LISTA_TARATURA = 105
    TIPO_MANOPOLA_CAMBIO = 6
    TIPO_SLIDER_SINGOLO = 103
    TIPO_SLIDER_DOPPIO = 104
    CalibrationArray = 104
    PwmCalibrationArray = 105
    RadioButton = 9
    RadioButtonAC = 14
End Enum

''' <summary>How a control's value is shown (CtrlWinClass.RepresentationAndControlType), as the displays store it
''' (LorneNex.REPRESENTATION_TYPE_HEX_DBNUMBERS): 0 unsigned, 256 signed, 512 hex, 768 binary, 1024 text, 1280 hex in
''' the device's byte order.</summary>
Public Enum ECTBlockClass
    DATA_INTEGER = 0
    DATA_ANALOG = 256
    DATA_HEX = 512
    ENUM_HEX = 1280
    STRING_BIN = 768
    STRING_ASCII = 1024
    RAPPRESENTAZIONE_SDECIMALE = ENUM_HEX
    RAPPRESENTAZIONE_AUTOMATICA = DATA_ANALOG
    RAPPRESENTAZIONE_ESADECIMALE = DATA_HEX
    RAPPRESENTAZIONE_ESADECIMALE_DISC = ENUM_HEX
    RAPPRESENTAZIONE_BINARIA = STRING_BIN
    RAPPRESENTAZIONE_STRINGA = STRING_ASCII
End Enum

''' <summary>Whether a control's unit of measure is shown (CtrlWinClass.UMisEn).</summary>
Public Module Enumerators
    Public Enum abilitazione As Byte
        Disabilitato = 0
        Enabilitato = 1
    End Enum
End Module

''' <summary>A command button: a number it writes with no feedback, or a string it writes and reads back.</summary>
Public Enum DeviceType
    Gauge = 0
    numerico_ComandatoNoFeedBack = 1
    stringa_ComandataAeFeedBack = 2
End Enum

''' <summary>A display window fixed in the fixed area or floating.</summary>
Public Enum WINDOW_MODE
    FLOATING_WINDOW_MODE = 0
    FIXED_WINDOW_MODE = 1
End Enum
End Namespace

Namespace MelriZa
''' <summary>
''' The kinds of control the properties dialog edits, as their control type (CtrlWinClass.tipo): text,
''' measure box, LED, gauge, slider, memory address, memory dump.
''' </summary>
Public Enum DISPLAY_STRUCT_ID
    litestringa = 1
    Scalar_NUM = 2
    led = 4
    STRIP_CHART = 5
    Histo1D = 6
    Bool = 11
    campo_dump_eeprom = 13
End Enum

''' <summary>The sliders of the external knob box.</summary>
Public Enum POT_SLIDER_ID
    Pot_Sldr_Volume = 0
    Pot_Sldr_Gain1 = 1
    Pot_Sldr_Zoom = 2
    Pot_Sldr_Focus = 3
    Pot_Sldr_Iris = 4
    Pot_Sldr_Preset = 5
    Pot_Sldr_Voice = 6
End Enum

Public Enum POT_SLIDER_ORIENTATION_ID
    Pot_Sldr_horizontal = 0
    Pot_Sldr_vertical_down_to_up = 1
End Enum

''' <summary>The colours a LED can light in.</summary>
Public Enum LED_COLOR_IDX
    LED_COLOR_RED = 0
    LED_COLOR_GREEN = 1
    LED_COLOR_YELLOW = 2
    LED_COLOR_BLUE = 3
    LED_COLOR_AZURE = 4
    LED_COLOR_VIOLET = 5
End Enum

''' <summary>Date formats of a value shown as a date.</summary>
Public Enum CNV_APPO_IDX
    CNV_APPO_IDX_formatto_data_nella_forma_gg_mm_aaa = 0
    CNV_APPO_IDX_formatto_data_nella_forma_mm_gg_aaa = 1
    CNV_APPO_IDX_formatto_data_nella_forma_gg_mm_aaaa = 2
    CNV_APPO_IDX_formatto_data_nella_forma_mm_gg_aaaa = 3
End Enum

''' <summary>The colour set of a 3D chart's delta view.</summary>
Public Enum TipoColoriSmart3DeltaY
    ColoreNero = 0
    ColoreBianco = 1
    ColoreRosso = 2
    ColoreVerde = 3
    ColoreVerdeLimeDark = 4
    ColoreVerdeLimeLight = 5
End Enum

''' <summary>The kind of editor a detail row of the properties dialog shows.</summary>
Public Enum enTypeOfControlForDetailsDialogBox
    DetailsCheckBox = 0
    DetailsReadOnlyRichiestaStato_CheckBox = 1
    DetailsReadOnlyTextBox = 2
    DetailsComboBitIndexControl = 3
End Enum

''' <summary>What one bit of a bit-flag control drives.</summary>
Public Enum enTypeOfControlForDetailsDialogBit
    OutOnOff = 0
    OutPWM = 1
    comp = 2
    evPotKnob = 3
End Enum

''' <summary>The main menu's connection request (WM_ECTDN_COMMSTATUS) as the poll loop's command.</summary>
Public Enum COMMSTATUS
    Connected = AppState.DisplayState.CommunicationCommand.Query
    DisConnected = AppState.DisplayState.CommunicationCommand.DisconnectPause
    Standby = AppState.DisplayState.CommunicationCommand.StandBy
End Enum

''' <summary>The channels a strip chart window adds: its own chart or every other kind.</summary>
Public Enum TypeChannel
    StripChart = 0
    TheRest = 1
End Enum

''' <summary>Why the charts of a window are started again.</summary>
Public Enum enumTypeRequestInStartstop
    Start = 0
    SamplingChanged = 1
End Enum
End Namespace

Namespace MelriZa
''' <summary>A calibration's category as its file extension follows it (TalvaLor's categories).</summary>
Public Enum CALIBRATION_CATEGORY_TYPES
    ECTLab = LandaVik.LorneNex.SoftwareCategory.systemArea
    ECTPro = LandaVik.LorneNex.SoftwareCategory.parameters
    ECTProAdvanced_Standard = LandaVik.LorneNex.SoftwareCategory.software
    ECTProAdvanced = LandaVik.LorneNex.SoftwareCategory.CustomCalibration
End Enum
End Namespace

Namespace BitSequenceConversion
''' <summary>A control's sampling (LorneNex.SamplingTypes) as the poll loop names it.</summary>
Public Enum SAMPLINGTYPE
    SWEEPINGTYPE = LandaVik.LorneNex.SamplingTypes.MaxSpeed
    CONTINUOUSMEASUREMENT = LandaVik.LorneNex.SamplingTypes.Custom
    SINGLEMEASUREMENT = LandaVik.LorneNex.SamplingTypes.Disabled
End Enum
End Namespace
