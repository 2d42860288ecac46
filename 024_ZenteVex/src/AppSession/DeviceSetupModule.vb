' Holds application-wide state in public module fields and the startup routines that fill and use
' it. SaveDeviceSettings reads each option from the settings store through DevicesXml, forces it
' into its allowed range, and writes a default back when the key is missing. It also takes the
' language from the registry. StartApplication checks required components, builds the menu data
' sets and loads the device list into DeviceListTable, ending the process if any check fails.
' UpdateMainFormState and AdjustBlinkInterval act on that state afterwards. DevicesXml,
' RemoteDevice, Remotable32Agent and ServerNodes are dereferenced without checks, so they must be
' assigned before the methods that use them run.
Imports System.IO
Imports System.Xml.Serialization
Imports GallaNor.BriraLix
Imports ECTCommLibrary.ECTCommunicationModule
Imports LandaVik.RegistryUtilityModule
Imports LandaVik.VersionModule
Imports LandaVik.ProgramModule
Imports GallaNor.MessageModule
Imports LandaVik.CRCModule
Imports LandaVik.UtilityModule
Imports LandaVik
Imports LandaVik.Folders
Imports LandaVik.StringModule
Imports LandaVik.LorneNex
Imports LandaVik.FileModule
Imports TelvaVik
Imports ECTDbClassLibrary
Imports IxneLor
Imports VallaLin
Imports ECTDbListClassLibrary
Imports TalvaLor
Imports RemoteDeviceManagementStartStop
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface
Imports Remotable32AgentStartStop

