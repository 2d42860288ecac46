' Holds the application-wide state of the ASAP3 main form and the startup and connection routines
' that fill and use it. InitializeMainForm resolves language and user, loads the localized menu
' data sets, and reads the calibration flag, transport type and TCP port, writing a default back
' whenever a stored value is invalid. It then loads the device list, ending the process if the
' list is missing or empty. The text helpers all look up MenuDataSet or CommonMenuDataSet by
' LanguageCode, so they only work after that initialization. The server routines switch
' IsServerConnected on ServerNodes(0) and clear its per-node Var tables, and ResumeCommunication
' chains them into a retry loop.
#Region "Options"
Option Explicit On
Option Strict On
#End Region

#Region "Imports"
Imports System.Threading

Imports DevComponents.DotNetBar.SuperGrid

Imports Asap3ClassLibrary.Asap3Shared

Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports GallaNor.ProcessAndWindowModule
Imports GallaNor.MessageModule
Imports IxneLor.FormAndControlModule
Imports LandaVik.RegistryUtilityModule
Imports LandaVik.Folders
Imports LandaVik.LorneNex
Imports LandaVik.StringModule

Imports ECTDbClassLibrary.JalvaNo

Imports TalvaLor

Imports App.Emulation
Imports DialogHelpers
#End Region

Namespace Asap3App
''' <summary>
''' Globally visible classes, variables and procedures for the Application
''' </summary> 
Module Asap3MainModule

    ''' <summary>
    ''' Struct that represents an entry of the port list
    ''' </summary>
    Public Structure PortEntry
        ''' <summary>
        ''' AddPortEntry fills only PortName, PortNumber and IsEnabled, so Description stays Nothing
        ''' for entries it creates.
        ''' </summary>
        Public Description As String    'Entry description
        Public PortName As String       'Entry name
        Public PortNumber As Integer    'Entry code (to have a univocal identification)
        Public IsEnabled As Boolean     'Flag to enable or disable the entry
    End Structure