Namespace AppSession
Module DeviceSetupModule
    ''' <summary>
    ''' Filled by StartApplication from DevicesXml in both the online and offline branches; only the
    ''' online branch checks the result before going on.
    ''' </summary>
    Public DeviceListTable As System.Data.DataTable
    ''' <summary>
    ''' Set by SaveDeviceSettings; a stored value outside 0 to 2 is replaced by KEY_HDR_CRP.
    ''' </summary>
    Public KeyFieldMode As TalvaLor.Calibration.KeyFieldEnum
    ''' <summary>
    ''' Passed as the second argument to every settings read, write and delete, and to the device
    ''' list load, alongside RemoteDevice.
    ''' </summary>
    Public AlterDevice As LandaVik.LorneNex.AlterDeviceEnum = LorneNex.AlterDeviceEnum.Nothing 'determina il tipo di device
    ''' <summary>
    ''' Set to True only at the end of CheckDongleAvailability, after the dongle probe and the
    ''' connection state reset.
    ''' </summary>
    Public Initialized As Boolean = False
    Public ScaleFactor As Double = 1.0#
    Public ScaledSize16 As Integer
    Public RowHeight As Integer
    Public ScaledSize20 As Integer
    Public IsLocalMode As Boolean = False
    ''' <summary>
    ''' Chooses the branch in StartApplication and UpdateMainFormState: offline skips showing the
    ''' main form and validating the device list.
    ''' </summary>
    Public IsOfflineMode As Boolean = False
    Public IsLoaded As Boolean = False
    Public IsBusy As Boolean = False
    '===
    Public CurrentDeviceId As String
    Public IsChangeCheckPending As Boolean
    ''' <summary>
    ''' Cleared at the start of StartApplication.
    ''' </summary>
    Public IsRunning As Boolean
    Public LastError As String
    Public IsConfirmed As Boolean
    Public IsSelected As Boolean
    ''' <summary>
    ''' Built by SaveDeviceSettings as "L" followed by DefaultLanguage, for example 3 gives "L3";
    ''' passed to the data message boxes in StartApplication.
    ''' </summary>
    Public LanguageCode As String
    ''' <summary>
    ''' Read from the registry with a default of 0; any exception while reading or converting also
    ''' leaves it at 0.
    ''' </summary>
    Public DefaultLanguage As Integer
    ''' <summary>
    ''' Only 0 or 1; defaults to 1 when the stored text is anything other than exactly "0" or "1".
    ''' </summary>
    Public EncryptionFlag As Integer
    Public IsCalibrated As Boolean
    Public IsNetworkAvailable As Boolean
    Public HasDongle As Boolean
    Public IsVerified As Boolean
    Public IsSaved As Boolean
    Public IsDirty As Boolean
    Public IsLocked As Boolean
    Public ChannelCount As Integer
    Public PortNumber As Integer
    Public BaudRate As Integer
    Public Timeout As Integer
    Public IsAutoLearn As Boolean
    Public UseCustomMap As Boolean
    ''' <summary>
    ''' This and the following Integer and Short flags hold only 0 or 1 once SaveDeviceSettings has
    ''' run, whatever text the store contains.
    ''' </summary>
    Public LearnEnabled As Integer
    Public SetupMapEnabled As Integer
    Public CustomMapEnabled As Integer
    Public CustomToolsEnabled As Integer
    Public CalculateMd5Enabled As Integer
    Public Md5CheckEnabled As Integer
    Public IsTraceEnabled As Boolean
    Public LearnDevicePath As String
    '0 -> Exit, 1-> OK
    Public HdpCrpMode As Short
    '0 -> Device Name, 1-> Modello
    Public ShowDeviceName As Short
    Public IncludeDeviceNameInCrp As Short
    ''' <summary>
    ''' Unlike most flags, this defaults to 1 when its key is missing.
    ''' </summary>
    Public ShowMessageAfterAdding As Short
    Public NkftEnabled As Short
    Public CrpOutputEnabled As Short
    Public AuxiliaryFlag As Short
    Public ResetDiagEnabled As Short
    Public OutputDiagnosisEnabled As Short
    Public CounterResetEnabled As Short
    ''' <summary>
    ''' Defaults to 1 when its key is missing, as does NameAndDateChangeConfirmation.
    ''' </summary>
    Public NameAndDateChangeEnabled As Integer
    Public NameAndDateChangeConfirmation As Integer
    Public ConsistencyCheckEnabled As Integer
    ''' <summary>
    ''' SaveDeviceSettings sets this to 0 on every run without reading the store.
    ''' </summary>
    Public AutoSelectSameDeviceInAllPages As Integer
    Public MemoryAreasReading As Integer
    Public RemovableDrivesDetection As Integer
    Public NetworkDrivesDetection As Integer
    Public IsStartupComplete As Boolean
    Public AboutForm As IxneLor.AboutBox
    ''' <summary>
    ''' AdjustBlinkInterval reads only element 0, so the list must hold at least one node once a
    ''' device id is set.
    ''' </summary>
    Public ServerNodes As List(Of VallaLin.IxraDex)
    Public ScanForDevice As ECTScanForDevice
    ''' <summary>
    ''' Settings store and device list source; every read and write in SaveDeviceSettings goes
    ''' through it.
    ''' </summary>
    Public DevicesXml As ECTDbClassLibrary.JalvaNo
    'RDM
    Public RemoteDeviceStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    ''' <summary>
    ''' Passed as the first argument to each settings call and to the device list load.
    ''' </summary>
    Public RemoteDevice As IRemoteDeviceManagementInterface
    Public Remotable32AgentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    ''' <summary>
    ''' Probes exported functions of 32-bit DLLs in CheckDongleAvailability and StartApplication,
    ''' and is handed to DllVerify and the device list load.
    ''' </summary>
    Public Remotable32Agent As IRemotable32AgentInterface
    Public Modifier As TalvaLor.CalibrationModifier
    Public IsExpertMode As Boolean
    Public LastSettingValue As String
    Public IsEcuServerInstalled As Boolean
    Public IsDongleAvailable As Boolean
    Public IsSafeMode As Boolean
    Public IsCompact As Boolean
    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub SaveDeviceSettings()

        ' Each block below follows the same pattern: read the key; if the text is not empty,
        ' convert it and reset anything other than 0 or 1 to 0; if it is empty, assign the default
        ' and write it back, so the next run finds the key. Up to MemoryAreasReading, an
        ' out-of-range value is corrected in memory only and the stored text stays as it was. From
        ' ResetDiag on, the corrected value is also written back.
        With DevicesXml
            '=== Legge il Keyfield ===
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CDFX", "KeyField") <> "" Then
                ' CInt is applied to the raw text, not to Val, so the text must be numeric;
                ' non-numeric text raises a conversion exception that this method does not catch.
                KeyFieldMode = CInt(DevicesXml.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CDFX", "KeyField"))
                ' The accepted range is 0 to 2; a stored "5" becomes KEY_HDR_CRP, and that value
                ' is written back in place of the bad one.
                If KeyFieldMode < 0 Or KeyFieldMode > 2 Then
                    KeyFieldMode = TalvaLor.Calibration.KeyFieldEnum.KEY_HDR_CRP
                    DevicesXml.Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CDFX", "KeyField", CStr(CInt(KeyFieldMode)))
                End If
            Else
                ' A missing key gets the same default as an out-of-range value and is saved, so
                ' later runs take the first branch.
                KeyFieldMode = TalvaLor.Calibration.KeyFieldEnum.KEY_HDR_CRP
                DevicesXml.Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CDFX", "KeyField", CStr(CInt(KeyFieldMode)))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "Learn", "Enabled") <> "" Then
                ' Val yields 0 for non-numeric text and does not throw; for example "1.7" gives
                ' 1.7, CShort rounds it to 2, and the range check then turns it into 0.
                LearnEnabled = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "Learn", "Enabled")))
                ' Only the in-memory value is corrected here; the store keeps the out-of-range
                ' text and is read again on the next run.
                If LearnEnabled <> 0 And LearnEnabled <> 1 Then
                    LearnEnabled = 0
                End If
            Else
                LearnEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "Learn", "Enabled", CStr(LearnEnabled))
            End If
            '=== Legge le tre variabili che determinano la mappa di settaggio ===
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "SetupMap", "Enabled") <> "" Then
                SetupMapEnabled = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "SetupMap", "Enabled")))
                If SetupMapEnabled <> 0 And SetupMapEnabled <> 1 Then
                    SetupMapEnabled = 0
                End If
            Else
                SetupMapEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "SetupMap", "Enabled", CStr(SetupMapEnabled))
            End If

            ' The CustomMap key is consulted only when custom calibration is enabled; otherwise
            ' the flag is forced to 0 and the store is neither read nor written.
            If ECTDeviceFunctions.CustomCalibrationIsEnabled Then
                If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CustomMap", "Enabled") <> "" Then
                    CustomMapEnabled = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CustomMap", "Enabled")))
                    If CustomMapEnabled <> 0 And CustomMapEnabled <> 1 Then
                        CustomMapEnabled = 0
                    End If
                Else
                    CustomMapEnabled = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CustomMap", "Enabled", CStr(CustomMapEnabled))
                End If
            Else
                ' Leaves any stored CustomMap value untouched, so turning custom calibration back
                ' on restores the saved setting.
                CustomMapEnabled = 0
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CustomTools", "Enabled") <> "" Then
                CustomToolsEnabled = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CustomTools", "Enabled")))
                If CustomToolsEnabled <> 0 And CustomToolsEnabled <> 1 Then
                    CustomToolsEnabled = 0
                End If
            Else
                CustomToolsEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CustomTools", "Enabled", CStr(CustomToolsEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CalculateMD5", "Enabled") <> "" Then
                CalculateMd5Enabled = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CalculateMD5", "Enabled")))
                If CalculateMd5Enabled <> 0 And CalculateMd5Enabled <> 1 Then
                    CalculateMd5Enabled = 0
                End If
            Else
                CalculateMd5Enabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CalculateMD5", "Enabled", CStr(CalculateMd5Enabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "MD5CheckCommand", "Enabled") <> "" Then
                Md5CheckEnabled = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "MD5CheckCommand", "Enabled")))
                If Md5CheckEnabled <> 0 And Md5CheckEnabled <> 1 Then
                    Md5CheckEnabled = 0
                End If
            Else
                Md5CheckEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "MD5CheckCommand", "Enabled", CStr(Md5CheckEnabled))
            End If

            '=== Legge la modalità Show CRP When HDP: Exit, OK ===
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP", "Enabled") <> "" Then
                ' Val returns a Double that is narrowed to Short by implicit conversion, so "1.0"
                ' gives 1 and "abc" gives 0.
                HdpCrpMode = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP", "Enabled"))
                If HdpCrpMode <> 0 And HdpCrpMode <> 1 Then
                    HdpCrpMode = 0
                End If
            Else
                HdpCrpMode = 0
                ' When the current key is absent, the value is migrated from the older "HDR_CRP"
                ' key if one exists, so settings saved under the old name are kept.
                If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDR_CRP", "Enabled") <> "" Then

                    ' The old value is read before the old key is deleted; reversing these steps
                    ' would lose it.
                    Dim legacyValue As String = .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDR_CRP", "Enabled")
                    .Cancella_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDR_CRP", "Enabled")
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP", "Enabled", legacyValue)

                    ' Only a numeric legacy value of 0 or 1 is adopted; for example "1" gives mode
                    ' 1, while "yes" or "3" leaves the default 0.
                    If IsNumeric(legacyValue) Then
                        Select Case Val(legacyValue)
                            Case 0, 1
                                ' CShort is safe here because IsNumeric and the Case guard have
                                ' already limited the text to a number equal to 0 or 1.
                                HdpCrpMode = CShort(legacyValue)
                        End Select
                    End If

                End If
                ' Overwrites the raw legacy text saved a few lines above with the normalised
                ' value, so a legacy "7" ends up stored as "0".
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP", "Enabled", CStr(HdpCrpMode))
            End If

            '=== Legge la modalità Device Name: 0 -> Device Name, 1-> Modello ===
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowDeviceName", "Enabled") <> "" Then
                ShowDeviceName = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowDeviceName", "Enabled"))
                If ShowDeviceName <> 0 And ShowDeviceName <> 1 Then
                    ShowDeviceName = 0
                End If
            Else
                ShowDeviceName = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowDeviceName", "Enabled", CStr(ShowDeviceName))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled") <> "" Then
                IncludeDeviceNameInCrp = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled"))
                If IncludeDeviceNameInCrp <> 0 And IncludeDeviceNameInCrp <> 1 Then
                    IncludeDeviceNameInCrp = 0
                End If
            Else
                IncludeDeviceNameInCrp = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", CStr(IncludeDeviceNameInCrp))
            End If

            '=== Legge se deve mostrare un messaggio CRP aggiunto su Create ReProgramming
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowMessageAfterAddingFile", "Enabled") <> "" Then
                ShowMessageAfterAdding = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowMessageAfterAddingFile", "Enabled"))
                If ShowMessageAfterAdding <> 0 And ShowMessageAfterAdding <> 1 Then
                    ShowMessageAfterAdding = 0
                End If
            Else
                ' Defaults to 1 when the key is missing, unlike the neighbouring options.
                ShowMessageAfterAdding = 1
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "HDP_CRP_ShowMessageAfterAddingFile", "Enabled", CStr(ShowMessageAfterAdding))
            End If

            '=== Legge se deve mostrare un messaggio NKFT Diag Failure
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NKFT", "Enabled") <> "" Then
                NkftEnabled = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NKFT", "Enabled"))
                If NkftEnabled <> 0 And NkftEnabled <> 1 Then
                    NkftEnabled = 0
                End If
            Else
                NkftEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NKFT", "Enabled", CStr(NkftEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CRPOutput", "Enabled") <> "" Then
                CrpOutputEnabled = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CRPOutput", "Enabled"))
                If CrpOutputEnabled <> 0 And CrpOutputEnabled <> 1 Then
                    CrpOutputEnabled = 0
                End If
            Else
                CrpOutputEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CRPOutput", "Enabled", CStr(CrpOutputEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryAreasReading", "Enabled") <> "" Then
                MemoryAreasReading = CShort(Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryAreasReading", "Enabled")))
                If MemoryAreasReading <> 0 And MemoryAreasReading <> 1 Then
                    MemoryAreasReading = 0
                End If
            Else
                MemoryAreasReading = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "MemoryAreasReading", "Enabled", CStr(MemoryAreasReading))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled") <> "" Then
                ResetDiagEnabled = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled"))
                ' From here on, an out-of-range value is also rewritten to the store, not only
                ' corrected in memory.
                If ResetDiagEnabled <> 0 And ResetDiagEnabled <> 1 Then
                    ResetDiagEnabled = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled", CStr(ResetDiagEnabled))
                End If
            Else
                ResetDiagEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ResetDiag", "Enabled", CStr(ResetDiagEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "OutputDiagnosis", "Enabled") <> "" Then
                OutputDiagnosisEnabled = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "OutputDiagnosis", "Enabled"))
                If OutputDiagnosisEnabled <> 0 And OutputDiagnosisEnabled <> 1 Then
                    OutputDiagnosisEnabled = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "OutputDiagnosis", "Enabled", CStr(OutputDiagnosisEnabled))
                End If
            Else
                OutputDiagnosisEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "OutputDiagnosis", "Enabled", CStr(OutputDiagnosisEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CounterReset", "Enabled") <> "" Then
                CounterResetEnabled = Val(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CounterReset", "Enabled"))
                If CounterResetEnabled <> 0 And CounterResetEnabled <> 1 Then
                    CounterResetEnabled = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CounterReset", "Enabled", CStr(CounterResetEnabled))
                End If
            Else
                CounterResetEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "CounterReset", "Enabled", CStr(CounterResetEnabled))
            End If

            '=== Legge se deve chiedere la modifica della data e del nome
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChange", "Enabled") <> "" Then
                ' This and the following reads pass the text straight to CShort without Val, so
                ' non-numeric stored text throws instead of becoming 0.
                NameAndDateChangeEnabled = CShort(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChange", "Enabled"))
                If NameAndDateChangeEnabled <> 0 And NameAndDateChangeEnabled <> 1 Then
                    NameAndDateChangeEnabled = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChange", "Enabled", CStr(NameAndDateChangeEnabled))
                End If
            Else
                ' Defaults to 1 when the key is missing; an out-of-range stored value, by
                ' contrast, becomes 0.
                NameAndDateChangeEnabled = 1
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChange", "Enabled", CStr(NameAndDateChangeEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ConsistencyCheckDeviceFirmware", "Enabled") <> "" Then
                ConsistencyCheckEnabled = CShort(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ConsistencyCheckDeviceFirmware", "Enabled"))
                If ConsistencyCheckEnabled <> 0 And ConsistencyCheckEnabled <> 1 Then
                    ConsistencyCheckEnabled = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ConsistencyCheckDeviceFirmware", "Enabled", CStr(ConsistencyCheckEnabled))
                End If
            Else
                ConsistencyCheckEnabled = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "ConsistencyCheckDeviceFirmware", "Enabled", CStr(ConsistencyCheckEnabled))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "RemovableDrivesDetection", "Enabled") <> "" Then
                RemovableDrivesDetection = CShort(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "RemovableDrivesDetection", "Enabled"))
                If RemovableDrivesDetection <> 0 And RemovableDrivesDetection <> 1 Then
                    RemovableDrivesDetection = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "RemovableDrivesDetection", "Enabled", CStr(RemovableDrivesDetection))
                End If
            Else
                RemovableDrivesDetection = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "RemovableDrivesDetection", "Enabled", CStr(RemovableDrivesDetection))
            End If

            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NetworkDrivesDetection", "Enabled") <> "" Then
                NetworkDrivesDetection = CShort(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NetworkDrivesDetection", "Enabled"))
                If NetworkDrivesDetection <> 0 And NetworkDrivesDetection <> 1 Then
                    NetworkDrivesDetection = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NetworkDrivesDetection", "Enabled", CStr(NetworkDrivesDetection))
                End If
            Else
                NetworkDrivesDetection = 0
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NetworkDrivesDetection", "Enabled", CStr(NetworkDrivesDetection))
            End If

            '============================================================
            AutoSelectSameDeviceInAllPages = 0
            '============================================================
            '=== Legge se deve chiedere la modifica della data e del nome
            If .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChangeConfirmationRequest", "Enabled") <> "" Then
                ' Same conversion as NameAndDateChange: CShort on the raw text, with a default of
                ' 1 when the key is missing and 0 for an out-of-range value.
                NameAndDateChangeConfirmation = CShort(.Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChangeConfirmationRequest", "Enabled"))
                If NameAndDateChangeConfirmation <> 0 And NameAndDateChangeConfirmation <> 1 Then
                    NameAndDateChangeConfirmation = 0
                    .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(NameAndDateChangeConfirmation))
                End If
            Else
                NameAndDateChangeConfirmation = 1
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(NameAndDateChangeConfirmation))
            End If
        End With


        '=== Lettura della lingua ===
        AppStartup.MainFormState.MarkReady()
        Try
            ' The registry value is read with a default of 0 and narrowed to Short; the Catch
            ' covers both a failed read and a value that cannot be converted.
            DefaultLanguage = CShort(GetECTClientSettingRegistryValue(False, "Default Language", 0))
        Catch
            DefaultLanguage = 0
        End Try
        ' Str puts a leading space before non-negative numbers and Trim$ removes it, so 2 becomes
        ' "L2" and not "L 2".
        LanguageCode = "L" & Trim$(Str(DefaultLanguage))

        '=== Legge il messaggio di avvertimento sulla cifratura
        Dim encryptionValue As String
        With DevicesXml
            ' Unlike the other options, this uses key "Visible" and compares strings exactly, so
            ' empty, missing or padded text such as " 1" all count as invalid.
            encryptionValue = .Carica_SingoloSettaggio(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "Encryption", "Visible")
            If encryptionValue <> "1" And encryptionValue <> "0" Then
                ' Invalid or missing text gives 1 and is written back, so the next run finds a
                ' valid "1".
                EncryptionFlag = 1
                .Salva_Settaggi(RemoteDevice, AlterDevice, Constants.DeviceHelpers.SettingsSection, "Encryption", "Visible", Trim$(Str(EncryptionFlag)))
            Else
                ' Reached only for "0" or "1", so the conversion cannot fail.
                EncryptionFlag = CShort(Val(encryptionValue))
            End If
        End With

    End Sub

    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub CheckDongleAvailability()
        ' File.Exists returns False for an empty or missing path, so a registry entry that is
        ' absent or points nowhere marks the server as not installed.
        IsEcuServerInstalled = System.IO.File.Exists(GetEcuComServerRegistryValue("FileName"))
        ' When the server is not installed, IsDongleAvailable keeps its previous value, which is
        ' False unless it was set before.
        If IsEcuServerInstalled Then
            ' Both exported functions must be present; And evaluates both probes even when the
            ' first one fails.
            IsDongleAvailable = Remotable32Agent.FunctionExists_in_32bit_DLL("bingen.dll", "dongleIsConnected") And Remotable32Agent.FunctionExists_in_32bit_DLL("bingen.dll", "dongleContainKeys")
        End If
        ' The connection state is reset to -1 before Initialized is set.
        Authorization.AuthorizationBits.ConnectionState = -1
        ' Initialized becomes True even when the server file is missing, so it records that the
        ' check ran, not that a dongle was found.
        Initialized = True
    End Sub


    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub UpdateStatusBarWithUserFile()
        ' The three outputs start empty so that Split_FileName_Into_Parts always has strings to
        ' fill.
        Dim filePath As String = ""
        Dim fileName As String = ""
        Dim fileExtension As String = ""

        ' The path is the ECT data folder plus "\USER\" plus the settings section plus ".USR";
        ' only the file name part is used below.
        Split_FileName_Into_Parts(GET_Directory_Data_ECT("") & "\USER\" & Constants.DeviceHelpers.SettingsSection & ".USR", filePath, fileName, fileExtension)

        ' Status bar item 0 shows the trimmed caption of _testo_0, a colon and the file name,
        ' padded with one space at each end.
        My.Forms.frmMDI.StatusBar.Items(0).Text = " " & Trim$(My.Forms.frmMDI._testo_0.Text) & ": " & fileName & " "
        My.Forms.frmMDI.StatusBar.Items(0).AutoSize = True
        My.Forms.frmMDI.StatusBar.Items(0).Visible = True

    End Sub

    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub StripUserFileExtension()

        ' The strict greater-than leaves a section that is exactly ".USR" unchanged, so the name
        ' can never become empty.
        If Len(Constants.DeviceHelpers.SettingsSection) > Len(".USR") Then
            ' The comparison is case-insensitive through UCase$; for example "Plant.usr", 9
            ' characters, loses its last 4 and becomes "Plant". This keeps
            ' UpdateStatusBarWithUserFile, which appends ".USR" itself, from building
            ' "Plant.usr.USR".
            If UCase$(Constants.DeviceHelpers.SettingsSection).EndsWith(".USR") Then
                Constants.DeviceHelpers.SettingsSection = Left$(Constants.DeviceHelpers.SettingsSection, Len(Constants.DeviceHelpers.SettingsSection) - Len(".USR"))
            End If
        End If

    End Sub

    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub StartApplication()

        ' The current tick count is stored as the last communication check time before any other
        ' startup step.
        EcuInterfaceControl.MainFormHelper._lastCommCheckTick = My.Computer.Clock.TickCount

        SendDebugMessage(6, "Mem 10")

        ' Both running and online flags are cleared before the component checks, so the session
        ' starts offline from the communication point of view.
        IsRunning = False
        EcuInterfaceControl.MainFormHelper.IsOnlineMode = False

        SendDebugMessage(6, "Mem 11")

        ' If DllVerify fails, End terminates the process at once without showing a message here.
        If DllVerify(Remotable32Agent, "ECT Memory Interface") = False Then
            End
        End If

        ' An empty "Class" registry value counts as the server not being installed: a critical
        ' message is shown and the process ends.
        If GetEcuComServerRegistryValue("Class") = "" Then
            ' Il programma ECTServerTCP non è installato
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            End
        Else
            ' Deve essere installato il programma ECServerTCP, con MAJOR.MINOR=2.7 o maggiore
            Dim v1 As ECTVersion
            Dim v2 As ECTVersion

            v1 = DeviceDatabaseEvolutionVersion()
            v2 = New ECTVersion
            v2.Major = 4
            v2.Minor = 12
            v2.Build = 0
            v2.Revision = 0
            If VersioneMaggioreOUguale_Main(v1, v2) Then
                ' Under that condition, a missing ecbObj_setCommIntefaceSettings export in
                ' EcbClientDll.dll ends the process after the message.
                If Remotable32Agent.FunctionExists_in_32bit_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") = False Then
                    ' Error: è necessaria la versione 2.7.0 o su utiore di ECServer TCPIP
                    MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
                    End
                End If
            End If
        End If

        SendDebugMessage(6, "Mem 12")

        ' The menu data sets are created before the language is loaded and before any message box
        ' below, because those boxes receive MainMenuData and ContextMenuData.
        MenuData.MenuItems.CreateDataSets()
        SendDebugMessage(6, "Mem 13")

        ' The last message is cleared before the main form is initialised.
        AppStartup.MainFormState.LastMessage = ""

        SendDebugMessage(6, "Mem 14")

        EcuInterfaceControl.MainFormHelper.LoadLanguageSetting()


        SendDebugMessage(6, "Mem 15")

        ' Online, the main form is shown before the device list loads so that the failure message
        ' boxes have an owner window.
        If IsOfflineMode = False Then
            EcuInterfaceControl.MainFormHelper.Initialize()
            My.Forms.frmMDI.Show()
            SendDebugMessage(6, "Mem 16")

            ' The load gets RemoteDevice, Remotable32Agent, AlterDevice and the programmer window
            ' name; the three Boolean arguments are the same in both branches.
            DeviceListTable = DevicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(RemoteDevice, Remotable32Agent, AlterDevice, MainMenuMessaging.MainMenuMessenger.GetProgrammerWindowName(), False, True, False)
            SendDebugMessage(6, "Mem 17")
            ' The ElseIf order matters: each check reads a property of the object confirmed by the
            ' previous one, first the data set, then its Tables collection, then the "Devices"
            ' rows.
            If DevicesXml.deviceListDataSet Is Nothing Then
                Dim messageArgs() As String = {}
                ' A missing data set and a data set without tables show the same message and end
                ' the process.
                UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, LanguageCode, MsgBoxStyle.OkOnly, 12, messageArgs)
                End
            ElseIf DevicesXml.deviceListDataSet.Tables.Count = 0 Then
                Dim messageArgs() As String = {}
                UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, LanguageCode, MsgBoxStyle.OkOnly, 12, messageArgs)
                End
            ElseIf DevicesXml.deviceListDataSet.Tables("Devices").Rows.Count = 0 Then
                ' An empty "Devices" table shows a different message and also ends the process.
                UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, LanguageCode, MsgBoxStyle.OkOnly, 10, Nothing)
                End
            End If

            ' Menu visibility is refreshed only after the device list has passed all three checks.
            MenuNavigation.MenuController.RefreshMenuVisibility()
            SendDebugMessage(6, "Mem 18")
        Else
            ' Offline, the helper is initialised and the list loaded, but the form is not shown
            ' and the result is not validated.
            EcuInterfaceControl.MainFormHelper.Initialize()
            SendDebugMessage(6, "Mem 16")

            DeviceListTable = DevicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(RemoteDevice, Remotable32Agent, AlterDevice, MainMenuMessaging.MainMenuMessenger.GetProgrammerWindowName(), False, True, False)
            SendDebugMessage(6, "Mem 17")
        End If
        SendDebugMessage(6, "Mem 19")

        ' Both branches end by resuming communication if needed, after DeviceListTable has been
        ' assigned.
        EcuInterfaceControl.MainFormHelper.ResumeCommunicationIfNeeded()

        SendDebugMessage(6, "Mem 20")

    End Sub

    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub UpdateMainFormState()

        ' Online, the navigation steps run only while RefreshTimer is stopped; the form is enabled
        ' in either case.
        If IsOfflineMode = False Then
            If Constants.DeviceHelpers.RefreshTimer.Enabled = False Then
                SendDebugMessage(6, "Mem 21")
                EcuInterfaceControl.MainFormHelper.NavigateToProgramMenu()
                SendDebugMessage(6, "Mem 22")
                ' When a cancel was requested, the window state is imported from the workspace
                ' after navigating to the program menu.
                If MainMenuMessaging.MainMenuMessenger.IsCancelRequested = True Then
                    MemoryInterfaceIO.WorkspaceTransfer.ImportWindowState()
                End If
                SendDebugMessage(6, "Mem 23")
                ' Protocol version 1 is raised to 2; any other value is left unchanged.
                If MainMenuMessaging.MainMenuMessenger.ProtocolVersion = 1 Then
                    MainMenuMessaging.MainMenuMessenger.ProtocolVersion = 2
                End If
                SendDebugMessage(6, "Mem 24")
            End If
            ' Enabling the main form happens even when the timer was running and navigation was
            ' skipped.
            My.Forms.frmMDI.Enabled = True
            SendDebugMessage(6, "Mem 25")
        Else
            ' Offline, the refresh timer is started only when the helper is not in online mode;
            ' otherwise nothing changes.
            If EcuInterfaceControl.MainFormHelper.IsOnlineMode = False Then
                Constants.DeviceHelpers.RefreshTimer.Enabled = True
            End If
        End If
        SendDebugMessage(6, "Mem 30")

    End Sub

    '==================================================================================================================================================================================================
    '==================================================================================================================================================================================================
    Public Sub AdjustBlinkInterval(ByVal e As System.Windows.Forms.Timer)


        ' The id is passed through StringaNonNull and stored back before the empty test, so an
        ' empty id skips all the remaining checks.
        CurrentDeviceId = StringaNonNull(CurrentDeviceId)
        If CurrentDeviceId <> "" Then
            ' Only the first server node is consulted, and only for ids present in its DevIDVAR
            ' dictionary, so an unknown id leaves the timer unchanged.
            If ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(CurrentDeviceId) = True Then
                ' The interval switches between 500 and 2100 only: when the application bit-rate
                ' state is False, 500 becomes 2100; when it is True, 2100 becomes 500. Any other
                ' interval, such as 1000, is left as it is.
                If ServerNodes(0).ECTCommObj.DevIDVAR(CurrentDeviceId).BitRateState_Application = False Then
                    If e.Interval = 500 Then
                        e.Interval = 2100
                    End If
                Else
                    If e.Interval = 2100 Then
                        e.Interval = 500
                    End If
                End If
            End If
        End If

    End Sub

End Module
End Namespace