#Region "Public Variables"

    ''' <summary>
    ''' Passed to every DevicesXml setting load and save call during initialization.
    ''' </summary>
    Public DeviceAlterMode As AlterDeviceEnum = AlterDeviceEnum.CanAlterDevice
    ''' <summary>
    ''' InitializeMainForm sets InitStage to 0 and IsStartupComplete to True as its first steps.
    ''' </summary>
    Public InitStage As Integer
    Public IsStartupComplete As Boolean

    ''' <summary>
    ''' Filled by GetMenuText only after the menu data sets have been loaded in InitializeMainForm.
    ''' </summary>
    Public OnlineButtonText, OfflineButtonText, HandshakeButtonText As String             'Buttons text for online, offline and handshake communication
    Public DeviceGrid, ParameterGrid, StatusGrid, AlarmGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl 'Controls for displaying the tables
    Public MainSplitter, LeftSplitter, RightSplitter As SplitContainer                'Splitters to display the tables (if necessary or desired)

    ''' <summary>
    ''' Reset to 0 each time ResumeCommunication actually runs.
    ''' </summary>
    Public ResumeAttempts As Integer                                    'Reset/resume comm management
    Public WindowMessaging As Asap3.ClsWindowMessaging
    Public IsMessagingActive As Boolean
    Public IsDeviceConnected As Boolean = False

    Public PendingSequenceNumber As Integer
    Public IsTraceEnabled As Boolean
    Public RetryLimit As Integer
    Public IsReadOnlyMode As Boolean
    Public PollIntervalMs As Integer

    Public IsFormClosing As Boolean

    'Class to show the standard version About Window
    Public AboutDialog As IxneLor.AboutBox

    'Class for access to the configuration "hive" from the Windows Registry
    Public GeneralSettings As LandaVik.ECTGPSettings
    'Field Devices collection and state
    Public DevicesXml As ECTDbClassLibrary.JalvaNo

    'Server node
    Public ServerNodes As List(Of VallaLin.IxraDex)
    Public DeviceScanner As TalvaLor.ECTScanForDevice


    ' Calibration modifier
    Public CalibrationModifier As TalvaLor.CalibrationModifier

    ' Remote Device Management DLL
    Public RemoteDeviceStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    ''' <summary>
    ''' Passed as the first argument to every DevicesXml setting call, so it must be assigned before
    ''' InitializeMainForm runs.
    ''' </summary>
    Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface

    ' Remotable32 
    Public RemoteAgentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    ''' <summary>
    ''' Queried for CAN ISO FD support and passed to the device list load in InitializeMainForm, so
    ''' it must be set before that call.
    ''' </summary>
    Public RemoteAgent As Remotable32AgentInterface.IRemotable32AgentInterface

    'Language file
    Public MenuDataSet, CommonMenuDataSet As DataSet

    ''' <summary>
    ''' InitializeMainForm resets this to one empty slot 0, and AddPortEntry appends from index 1.
    ''' FindPortEntryIndex also scans slot 0, whose Nothing name compares equal to "" in VB, so
    ''' searching for "" returns 0.
    ''' </summary>
    Private portEntries() As PortEntry
    ''' <summary>
    ''' Set through CType to Short in AddPortEntry, so an index above 32767 raises an overflow
    ''' instead of being stored.
    ''' </summary>
    Public LastPortEntryIndex As Integer

    'ASAP3
    Public SerialPortAddress As Integer    'RS232 com properties
    Public SerialBaudRateIndex As Integer

    Public TcpPort As Integer    'TCP/IP com properties

    ''' <summary>
    ''' Indexed by COM number, so element 3 is True when COM3 exists; index 0 is never set by
    ''' LoadAvailableComPorts.
    ''' </summary>
    Public AvailableComPorts() As Boolean
    Public IsServerConnected As Boolean

    ''' <summary>
    ''' Only 0 or 1 is kept from the stored setting; any other or missing value becomes 1 and is
    ''' saved back.
    ''' </summary>
    Public CalibrationEnabledFlag As Integer    'Handles the display of the calibration table

    Public DefaultLanguageId As Integer
    Public LanguageCode As String
    Public DeviceBaseName As String

    Public IsAutoStartEnabled As Boolean = True
    Public MainPanel As Control
    Public CommunicationLineNames As List(Of String)
    Public UserName As String
    Public UserFolderPath As String

    Public IsResumeRequested As Boolean

    Public IsMenuLocked As Boolean

    Public IsRefreshPending As Boolean

    Public IsSettingsDirty As Boolean
    Public IsFormReady As Boolean
    Public IsDeviceListLoaded As Boolean

    ''' <summary>
    ''' Tick values come from My.Computer.Clock.TickCount and are in milliseconds;
    ''' InitializeMainForm sets the period to 250 and the short delay to 50.
    ''' </summary>
    Public StartTickCount As Long
    Public PollPeriodTicks As Long

    Public ShortDelayTicks As Long
    Public LastTickCount As Long

    ''' <summary>
    ''' Becomes 2 at the end of initialization only when MainManuModuleIsNOTRunning returns False;
    ''' otherwise it keeps its previous value.
    ''' </summary>
    Public MainMenuState As Integer

    Public IsLoggingEnabled As Boolean

    Public TimeoutSeconds As Integer

    Public IsAutoReconnect As Boolean

    Public MaxFrameSize As Integer

    Public IsVerbose As Boolean

    Public ProtocolVersion As Short

    Public IsSimulationMode As Boolean

#End Region

#Region "Subs"
    ''' <summary>
    ''' Runs the startup steps in a fixed order. The language id and user name come first because
    ''' every later lookup and setting call uses LanguageCode and UserName. The menu files are
    ''' loaded before any button text is read. The device list is loaded and checked before the
    ''' transport and port settings.
    ''' </summary>
    Public Sub InitializeMainForm()

        InitStage = 0
        IsStartupComplete = True

        MainPanel = My.Forms.Asap3MainForm.MainPanel
        Dim mainForm As Form = My.Forms.Asap3MainForm

        ' Discards any earlier port entries and leaves only the placeholder slot 0.
        ReDim portEntries(0)

        ' Enable/Disable comms
        CommunicationLineNames = New List(Of String) From {CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.RS232),
            CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.TCP),
            CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.AGENT)}
        ' The CAN ISO FD line name is added only when the remote agent reports it handles it, so
        ' RemoteAgent must not be Nothing here.
        If (RemoteAgent.CANISOFD_Is_Handled()) Then
            CommunicationLineNames.Add(CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CANBUSISOFD))
        End If

        MenuDataSet = New DataSet
        CommonMenuDataSet = New DataSet

        Dim DevID_Founded As Boolean
        Dim DevID_New_Value As String
        Dim currentBaseDevice As String
        Dim n_Tipo_Com As Integer

        ' A registry read failure, or a value that does not convert to Short, falls back to
        ' language 0.
        Try
            DefaultLanguageId = CType(GetECTClientSettingRegistryValue(False, _
                                                    "Default Language", _
                                                    0), _
                                                Short)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            DefaultLanguageId = 0
        End Try

        ' new folders (workgroup specific or node specific)
        LanguageCode = "L" & Trim(Str(DefaultLanguageId))
        ' Define Language file
        ResolveUserName()

        'Inizializzazione di MenuDataSet con i dati dalla lingua attuale
        CaricaFileMenu("ECTAsap3", _
                MenuDataSet)
        CaricaFileMenu("ECTCommon", _
            CommonMenuDataSet)

        My.Forms.Asap3MainForm.asap3comm.Text = ""

        'Carica il costruttore delle voci dei menù principali
        Carico_lingua_form(MenuDataSet, _
                            LanguageCode, _
                            My.Forms.Asap3MainForm, _
                            My.Forms.Asap3MainForm.Name, _
                            False)

        ' Calibration settings
        DevID_New_Value = DevicesXml.Carica_SingoloSettaggio(RemoteDeviceManager, _
                                    DeviceAlterMode, _
                                    UserName, _
                                    "ASAP3", _
                                    "CalibrationEnabled", _
                                    DevID_Founded)
        ' The setting must be found and be exactly "0" or "1". For example, a stored "2" or a
        ' missing setting gives 1, and that 1 is saved back.
        If DevID_Founded And _
            ((DevID_New_Value = "0") Or (DevID_New_Value = "1")) Then
            CalibrationEnabledFlag = CInt(DevID_New_Value)
        Else
            CalibrationEnabledFlag = 1
            DevicesXml.Salva_Settaggi(RemoteDeviceManager, _
                                                DeviceAlterMode, _
                                                UserName, _
                                                        "ASAP3", _
                                                        "CalibrationEnabled", _
                                                        CalibrationEnabledFlag.ToString.Trim, _
                                                        False, _
                                                        False)

            ' i settaggi sono aggiornati o creati in DevicesXml.Salva_Settaggi
        End If

        CalibrationLoader.BuildLayoutWithWaitCursor()

        OnlineButtonText = GetMenuText("Asap3MainForm", "BUTTON_ONLINE")
        OfflineButtonText = GetMenuText("Asap3MainForm", "BUTTON_OFFLINE")
        HandshakeButtonText = GetMenuText("Asap3MainForm", "BUTTON_HANDSHAKE")

        ' The base device name is trimmed, upper-cased and appended after a space to the localized
        ' Start button label.
        currentBaseDevice = DevicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim.ToUpper()

        My.Forms.Asap3MainForm.StartWithCurrentDeviceButton.Text = GetLocalizedText("Asap3MainForm", "BUTTON_START") & " " & currentBaseDevice
        My.Forms.Asap3MainForm.SelectDeviceAndStartButton.Text = GetLocalizedText("Asap3MainForm", "BUTTON_SELECTANDSTART")
        My.Forms.Asap3MainForm.StopButton.Text = GetLocalizedText("Asap3MainForm", "BUTTON_STOP")

        Call DevicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(RemoteDeviceManager, _
                                                RemoteAgent, DeviceAlterMode, ConfigServices.WindowMessaging.GetAsap3ManagerName(), False, True, False)

        ' Each of the three checks shows an error dialog and then ends the whole process with End.
        ' A Nothing data set or one with no tables shows message 12; a Devices table with no rows
        ' shows message 10.
        If DevicesXml.deviceListDataSet Is Nothing Then
            Dim msgButtonsOneStr(-1) As String
            MessageDialog.ShowErrorDialog(mainForm, _
            MenuDataSet, CommonMenuDataSet, LanguageCode, MsgBoxStyle.OkOnly, 12, msgButtonsOneStr)
            End
        End If
        If DevicesXml.deviceListDataSet.Tables.Count = 0 Then
            Dim msgButtonsOneStr(-1) As String
            MessageDialog.ShowErrorDialog(mainForm, _
            MenuDataSet, CommonMenuDataSet, LanguageCode, MsgBoxStyle.OkOnly, 12, msgButtonsOneStr)
            End
        End If
        If DevicesXml.deviceListDataSet.Tables("Devices").Rows.Count = 0 Then
            Dim msgButtonsOneStr(-1) As String
            MessageDialog.ShowErrorDialog(mainForm, _
            MenuDataSet, CommonMenuDataSet, LanguageCode, MsgBoxStyle.OkOnly, 10, msgButtonsOneStr)
            End
        End If

        'ASAP3
        n_Tipo_Com = CInt(Val(DevicesXml.Carica_SingoloSettaggio(RemoteDeviceManager, _
                   DeviceAlterMode, _
                   UserName, _
                   "ASAP3", _
                   "Type", _
                   False)))

        If (n_Tipo_Com <> 0) And (n_Tipo_Com <> 1) Then
            n_Tipo_Com = 0
            DevicesXml.Salva_Settaggi(RemoteDeviceManager, _
                   DeviceAlterMode, _
                   UserName, _
                   "ASAP3", _
                   "Type", CStr(n_Tipo_Com), False, False)
        End If

        ' 0 selects RS232 and 1 selects TCP/IP; the check above guarantees one of them.
        If (n_Tipo_Com = 0) Then
            ASAP3CommunicationMode = Transport.RS232
        ElseIf (n_Tipo_Com = 1) Then
            ASAP3CommunicationMode = Transport.TCP_IP
        End If
        ' Serial settings come from GeneralSettings, not from DevicesXml like the other ASAP3
        ' values.
        Call LoadSerialSettings()
        Try
            ' Asap3 TCP/IP port
            TcpPort = CInt(Val(DevicesXml.Carica_SingoloSettaggio(RemoteDeviceManager, DeviceAlterMode, UserName, "ASAP3", "Port", False)))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            TcpPort = 22222
        End Try
        ' Only ports 1024 to 49151 are accepted. An empty setting (Val gives 0) or "80" becomes
        ' 22222, which is written back.
        If TcpPort < 1024 Or _
            TcpPort > 49151 Then
            TcpPort = 22222
            DevicesXml.Salva_Settaggi(RemoteDeviceManager, _
                                          DeviceAlterMode, _
                                        UserName, _
                                        "ASAP3", _
                                        "Port", _
                                        CStr(TcpPort), _
                                        False, _
                                        False)

        End If

        'Poichè la WindowProc viene eseguita nello stesso thread del form
        ' che contiene la procedura di gestione dei timers, bisogna poter intercettare 
        ' il fatto che la finestra del form è impegnata in un ciclo di attesa,
        ' come ad esempio il ciclo di trasmissione di un blocco.Quando il ciclo 
        ' termina, tutti i timers vengono riattivati e vengono disabilitati
        ' quelli con tempi scaduti (ad alta frequenza).Per tenere conto del tempo
        ' perso durante il ciclo di attesa, basta confrontare il tempo attuale 
        ' con una variabile aggiornata sul fondo di ogni iterazione degli even-
        ' uali cicli di comunicazione (in MainLoopCiclico), e aggiornata al tempo
        ' attuale quando inizia il ciclo di attesa. Nel ciclo di attesa, poi, viene
        ' vistato il cambiamento di stato delle connessioni e delle comunicaz-
        ' zioni e, in presenza di cambiamenti, vengono disabilitati i timer veloci

        PollPeriodTicks = 250
        ' Together with LastTickCount below, this marks the start of the timing that the comment
        ' above describes.
        StartTickCount = My.Computer.Clock.TickCount

        ' Signal we have a device list loaded and lead ec selection and/or start
        ' command
        If Not MainManuModuleIsNOTRunning() Then
            MainMenuState = 1
        End If

        If MainMenuState = 1 Then
            MainMenuState = 2
        End If

        ShortDelayTicks = 50
        LastTickCount = My.Computer.Clock.TickCount
    End Sub

    ''' <summary>
    ''' Replaces the caller's array (ByRef) with a new one indexed by COM number, growing it only as
    ''' far as the highest port found.
    ''' </summary>
    Public Sub LoadAvailableComPorts(ByRef comPorts As Boolean())
        ReDim comPorts(0)

        Dim portNumberText As String = ""             ' Nome "corretto" della porta
        Dim startIndex As Integer, _
            endIndex As Integer, _
            portNumber As Integer

        For Each portName As String In My.Computer.Ports.SerialPortNames
            ' Appending "@" gives every name an end delimiter, so "COM3" becomes "COM3@" and the
            ' text between "COM" and "@" is "3".
            Call EstrapolaStringaFraDelimitatori(1, _
                                                portName & "@", _
                                                "COM", _
                                                "@", portNumberText, _
                                                    startIndex, _
                                                    endIndex, _
                                                    StringComparison.OrdinalIgnoreCase)

            portNumber = CInt(Val(portNumberText))

            ' Names with no number after "COM" yield 0 through Val and are skipped, which keeps
            ' index 0 False.
            If portNumber > 0 Then
                If UBound(comPorts) < portNumber Then
                    ReDim Preserve comPorts(portNumber)
                End If
                comPorts(portNumber) = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each value is normalized and then written back. A failed TryParse leaves idx at 0, a
    ''' negative port address becomes 0 with no upper limit, and the baud index is clamped to 0..5,
    ''' so "9" is stored as 5.
    ''' </summary>
    Public Sub LoadSerialSettings()

        Dim idx As Integer

        'RS232 communication
        Integer.TryParse(GeneralSettings.GetGeneralSetting("ASAPSerialPortAddress", "0").settingValue, idx)
        If idx < 0 Then
            idx = 0
        End If
        SerialPortAddress = idx
        GeneralSettings.SetGeneralSetting("ASAPSerialPortAddress", New LandaVik.AppLevelECTSetting(SerialPortAddress.ToString))

        Integer.TryParse(GeneralSettings.GetGeneralSetting("ASAPSerialPortBaudRate", "0").settingValue, idx)
        If idx < 0 Then
            idx = 0
        ElseIf idx > 5 Then
            idx = 5
        End If
        SerialBaudRateIndex = idx
        GeneralSettings.SetGeneralSetting("ASAPSerialPortBaudRate", New LandaVik.AppLevelECTSetting(SerialBaudRateIndex.ToString))

    End Sub

    ' Language Management
    Public Function GetLocalizedText(ByVal formName As String, _
                                ByVal itemKey As String, _
                                                Optional ByVal replacements() As String = Nothing) As String
        Return ReplaceNewLineEscapeWithEnvironmentNewLine( _
            GallaNor.EvneZa.GetMenuItem(MenuDataSet, _
                        formName, _
                        LanguageCode, _
                        itemKey, _
                        "", _
                        replacements, _
                        False))

    End Function
    ''' <summary>
    ''' Same lookup as GetLocalizedText, but against the shared ECTCommon data set.
    ''' </summary>
    Public Function GetLocalizedTextCommon(ByVal formName As String, _
                            ByVal itemKey As String, _
                                                Optional ByVal replacements() As String = Nothing) As String
        Return ReplaceNewLineEscapeWithEnvironmentNewLine( _
            GallaNor.EvneZa.GetMenuItem(CommonMenuDataSet, _
                        formName, _
                        LanguageCode, _
                        itemKey, _
                        "", _
                        replacements, _
                        False))

    End Function
    ''' <summary>
    ''' Writes the label text and visibility only when they differ from the current values. When
    ''' connected, it needs ServerNodes(0) to exist.
    ''' </summary>
    Public Sub UpdateServerIpLabel()
        If IsServerConnected Then
            Dim tempo_ip As String = "IP: " & Trim(ServerNodes(0).ECTCommObj.Server_IP)
            If My.Forms.Asap3MainForm.SBL_IP.Text <> tempo_ip Then My.Forms.Asap3MainForm.SBL_IP.Text = tempo_ip
            If My.Forms.Asap3MainForm.SBL_IP.Visible = False Then My.Forms.Asap3MainForm.SBL_IP.Visible = True
        Else
            If My.Forms.Asap3MainForm.SBL_IP.Visible Then My.Forms.Asap3MainForm.SBL_IP.Visible = False
        End If
    End Sub

    '
    '   Return the index of the entry with the given name, or -1
    '
    Public Function FindPortEntryIndex(ByVal id As String) As Integer
        ' Linear scan with binary (case-sensitive) comparison; with duplicate names, the lowest
        ' index wins.
        For i As Integer = 0 To UBound(portEntries)
            If (portEntries(i).PortName = id) Then
                Return i

            End If
        Next i
        Return -1

    End Function
    '
    '   Add an entry to the vector
    '
    Public Function AddPortEntry(ByVal id As String, _
                                ByVal device_dbSerial As Integer) As Integer

        ' No duplicate check is made, and each call copies the whole array through ReDim Preserve
        ' to add one slot.
        Dim indice As Integer = UBound(portEntries) + 1
        ReDim Preserve portEntries(indice)
        portEntries(indice).PortName = id
        portEntries(indice).PortNumber = device_dbSerial
        portEntries(indice).IsEnabled = True

        LastPortEntryIndex = CType(indice, Short)
        Return indice
    End Function


    '
    Public Sub ResolveUserName()

        ' Get the user name and it recover the correspondent project
        Dim userFolderName, userPath As String
        ' Remote call
        Try
            ' A failed read stores "DEFAULT" in the registry. The branches below then pick the
            ' user in order: an existing named folder, a freshly created USER tree, a new
            ' DEFAULT.USR, or the first .USR folder found.
            userFolderName = CType(GetECTClientSettingRegistryValue(False, _
                                            "UserName", _
                                            "DEFAULT"), _
                    String)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            userFolderName = "DEFAULT"
            SetECTClientSettingRegistryValue("UserName", _
                    userFolderName)
        End Try

        userPath = GET_Directory_Data_ECT() & "\USER\" & userFolderName & ".USR"

        ' An empty name skips this branch even if a folder called ".USR" exists. On a match,
        ' UserName is stored without the .USR extension.
        If userFolderName <> "" And _
            System.IO.Directory.Exists(userPath) Then
            UserName = userFolderName
            CorreggiUserName(UserName)
            SetECTClientSettingRegistryValue("UserName", _
                    UserName)
            Return
        ElseIf Not (System.IO.Directory.Exists(GET_Directory_Data_ECT() & "\USER\")) Then
            System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT() & "\USER\")
            System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT() & "\USER\DEFAULT.USR")

            UserName = "DEFAULT"
            CorreggiUserName(UserName)
            SetECTClientSettingRegistryValue("UserName", _
                    UserName)
            Return
        ElseIf System.IO.Directory.GetDirectories(GET_Directory_Data_ECT() & "\USER\", "*.USR").Length = 0 Then

            If Not (System.IO.Directory.Exists(GET_Directory_Data_ECT() & "\USER\DEFAULT.USR")) Then
                System.IO.Directory.CreateDirectory(GET_Directory_Data_ECT() & "\USER\DEFAULT.USR")
            End If

            ' Here the stored name keeps the .USR suffix, unlike the two branches above;
            ' StripUserFileExtension removes it.
            UserName = "DEFAULT.USR"
            CorreggiUserName(UserName)
            SetECTClientSettingRegistryValue("UserName", _
                    UserName)
            Return

        Else
            ' Dir returns only the first matching name, upper-cased here, including its .USR
            ' suffix.
            userFolderName = UCase(Dir(GET_Directory_Data_ECT() & "\USER\" & "\*.USR", FileAttribute.Directory))

            UserName = userFolderName
            CorreggiUserName(UserName)
            SetECTClientSettingRegistryValue("UserName", _
                    UserName)
            Return
        End If

    End Sub
    Public Sub StripUserFileExtension()

        ' The name must be longer than ".USR": "DEFAULT.USR" becomes "DEFAULT", while ".USR" alone
        ' is left unchanged. The test ignores case, but Left keeps the original casing.
        If Len(UserName) > Len(".USR") Then

            If UCase(UserName).EndsWith(".USR") Then
                UserName = Left(UserName, Len(UserName) - Len(".USR"))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Connects only when the server launch call succeeds and no connection exists yet. On failure
    ''' it shows error 1000 unless quiet is True; on success it clears StaticTableStartAddress for
    ''' every node key.
    ''' </summary>
    Public Sub StartServerCommunication(ByVal ownerForm As Form, _
                                            Optional ByVal quiet As Boolean = False)

        Dim msgButtonsOneStr() As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' If another node ID type is implemented here, modify the following
        If ServerNodes(0).ECTCommObj.LanciaServer() Then

            If Not IsServerConnected Then
                IsServerConnected = ServerNodes(0).ECTCommObj.SCO_InitComunicazione("")
                If Not IsServerConnected Then
                    If Not quiet Then

                        msgButtonsOneStr = New String(-1) {}
                        Call MessageDialog.ShowErrorDialog(ownerForm, MenuDataSet, _
                                        CommonMenuDataSet, _
                                        LanguageCode, _
                    MsgBoxStyle.OkOnly, 1000, msgButtonsOneStr)

                    End If

                Else
                    For Each nodeID As String In ServerNodes(0).ECTCommObj.DevIDVAR.Keys
                        ' clean the Var tables
                        ServerNodes(0).ECTCommObj.DevIDVAR(nodeID).StaticTableStartAddress.Initialize()

                    Next nodeID

                End If

            End If

        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ' Disconnect from server
    Public Sub StopServerCommunication()

        ' Does nothing when not connected. The flag is cleared before the node is closed.
        If IsServerConnected Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            IsServerConnected = False
            ServerNodes(0).CloseCommunicationWithTheNode()

            ' clean the Var tables
            For Each nodeID As String In ServerNodes(0).ECTCommObj.DevIDVAR.Keys
                ServerNodes(0).ECTCommObj.DevIDVAR(nodeID).StaticTableStartAddress.Initialize()

            Next nodeID

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        End If

    End Sub

    Public Sub UpdateCommunicationStatusText()

        Dim freq_string As String

        ' The label is built only while CalibrationLoader is busy and the label is empty, so a
        ' port change made while busy appears only after the text has been cleared.
        If CalibrationLoader.IsBusy Then

            If My.Forms.Asap3MainForm.asap3comm.Text = "" Then

                freq_string = ""

                freq_string = freq_string & "ASAP "
                freq_string = freq_string & " - "

                'RS232
                If ASAP3CommunicationMode = Transport.RS232 Then
                    ' The port is shown one-based: SerialPortAddress 0 gives "ASAP  - COM1"
                    ' followed by a space and the baud rate for the stored index.
                    freq_string = freq_string & "COM" & Trim(Str(SerialPortAddress + 1)) & " " & Trim(Str(CalibrationLoader.GetBaudRate(CShort(SerialBaudRateIndex))))

                Else

                    freq_string = freq_string & "TCP " & TcpPort.ToString.Trim

                End If

                My.Forms.Asap3MainForm.asap3comm.Text = freq_string

            End If

        Else

            If My.Forms.Asap3MainForm.asap3comm.Text <> "" Then
                My.Forms.Asap3MainForm.asap3comm.Text = ""
            End If

        End If

    End Sub
    '
    Public Function GetMenuText(ByVal formName As String, _
                ByVal itemKey As String) As String

        Dim languageKey As String
        ' Builds the same key as LanguageCode from DefaultLanguageId, so the two match unless
        ' LanguageCode is changed later.
        languageKey = "L" & Trim(Str(DefaultLanguageId))

        Return GallaNor.EvneZa.GetMenuItem(MenuDataSet, _
                            formName, _
                            languageKey, _
                            itemKey, _
                            "", , _
                            False)

    End Function
    ''' <summary>
    ''' Runs only when IsResumeRequested is set, and clears it first. It blocks the UI thread with
    ''' the form disabled for up to 30 attempts one second apart. Each failed start shows the error
    ''' dialog, because StartServerCommunication is called with quiet False.
    ''' </summary>
    Public Sub ResumeCommunication()

        If IsResumeRequested Then
            IsResumeRequested = False
            ResumeAttempts = 0
            SendDebugMessage(9, _
                                "Resuming communication ...")
            StopServerCommunication()
            My.Forms.Asap3MainForm.Enabled = False
            For itr As Integer = 1 To 30
                StartServerCommunication(My.Forms.Asap3MainForm, False)
                If IsServerConnected Then
                    ' A connection counts as resumed only if the client check also succeeds;
                    ' otherwise it is torn down again before the next attempt.
                    If Not ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                        SendDebugMessage(9, _
                            "Unreacheable server ? ..")
                        StopServerCommunication()
                    Else
                        SendDebugMessage(9, _
                                "Communication successfully resumed: " & itr)
                        Exit For
                    End If
                End If
                ' Reached only on failed attempts, because a success leaves the loop first.
                SendDebugMessage(9, _
                    "Unable to resume communication: " & itr)
                System.Threading.Thread.Sleep(1000)

            Next

            My.Forms.Asap3MainForm.Enabled = True
            ' Resetting the poll tick keeps the time spent in the retry loop from counting as
            ' elapsed poll time.
            CalibrationLoader.LastPollTick = My.Computer.Clock.TickCount

        End If

    End Sub

#End Region

End Module
End Namespace
