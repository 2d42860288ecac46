' Drives the main menu process: RunStartupSequence checks the communication server and its DLL,
' loads settings, menus and profiles, shows the form, starts its timers, and then decides whether
' to offer, reload or skip a workspace. SyncProcessWindowStates sets each tool's launch button to
' the opposite of whether that tool's window or process already exists. The Position routines
' measure the top bar through GetTopBarBounds and GetFormPlacement and send the result to each
' tool's window. SyncOverflowMenu mirrors the toolbar into a hidden strip to choose between text
' and icon-only buttons. The module fields are the state all routines share, so GeneralSettings,
' DevicesXmlStore, Agent32Service and LanguageCode must be ready before the code that reads them,
' and Option Compare Text makes every = and InStr string test here case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar
Imports ECTMainMenu

Namespace EcuMainMenuApp

    Module MainMenuStartup

        ''' <summary>
        ''' Filled first thing in RunStartupSequence from
        ''' CommonModuleAC.Get_ManageDisplayInXMLFormat, and stays False until then.
        ''' </summary>
        Public ManageDisplayInXml As Boolean = False
        ''' <summary>
        ''' Passed unchanged to every DevicesXmlStore load and save call in this module; it starts
        ''' as CanAlterDevice.
        ''' </summary>
        Public AlterDeviceMode As LandaVik.LorneNex.AlterDeviceEnum = LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice
        ''' <summary>
        ''' Hidden MenuStrip created on the first SyncOverflowMenu call and kept afterwards. It
        ''' holds one "_fake" mirror item per toolbar slot, matched to the toolbar by index, and is
        ''' used only to measure widths.
        ''' </summary>
        Public OverflowMenuStrip As MenuStrip
        ''' <summary>
        ''' When True, the Notifica mirror item counts toward the measured toolbar width in
        ''' SyncOverflowMenu.
        ''' </summary>
        Public ECCE_Alert As Boolean = False
        Public StartupCounter As Integer
        Public StartupStep As Integer
        Public IsProfileImportPending As Boolean
        Public IsReloadRequested As Boolean
        Public RecentFiles As List(Of String)
        Public ActiveProfileName As String
        ''' <summary>
        ''' In these button-state fields, a value of 1 means shown. SyncOverflowMenu counts the
        ''' ASAP3T, deviceT, EvteLioT and ECU_LoggerT widths only when the matching field is 1, and
        ''' RunStartupSequence saves DeviceButtonState into the profile settings.
        ''' </summary>
        Public Asap3ButtonState As Short
        Public DeviceButtonState As Short
        Public OscilloscopeButtonState As Short
        Public EcuLoggerButtonState As Short
        ''' <summary>
        ''' Latch for the toolbar display style. It starts True (text shown), so the first pass on a
        ''' narrow screen switches to icons, and SyncOverflowMenu rewrites the DisplayStyle values
        ''' only when this flag changes.
        ''' </summary>
        Public IsToolbarFullText As Boolean = True
        Public IsStartupCheckDone As Boolean
        ''' <summary>
        ''' Read from the App Paths registry entry during startup; it stays empty if that read
        ''' throws.
        ''' </summary>
        Public EcuLoggerPath As String
        ''' <summary>
        ''' True only when EcuLoggerPath names an existing file. It gates the ECU_LoggerT width in
        ''' SyncOverflowMenu.
        ''' </summary>
        Public EcuLoggerInstalled As Boolean
        Public IsDisplayModeActive As Boolean = False
        Public IsShutdownRequested As Boolean = False
        Public ToolsMenuItem As ToolStripMenuItem = Nothing
        Public WindowMessenger As ECTMainMenu.ClsWindowMessaging
        ''' <summary>
        ''' Holds My.Computer.Clock.TickCount, taken near the end of RunStartupSequence just before
        ''' both form timers are enabled.
        ''' </summary>
        Public StartupTickCount As Long
        Public IsSaveInProgress As Boolean = False
        Public MenuBackColor As System.Drawing.Color = Color.White
        Public IsMinimizeAllowed As Boolean = False
        Public FreezeRayName As String
        Public MainFormBorderVisible As Boolean
        Public AutoHideEnabled As Boolean
        Public IsPowerCheckPending As Boolean
        Public MinimumMenuWidth As Integer = 400
        ''' <summary>
        ''' ShowMessageBoxWithTitle and ShowInputBox force this True for the length of their dialog
        ''' and then put back the value they found, so nested calls leave it as it was before the
        ''' outer call.
        ''' </summary>
        Public IsMessageBoxSuppressed As Boolean
        ''' <summary>
        ''' Set during startup to maindir.tmp in the data folder. LoadProfileAndDevices creates the
        ''' file empty if it is absent and always places it first in the path list it hands to the
        ''' compression form.
        ''' </summary>
        Public MainDirTempFile As String
        Public IsAutoConnectEnabled As Boolean
        Public IsCommServerReady As Boolean
        Public IsDeviceListLoaded As Boolean
        Public IsLoggerRunning As Boolean
        Public IsUpdateChecked As Boolean
        Public AboutDialog As IxneLor.AboutBox
        Public GeneralSettings As LandaVik.ECTGPSettings
        ''' <summary>
        ''' Must be assigned before RunStartupSequence, which loads the device list through it
        ''' before any profile work.
        ''' </summary>
        Public DevicesXmlStore As ECTDbClassLibrary.JalvaNo
        ''' <summary>
        ''' InitializeCommunication and CloseCommunication act only on element 0, so the list needs
        ''' at least one entry before either is called.
        ''' </summary>
        Public ServerNodes As List(Of VallaLin.IxraDex)
        Public DeviceScanner As TalvaLor.ECTScanForDevice
        Public CalibrationTool As TalvaLor.CalibrationModifier
        Public DeviceManagementLauncher As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
        Public DeviceManagementService As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Public ChartValueLauncher As RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass
        Public ChartValueService As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface
        Public Agent32Launcher As Remotable32AgentStartStop.Remotable32AgentStartStopClass
        ''' <summary>
        ''' Used by the startup DLL check and the 32-bit export probe, so it must be set before
        ''' RunStartupSequence runs.
        ''' </summary>
        Public Agent32Service As Remotable32AgentInterface.IRemotable32AgentInterface
        Public IsDataLoggingEnabled As Boolean
        Public GainValue As Double
        Public IsAutoSaveEnabled As Boolean
        Public OffsetValue As Double
        Public IsCalibrationLocked As Boolean
        Public ThresholdValue As Double
        Public IsLimitEnabled As Boolean
        Public MinimumVoltage As Double
        Public IsVoltageCheckEnabled As Boolean
        Public MaximumVoltage As Double
        Public IsDeviceConnected As Boolean
        Public SamplingRate As Double
        Public IsProgrammerBusy As Boolean
        Public ProgressValue As Double
        Public LastErrorMessage As String
        Public IsMemoryReadOnly As Boolean
        Public CommandTimeoutSeconds As Integer
        Public ScaleValue As Double
        Public IsVerboseLogging As Boolean
        Public IsTrialMode As Boolean
        Public IsUnitMetric As Boolean
        Public IsSimulationMode As Boolean
        Public IsDebugOutputOn As Boolean
        Public IsBackupEnabled As Boolean
        Public IsCompressionEnabled As Boolean
        Public IsNetworkAvailable As Boolean
        Public IsPasswordRequired As Boolean
        Public IsFileLocked As Boolean
        Public ToolbarDisplayMode As Short
        Public IsHelpVisible As Boolean
        Public IsUpdateAvailable As Boolean
        Public IsEditorDirty As Boolean
        Public IsLicenseValid As Boolean
        Public IsLanguageRightToLeft As Boolean
        Public IsAdminRights As Boolean
        Public IsBatteryPowered As Boolean
        Public IsMinimumVoltageActive As Boolean
        Public IsMaximumVoltageActive As Boolean
        Public ProgrammerBusyTick As Double
        Public IsDeviceSyncPending As Boolean
        Public IsInitialized As Boolean
        Public HeaderUpdateMode As Integer
        Public NameAndDateChangeEnabled As Short

        ''' <summary>
        ''' OpenVersionHistory opens the IT history page when this is 0 and the EN page for any
        ''' other value.
        ''' </summary>
        Public HelpLanguageIndex As Integer
        ''' <summary>
        ''' Language key passed to GetMenuText, LoadProfileAndDevices, the import routines and the
        ''' message boxes raised here.
        ''' </summary>
        Public LanguageCode As String
        Public IsSettingsChanged As Boolean

        'PER A2.7.x
        Public TraceLevel As Integer
        Public RetryLimit As Integer
        Public PollIntervalMs As Integer
        Public ScanTimeoutMs As Integer
        Public MaxDeviceCount As Integer
        Public DefaultBaudRate As Integer
        Public ConnectionRetries As Integer
        Public SampleCount As Integer
        Public BufferSize As Integer
        Public ChannelCount As Integer
        Public PortNumber As Integer
        Public WindowPadding As Integer
        Public ZoomLevel As Integer
        Public RefreshRate As Integer
        Public ColumnWidth As Integer
        Public TimerIntervalMs As Integer
        Public LogFileLimit As Integer
        Public ProgressStep As Integer
        Public ThreadPriority As Integer
        Public MaxRetryDelay As Integer
        Public ExportFormat As Integer
        Public ImportFormat As Integer
        Public SelectedTabIndex As Integer
        Public FilterMask As Integer
        Public OffsetX As Integer
        Public OffsetY As Integer
        Public DefaultTimeout As Integer
        Public MinimumHeight As Integer
        Public MaximumHeight As Integer
        Public ReadAttempts As Integer
        Public OnlineArgument As String
        Public LastWorkspaceName As String

        ''' <summary>
        ''' Win32 import that fills lpMinPos and lpMaxPos with the range of scroll bar nBar on hWnd.
        ''' It returns False when the call fails.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetScrollRange", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
        Public Function GetScrollRange(ByVal hWnd As IntPtr, ByVal nBar As Integer, ByRef lpMinPos As Integer, ByRef lpMaxPos As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Win32 import that returns the current thumb position of scroll bar nBar; the window
        ''' handle is declared as Integer here.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetScrollPos", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
        Public Function GetScrollPos(ByVal hWnd As Integer, ByVal nBar As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns the handle of the window that currently has the foreground, as an Integer.
        ''' </summary>
        Public Declare Function GetForegroundWindow Lib "user32" () As Integer

        ''' <summary>
        ''' ANSI ShellExecute. OpenVersionHistory calls it with the "open" verb and nShowCmd 1. A
        ''' return value greater than 32 means success, and smaller values are error codes.
        ''' </summary>
        Public Declare Function ShellExecuteA Lib "shell32.dll" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

        ''' <summary>
        ''' Returns the key state as a Short: the high bit, which makes the value negative, is set
        ''' while the key is down, and the low bit holds the toggle state.
        ''' </summary>
        Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

        ''' <summary>
        ''' Same field order as the Win32 RECT structure (Left, Top, Right, Bottom). VB structures
        ''' use sequential layout by default, so this can be marshalled as a RECT.
        ''' </summary>
        Public Structure NativeRect
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        Public Sub Main()
        End Sub

        'main function
#Region "DataObject and thread starting "

        ''' <summary>
        ''' The steps run in a fixed order: environment checks that end the process on failure,
        ''' border and auto-hide settings, the modal splash, showing the form, the device list and
        ''' tool states, message registration, the menu datasets and their files, the profile check,
        ''' placement, and finally the timers and the workspace decision. Every ExitWithMessage call
        ''' terminates the process, so no later step runs after one. The only early Exit Sub is in
        ''' the no-workspace branch, after the form and timers are already live.
        ''' </summary>
        Public Sub RunStartupSequence()

            ManageDisplayInXml = GallaNor.CommonModuleAC.Get_ManageDisplayInXMLFormat()

            IsStartupCheckDone = False

            EcuLoggerPath = ""
            ' If the registry read throws, the empty Catch leaves EcuLoggerPath as "" and
            ' EcuLoggerInstalled unchanged, and startup continues without the logger.
            Try
                EcuLoggerPath = LandaVik.RegistryUtilityModule.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\App Paths\ecu_logger.exe", "", "")
                EcuLoggerInstalled = System.IO.File.Exists(EcuLoggerPath)
            Catch ex As Exception

            End Try

            ' Each failed check ends the process, so later steps can assume the server is
            ' installed and the DLL is verified.
            If MenuStartup.MenuHelper.IsEcuComServerInstalled() = False Then Call ExitWithMessage("ECUCommServer check failed")

            If VallaLin.ECTCommunicationModule.DllVerify(Agent32Service, "ECT Main Menu") = False Then Call ExitWithMessage("dll check failed")

            'controllare se eComSVR è registrato correttamente
            Dim nomeeComClass As String = LandaVik.RegistryUtilityModule.GetEcuComServerRegistryValue("Class")
            ' Under Option Compare Text this comparison ignores case. An empty class value means
            ' no registered server, and the user is told so before the process ends.
            If nomeeComClass = "" Then
                MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
                Call ExitWithMessage("no communication server")
            Else
                Dim CurrentVersion As LandaVik.VersionModule.ECTVersion = GallaNor.BriraLix.DeviceDatabaseEvolutionVersion()
                Dim Min_Supported_Version As New LandaVik.VersionModule.ECTVersion With {.Major = 4, .Minor = 12, .Build = 0, .Revision = 0}

                If LandaVik.VersionModule.VersioneMaggioreOUguale_Main(CurrentVersion, Min_Supported_Version) Then

                    'if the DLL exists and it is old version(the unique command is present only in newer version than this) use the back door
                    If Agent32Service.FunctionExists_in_32bit_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") = False Then
                        'exit communication/program
                        'Display message that ECServerTCPIP is too old!
                        MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
                        Call ExitWithMessage("wrong communication server version")
                    End If

                End If
            End If

            IsSettingsChanged = False

            ' The setting is stored as text. Comparing it with Boolean.TrueString under Option
            ' Compare Text accepts "True" in any casing, while any other value, or a missing
            ' setting (default "False"), gives False. The AutoHide test below follows the same
            ' rule.
            If GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", Boolean.FalseString).settingValue = Boolean.TrueString Then
                MainFormBorderVisible = True
            Else
                MainFormBorderVisible = False
            End If

            If GeneralSettings.GetGeneralSetting("AutoHide", Boolean.FalseString).settingValue = Boolean.TrueString Then
                AutoHideEnabled = True
            Else
                AutoHideEnabled = False
            End If

            ' The screen is captured before the modal splash. Its working area later sets the
            ' form's Top and Left, once the profile check is done.
            Dim MonitorPiccolo As Screen = Screen.FromControl(MainMenuForm)
            ' ShowDialog blocks until the splash closes, so proxy loading and showing the main
            ' form happen only after that.
            MMSplashScreen.ShowDialog(MainMenuForm)
            MenuStartup.MenuHelper.LoadProxySettings()

            MainMenuForm.Show()

            ' The device list the tool states, the profile functions and the workspace reload read; the
            ' window-message handlers load it again when a tool changes it.
            DevicesXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(DeviceManagementService, Agent32Service, AlterDeviceMode, ToolWindowManagement.ToolWindowController.GetMainMenuWindowName(), False, True, IsMinimizeAllowed)

            ' Enables the launch buttons of five tools before any running-process check.
            ' SyncProcessWindowStates is the routine that disables them again when a tool's window
            ' or process exists.
            Call EctToolLauncher.ToolLauncher.SetToolEnabled("MelriZa", True)
            Call EctToolLauncher.ToolLauncher.SetToolEnabled("DalmeTra", True)
            Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECTASAP3", True)
            Call EctToolLauncher.ToolLauncher.SetToolEnabled("ZenteVex", True)
            Call EctToolLauncher.ToolLauncher.SetToolEnabled("EvteLio", True)

            'inizializzo messaggi per comunicazione tra ELVENOMainMenu e caricatore
            GallaNor.MessageModule.SendDebugMessage(1, "show")

            'inizializzo messaggi per comunicazione 
            WindowMessenger = New ECTMainMenu.ClsWindowMessaging

            'registro messaggi condivisi
            GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
            GallaNor.MessageModule.SendDebugMessage(1, "messages")

            'Crea la dataset dove intruduce tutte le liste di menu dell'ambiente principale (ECTMainMenu).
            TelvaVik.MenuItemHelper.MenuData = New DataSet
            TelvaVik.MenuItemHelper.FallbackMenuData = New DataSet

            UserProfiles.ProfileManagement.InitializeProfileTable()
            GallaNor.MessageModule.SendDebugMessage(1, "profile info")

            'leggo i menu dal file
            Call GallaNor.EvneZa.CaricaFileMenu("ECTMainMenu", TelvaVik.MenuItemHelper.MenuData)
            Call GallaNor.EvneZa.CaricaFileMenu("ECTCommon", TelvaVik.MenuItemHelper.FallbackMenuData)
            GallaNor.MessageModule.SendDebugMessage(1, "menu files")

            'carico menu dinamico (loadmenu menu_mainmenu11 ecc...)
            Call EctToolLauncher.ToolLauncher.LoadLanguageSetting()

            Call EctToolLauncher.ToolLauncher.EnableAllToolStates()

            GallaNor.MessageModule.SendDebugMessage(1, "before profile check")
            ' Profiles are directories whose names end in .USR inside the data folder's USER
            ' subfolder. Finding none opens the dialog: Cancel ends the process, Ok imports a
            ' profile, and No continues with no profile.
            If System.IO.Directory.GetDirectories(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\", "*" & ".USR").Length = 0 Then
                GallaNor.MessageModule.SendDebugMessage(1, "no profile")
                Dim profileDialogInfo As TaskDialogInfo = New TaskDialogInfo(GetMenuText("Task", "NO_PROFILE_TITLE", Nothing), CType(1, eTaskDialogIcon), GetMenuText("Task", "NO_PROFILE_HEADER", Nothing), GetMenuText("Task", "NO_PROFILE_CONTENT", Nothing) & Environment.NewLine, eTaskDialogButton.Ok Or eTaskDialogButton.No Or eTaskDialogButton.Cancel, eTaskDialogBackgroundColor.Default)
                Dim result As eTaskDialogResult = TaskDialog.Show(profileDialogInfo)
                If result = eTaskDialogResult.Cancel Then
                    Call ExitWithMessage("profile request cancelled")
                ElseIf result = eTaskDialogResult.Ok Then
                    If UserProfiles.ProfileManagement.OpenProfileAndDevices(False, True) Then
                        ' After a successful import exactly one profile directory must exist. It
                        ' is selected by its name without the extension, so "...\USER\BENCH.USR"
                        ' selects "BENCH". Any other count ends the process.
                        Dim dirs() As String = System.IO.Directory.GetDirectories(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\", "*" & ".USR")
                        If dirs.Length = 1 Then
                            UserProfiles.ProfileManagement.SelectProfile(IO.Path.GetFileNameWithoutExtension(dirs(0)))
                        Else
                            Call ExitWithMessage("no profile dir after import")
                        End If
                    Else
                        Call ExitWithMessage("no profile import")
                    End If
                End If
            End If
            GallaNor.MessageModule.SendDebugMessage(1, "after profile check")

            MainMenuForm.LogFirstLoad()

            GallaNor.MessageModule.SendDebugMessage(1, "after first load")

            ' Places the form at the top-left of the working area of the screen captured before
            ' the splash; width and height are left as they are.
            MainMenuForm.Top = MonitorPiccolo.WorkingArea.Top
            MainMenuForm.Left = MonitorPiccolo.WorkingArea.Left

            '<Workaround> 15-04-15
            'May 27, 2010: This workaround is needed because if the folder where the temp file is located
            'is changed the mappEditor wouldn't find all of then it's sub forms/listBoxes etc
            'so we save the ECT folder in a file during first lancer of the application and we use and update it
            'here until all the application start looking for forms there instead of the setup.
            MainDirTempFile = LandaVik.Folders.GET_Directory_Data_ECT("") & "\maindir.tmp"

            MainMenuForm.Enabled = True

            MainMenuForm.Visible = True
            LoadPowerOffSetting()
            ' Raised before the two timers are enabled below, so it is already set when either
            ' timer first fires.
            WorkspaceManagement.WorkspaceManager.ReloadPending = True
            MainMenuForm.ControlBox = True

            StartupTickCount = My.Computer.Clock.TickCount

            MainMenuForm.TimerVerificaServer.Enabled = True
            MainMenuForm.MainTimer.Enabled = True

            OnlineArgument = " /ONLINE"

            'workaround provvisoria: se non esiste go path (no profile folder) non apro il progetto
            If Not System.IO.File.Exists(GetWorkspaceFilePath()) Then

                Dim online_workspace_path As String = LandaVik.Folders.GetWorkspaceDirectory("")
                ' When the workspace directory does not exist there is no prompt, and the sub
                ' returns with the form and timers already running.
                If Not IO.Directory.Exists(online_workspace_path) Then Exit Sub

                ' Replace removes the dot, so ".XML" becomes "XML" and the search pattern becomes
                ' "*XML", which matches file names ending in XML.
                Dim UnloadWsDlgeStringRemoveDot As String = Replace(".XML", ".", "", 1, -1, CompareMethod.Text)
                Dim count As Integer = IO.Directory.GetFiles(online_workspace_path, "*" & UnloadWsDlgeStringRemoveDot).Length

                If count > 0 Then
                    Dim workspaceDialogInfo As TaskDialogInfo = New TaskDialogInfo(GetMenuText("Task", "FIRST_WORKSPACE_TITLE", Nothing), CType(1, eTaskDialogIcon), GetMenuText("Task", "FIRST_WORKSPACE_HEADER", Nothing), GetMenuText("Task", "FIRST_WORKSPACE_CONTENT", Nothing) & Environment.NewLine, eTaskDialogButton.Yes Or eTaskDialogButton.No, eTaskDialogBackgroundColor.Default)
                    Dim result As eTaskDialogResult = TaskDialog.Show(workspaceDialogInfo)

                    ' Only Yes opens the workspace picker; No leaves the menu with nothing loaded.
                    If result = eTaskDialogResult.Yes Then
                        WorkspaceManagement.WorkspaceManager.OpenWorkspace()
                    End If
                End If

            Else
                Dim MainMenu_LoadProfileOnOpen_Enabled As Boolean
                ' When the temporary file exists and there are no device rows, message 3 is shown
                ' and the device button is switched on and saved. Otherwise the last workspace is
                ' reloaded if the auto-reload setting is True, which is also its default when the
                ' setting is missing.
                MainMenu_LoadProfileOnOpen_Enabled = EctToolLauncher.ToolLauncher.HasDeviceRows()
                If MainMenu_LoadProfileOnOpen_Enabled = False Then

                    ' An array with upper bound -1 has zero elements, so message 3 receives no
                    ' parameters.
                    Dim vect(-1) As String
                    'we disable the wrong change of USE/do not USE flag
                    IxneLor.FormAndControlModule.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, LanguageCode, MsgBoxStyle.OkOnly, 3, vect)
                    DeviceButtonState = 1

                    ' Saved for the active profile under DEVICEEDITORMenu/Enabled. Both Visible
                    ' and Enabled then evaluate DeviceButtonState = 1, which is True at this
                    ' point.
                    Call DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "DEVICEEDITORMenu", "Enabled", DeviceButtonState)

                    MainMenuForm.deviceT.Visible = DeviceButtonState = 1
                    MainMenuForm.deviceT.Enabled = DeviceButtonState = 1

                Else
                    'Se è abilitata l'opzione autoload al lancio della main form allora carica l'ultimo workspace utilizzato
                    If GeneralSettings.GetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", Boolean.TrueString).settingValue = Boolean.TrueString Then Call WorkspaceManagement.WorkspaceManager.LoadWorkspaceFile(GetWorkspaceFilePath(), True)

                End If


            End If

        End Sub

        Public Sub LoadPowerOffSetting()
            ' A missing setting defaults to "False", so the warning stays off unless the setting
            ' reads True, in any casing.
            ToolWindowManagement.ToolWindowController.ShowEcuLoggerWarning = GeneralSettings.GetGeneralSetting("PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery", Boolean.FalseString).settingValue = Boolean.TrueString
        End Sub

        ''' <summary>
        ''' Checks each tool's message window or process and sets its launch button to the opposite
        ''' of whether it runs: a running tool is disabled and an absent one is enabled.
        ''' SetToolEnabled is called only when the current state disagrees, except for ECU_Logger,
        ''' which is set on every call. For three tools, switching back to enabled also clears that
        ''' client's entries in CalibrationEditRegistry. The result is True when any of the seven
        ''' tools other than ECU_Logger is running, for example when only the charting process is
        ''' alive.
        ''' </summary>
        Public Function SyncProcessWindowStates() As Boolean
            Dim Need_PID_Application_Restart As Boolean = False

            ' Most tools are found by a named message window, while the charting tool and EvteLio
            ' are found by process name further down.
            Dim ECTDE_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DEVICELIST_MSG_MANAGER")
            If ECTDE_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(4) = False Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("IxdeLio", True)
                End If
            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(4) = True Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("IxdeLio", False)
                End If
            End If

            Dim ECTDisplay_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DISPLAY_MSG_MANAGER")
            If ECTDisplay_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(3) = False Then

                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("MelriZa", True)
                    Call CalibrationEditing.CalibrationEditRegistry.ClearClientEdits(3)
                End If

                ' Unlike the enable step, this restart runs on every call while the display window
                ' is absent and GetFreezeRayStatus returns True, not only when the state changes.
                If GallaNor.BriraLix.GetFreezeRayStatus() = True Then Call EctToolLauncher.ToolLauncher.StartDisplays(FreezeRayName)

            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(3) = True Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("MelriZa", False)
                End If
            End If

            Dim ASAP3_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_ASAP3_MSG_MANAGER")
            If ASAP3_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(9) = False Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECTASAP3", True)
                    Call CalibrationEditing.CalibrationEditRegistry.ClearClientEdits(9)
                End If

                ' This follows the same rule as the display restart above: it repeats on every
                ' call while ASAP3 is absent and the status is True.
                If GallaNor.BriraLix.GetFreezeRayStatus() = True Then Call EctToolLauncher.ToolLauncher.StartAsap3(FreezeRayName)

            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(9) = True Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECTASAP3", False)
                End If
            End If

            Dim DalmeTra_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_CALIBRATION_MSG_MANAGER")
            If DalmeTra_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(2) = False Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("DalmeTra", True)
                    Call CalibrationEditing.CalibrationEditRegistry.ClearClientEdits(2)
                End If

            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(2) = True Then
                    Call EctToolLauncher.ToolLauncher.SetToolEnabled("DalmeTra", False)
                End If
            End If

            Dim ZenteVex_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_PROGRAMMER_MSG_MANAGER")
            If ZenteVex_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(6) = False Then Call EctToolLauncher.ToolLauncher.SetToolEnabled("ZenteVex", True)
            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(6) = True Then Call EctToolLauncher.ToolLauncher.SetToolEnabled("ZenteVex", False)
            End If

            Dim ECTChartingTool_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByProcessNameExists(LandaVik.LorneNex.EctChartingTool_processname)
            If ECTChartingTool_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(8) = False Then Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECTChartingTool", True)
            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(8) = True Then Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECTChartingTool", False)
            End If

            Dim EvteLio_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByProcessNameExists(LandaVik.LorneNex.EvteLio_processname)
            If EvteLio_Exists = False Then
                If EctToolLauncher.ToolLauncher.IsToolEnabled(10) = False Then Call EctToolLauncher.ToolLauncher.SetToolEnabled("EvteLio", True)
            Else
                If EctToolLauncher.ToolLauncher.IsToolEnabled(10) = True Then Call EctToolLauncher.ToolLauncher.SetToolEnabled("EvteLio", False)
            End If


            ' ECU_Logger is checked after this line and does not count toward the returned value.
            Need_PID_Application_Restart = ECTDE_Exists Or ECTDisplay_Exists Or DalmeTra_Exists Or ZenteVex_Exists Or ECTChartingTool_Exists Or EvteLio_Exists Or ASAP3_Exists

            ' Runs once the seven tool states are settled, but before the ECU_Logger state is set
            ' below.
            EctToolLauncher.ToolLauncher.UpdateMenuState()

            'ECU_Logger
            Dim ECTECU_Logger_Exists As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECU_Logger")
            If ECTECU_Logger_Exists = False Then
                Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECU_Logger", True)
            Else
                Call EctToolLauncher.ToolLauncher.SetToolEnabled("ECU_Logger", False)
            End If

            Return Need_PID_Application_Restart

        End Function

#End Region


#Region "Translation"

        ''' <summary>
        ''' Each caption comes from GetMenuItemWithArgs with the section "MainMenuForm" and a key,
        ''' and the website and info-mail captions pass one argument string. Tooltips reuse the same
        ''' caption with the accelerator removed by RemoveAccelerators. The profile button shows
        ''' ActiveProfileName itself, ASAP3T's tooltip is fixed text, and ELVENOLoggerModeT is
        ''' hidden rather than translated.
        ''' </summary>
        Public Sub ApplyMenuTexts()

            MainMenuForm.websiteT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WEB", New String() {"ZenlaTia Inc"})
            MainMenuForm.Efiwikidoc.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_EFIWIKIDOC", Nothing)
            MainMenuForm.ChangeLog.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_CHANGELOG", Nothing)
            MainMenuForm.ReportIssue.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_EFIWIKIREPORTISSUE", Nothing)
            MainMenuForm.collectinfo.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_EFISENDINFOMAIL", New String() {"ZenlaTia Inc"})
            MainMenuForm.OpenELVENOInfoFile.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_OPENEFIINFOFILE", Nothing)
            MainMenuForm.CheckForUpdates.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_CHECKFORUPDATES", Nothing)
            MainMenuForm.AboutT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_ABOUT", Nothing)
            MainMenuForm.DisclaimerT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_DISCLAIMERT", Nothing)

            MainMenuForm.deviceT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DEVICES", Nothing)
            ' Example: a caption "&Devices" becomes the tooltip "Devices".
            MainMenuForm.deviceT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DEVICES", Nothing))

            ' The button text is the active profile's name, while its tooltip carries the generic
            ' profiles caption.
            MainMenuForm.profilefunctions.Text = ActiveProfileName
            MainMenuForm.profileT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_PROFILES", Nothing)
            MainMenuForm.profilefunctions.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_PROFILES", Nothing))

            MainMenuForm.displayT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DISPLAYS", Nothing)
            MainMenuForm.displayT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DISPLAYS", Nothing))

            MainMenuForm.mapeditorT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CALIBRATIONEDITOR", Nothing)
            MainMenuForm.mapeditorT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CALIBRATIONEDITOR", Nothing))

            MainMenuForm.ASAP3T.ToolTipText = "ASAP3"

            MainMenuForm.meminterfaceT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_MEMORYINTERFACE", Nothing)
            MainMenuForm.meminterfaceT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_MEMORYINTERFACE", Nothing))

            MainMenuForm.ECTChartingToolT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CHARTINGTOOL", Nothing)
            MainMenuForm.ECTChartingToolT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CHARTINGTOOL", Nothing))

            MainMenuForm.EvteLioT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_OSCILLOSCOPE", Nothing)
            MainMenuForm.EvteLioT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_OSCILLOSCOPE", Nothing))


            MainMenuForm.alignmentT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_ALIGNMENT", Nothing)
            MainMenuForm.alignmentT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_ALIGNMENT", Nothing))

            MainMenuForm.alignVertical.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_VERTICAL", Nothing)


            'toolstripmemnu WS_T
            MainMenuForm.WorkSpaceT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_WORKSPACE", Nothing)
            MainMenuForm.WorkSpaceT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_WORKSPACE", Nothing))
            'toolstripmemnu WS_T
            MainMenuForm.LoadWorkspaceT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WORKSPACELOAD", Nothing)
            MainMenuForm.SaveWorkspaceT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WORKSPACESAVE", Nothing)
            MainMenuForm.DeleteWorkspaceT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WORKSPACEDELETE", Nothing)
            'toolstripmemnu WS_T
            MainMenuForm.ELVENOLoggerModeT.Visible = False
            'toolstripmemnu WS_T
            MainMenuForm.ToolsT.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_TOOLS", Nothing)
            MainMenuForm.ToolsT.ToolTipText = RemoveAccelerators(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_TOOLS", Nothing))

            MainMenuForm.CalibrationsBeingEdited.Text = TelvaVik.MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "LABEL_CALIBRATIONSBEINGEDITED", Nothing)

        End Sub

#End Region

#Region "windows messaging"

        ''' <summary>
        ''' Returns, through the ByRef arguments, where docked tool windows start and how tall they
        ''' may be. Ceiling is the bottom of the bar rectangle from GetTopBarBounds, and Height is
        ''' the AreaUtile rectangle's height minus the bar height. Example: a working-area top of 0,
        ''' a form height of 60 and an AreaUtile height of 1040 give Ceiling 60 and Height 980. With
        ''' AutoHideEnabled the bar counts as 2 pixels, giving Ceiling 2 and Height 1038.
        ''' </summary>
        Public Sub GetFormPlacement(ByVal ThisForm As Form, ByRef Ceiling As Integer, ByRef Height As Integer)

            'we use the ceiling to align the other form below
            Dim FormRect As Rectangle
            Call GetTopBarBounds(ThisForm, FormRect)
            Dim MonitorPiccolo As Screen = Screen.FromControl(ThisForm)
            Dim DisplaysFormRect As Rectangle
            Call IxneLor.FormAndControlModule.AreaUtile(MonitorPiccolo, DisplaysFormRect)

            Height = DisplaysFormRect.Height - FormRect.Height
            Ceiling = FormRect.Bottom
        End Sub

        ''' <summary>
        ''' The ceiling goes out twice, as WM_ECTDN_CEILING and as WM_ECTDN_ALIGN_TOP, followed by
        ''' the height. Nothing is sent when no window with that name exists, because the handle is
        ''' then 0.
        ''' </summary>
        Public Sub PositionCalibrationWindow(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

        ''' <summary>
        ''' This runs only when the display side is DPI aware or this form is on the primary screen.
        ''' It first sends the font scale as a whole percentage: FontScale 1.25 sends 125, and
        ''' because CInt rounds half to even, 1.125 sends 112.
        ''' </summary>
        Public Sub PositionDisplayWindow(ByVal ThisForm As Form)

            If GallaNor.EvneZa.extern_Display_Is_DPIAWARE Or Screen.FromControl(ThisForm).Primary Then

                'aligns the form below
                Dim CeilingMainMenu As Integer
                Dim HeightMainMenu As Integer
                Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)


                Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")

                If HDevE.ToInt32 <> 0 Then
                    GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_TARGET_SCREEN_SCALE, CInt(MenuStartup.MenuHelper.FontScale * 100), 0)
                    GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                    GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                    GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Uses the same three-message sequence as PositionCalibrationWindow, addressed to the
        ''' programmer tool's message window.
        ''' </summary>
        Public Sub PositionProgrammerWindow(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

        ''' <summary>
        ''' The target is found by a main-window title starting with "ECT Charting Tool" rather than
        ''' by a message-window name, so nothing is sent while no window title matches.
        ''' </summary>
        Public Sub PositionChartingWindow(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

        ''' <summary>
        ''' The window is found by its title prefix "ECT Oscilloscope", and the same three messages
        ''' are sent when a match exists.
        ''' </summary>
        Public Sub PositionOscilloscopeWindow(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Oscilloscope")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

        ''' <summary>
        ''' Targets the DEVICEEDITOR2 message window, which is a different name from the DEVICELIST
        ''' window that SyncProcessWindowStates checks.
        ''' </summary>
        Public Sub PositionDeviceEditorWindow(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICEEDITOR2_MSG_MANAGER")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

        ''' <summary>
        ''' Targets the same DEVICELIST message window whose presence makes SyncProcessWindowStates
        ''' disable IxdeLio.
        ''' </summary>
        Public Sub PositionDeviceListWindow(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

        ''' <summary>
        ''' Targets the ASAP3 message window that SyncProcessWindowStates also checks.
        ''' </summary>
        Public Sub PositionAsap3Window(ByVal ThisForm As Form)

            'aligns the form below
            Dim CeilingMainMenu As Integer
            Dim HeightMainMenu As Integer
            Call GetFormPlacement(ThisForm, CeilingMainMenu, HeightMainMenu)

            Dim HDevE As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")
            If HDevE.ToInt32 <> 0 Then
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_CEILING, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, CeilingMainMenu, 0)
                GallaNor.MessageModule.SuperSendMessage(HDevE, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, HeightMainMenu, 0)
            End If

        End Sub

#End Region

#Region "gestione_InputboxData"

        Public Function GetMenuText(ByVal RegHandle As String, ByVal MsgCode As String, Optional ByVal args As String() = Nothing) As String
            ' Reads only MenuData, using the module's LanguageCode; FallbackMenuData is not
            ' consulted. The skipped fifth argument keeps the callee's optional default.
            GetMenuText = GallaNor.EvneZa.GetMenuItem(TelvaVik.MenuItemHelper.MenuData, RegHandle, LanguageCode, MsgCode, , args)
        End Function

        Public Function GetMenuTextWithDefault(ByVal RegHandle As String, ByVal MsgCode As String, ByVal language As String, Optional ByVal args As String() = Nothing) As String
            ' Same lookup as GetMenuText, but the caller chooses the language instead of using
            ' LanguageCode.
            GetMenuTextWithDefault = GallaNor.EvneZa.GetMenuItem(TelvaVik.MenuItemHelper.MenuData, RegHandle, language, MsgCode, , args)
        End Function

        Public Function ShowMessageBoxWithTitle(ByVal frm As Form, ByVal File_Menu_DS As DataSet, ByVal ButtonTEXTDataSet As DataSet, ByVal language As String, ByVal Icona As MsgBoxStyle, ByVal idmessaggio As Short, Optional ByVal Parameters() As String = Nothing) As MsgBoxResult
            ' The previous suppression value is saved, forced True while Gestione_MsgBox runs on
            ' MainMenuForm, and then restored. The function returns the MsgBoxResult from that
            ' dialog.
            Dim INTERNO_Auto_Setting As Boolean = IsMessageBoxSuppressed
            IsMessageBoxSuppressed = True

            ShowMessageBoxWithTitle = IxneLor.FormAndControlModule.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, File_Menu_DS, ButtonTEXTDataSet, language, Icona, idmessaggio, Parameters)
            IsMessageBoxSuppressed = INTERNO_Auto_Setting
        End Function

        ''' <summary>
        ''' Removes a menu accelerator so the text can serve as a tooltip. A leading ampersand
        ''' removes every "&amp;", so "&amp;Tools" gives "Tools", and a trailing one is simply
        ''' dropped, so "Save&amp;" gives "Save". Otherwise the ampersand and the next character are
        ''' replaced by that character in lower case wherever that pair occurs, so "File &amp;Open"
        ''' gives "File open". An empty string, or text without "&amp;", is returned unchanged.
        ''' </summary>
        Public Function RemoveAccelerators(ByVal INPUT_STRING As String) As String

            If INPUT_STRING.StartsWith("&") Then
                Return INPUT_STRING.Replace("&", "")

            ElseIf INPUT_STRING.Contains("&") Then

                Dim index As Integer = INPUT_STRING.IndexOf("&")

                If index = INPUT_STRING.Length - 1 Then
                    Return INPUT_STRING.Replace("&", "")
                End If

                Return INPUT_STRING.Replace(INPUT_STRING.Substring(index, 2), INPUT_STRING.Substring(index + 1, 1).ToLower)
            End If
            Return INPUT_STRING
        End Function

        Public Function ShowInputBox(ByVal frm As Form, ByVal File_Menu_DS As DataSet, ByVal ButtonTEXTDataSet As DataSet, ByVal language As String, ByVal idmessaggio As Short, ByVal Parameters() As String, ByVal DefaultValue As String, ByVal SendKeys_STRING As String, Optional ByRef Check1 As Boolean = False, Optional ByVal TrimInputString As Boolean = False) As String
            ' Follows the same save, force and restore pattern as ShowMessageBoxWithTitle. The
            ' entered text is trimmed, and Check1 is passed through by reference so the caller
            ' sees the checkbox state.
            Dim INTERNO_Auto_Setting As Boolean = IsMessageBoxSuppressed
            IsMessageBoxSuppressed = True

            ShowInputBox = Trim(IxneLor.FormAndControlModule.Gestione_InputBox(MainMenuForm, My.Application.Info.Title, File_Menu_DS, ButtonTEXTDataSet, language, idmessaggio, Parameters, DefaultValue, SendKeys_STRING, Check1, TrimInputString))
            IsMessageBoxSuppressed = INTERNO_Auto_Setting
        End Function


        'opens a communication session/server
        Public Function InitializeCommunication() As Boolean
            'cambio puntatore mouse attesa
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Works only on the first server node: the server is launched first, then the session
            ' is initialised with an empty argument. That Boolean becomes the function result, and
            ' the wait cursor is reset on both the failure and the success path.
            ServerNodes(0).ECTCommObj.LanciaServer()

            InitializeCommunication = ServerNodes(0).ECTCommObj.SCO_InitComunicazione("")

            If InitializeCommunication = False Then
                'cambio puntatore mouse attesa
                System.Windows.Forms.Cursor.Current = Cursors.Default
                Exit Function
            End If

            'cambio puntatore mouse attesa
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Function


        'closes a communication session/server
        Public Sub CloseCommunication(ByVal communicationStarted As Boolean)

            ' Passing False, such as a failed InitializeCommunication result, makes this a no-op.
            If communicationStarted = False Then Exit Sub

            'cambio puntatore mouse attesa
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ServerNodes(0).CloseCommunicationWithTheNode()
            'cambio puntatore mouse attesa
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Sub


#End Region

#Region "Profile loading"

        ''' <summary>
        ''' Builds the file list for a profile and hands it to the compression form in mode 0. The
        ''' list holds maindir.tmp first, then the profile's own files, the resolved files of each
        ''' device that exists, and a workspace folder for each profile entry. Device files that do
        ''' not exist are collected and reported in message 4 unless Silent is set. The stored
        ''' Profile and ProfileExtrafiles paths are passed in, and SaveProfileExtraPaths writes them
        ''' back when the form raises its event.
        ''' </summary>
        Public Sub LoadProfileAndDevices(ByVal ProFileName As String, Optional ByVal USER_DIR_SPECIFIED_PATH As String = "", Optional ByVal Silent As Boolean = False)

            Dim devList As New ListBox
            Dim profileList As New ListBox

            'carica una form list ed una profile list che poi man mano espanderemo con device e codice estratto da questa procedura
            FillDeviceProfileListBoxes(ProFileName, devList, profileList)

            ' The name is upper-cased and cut at its first dot: "demo.usr" gives "DEMO", and
            ' "my.bench.usr" gives "MY". A name without a dot is kept whole.
            Dim ECTTuneFilePath As String = UCase(ProFileName)
            If InStr(ECTTuneFilePath, ".") <> 0 Then
                ECTTuneFilePath = LandaVik.StringModule.LeftSafe(ECTTuneFilePath, InStr(ECTTuneFilePath, ".") - 1)
            End If

            ECTTuneFilePath = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & ECTTuneFilePath & ".USR"

            Dim ProfilePathList As New List(Of String)
            ' Created empty if absent, so the first list entry always names an existing file.
            If Not System.IO.File.Exists(MainDirTempFile) Then Call System.IO.File.WriteAllText(MainDirTempFile, "")

            ProfilePathList.Add(MainDirTempFile)

            Dim datatemp_ As Boolean
            ' Adds the profile's own files to the list and sets datatemp_, which is forwarded
            ' unchanged to CaricaDati below.
            UserProfiles.ProfileManagement.CollectProfileFiles(ECTTuneFilePath, ProfilePathList, datatemp_)


            Dim File_Missing As New List(Of String)
            'carica 1 path in ogni elemento della lista
            Dim i As Integer
            ' Entries are the base names produced by FillDeviceProfileListBoxes, resolved again to
            ' full paths. Each existing path is added once, and each missing one is recorded once.
            For i = 0 To devList.Items.Count - 1
                Dim StrSingolaRiga = devList.Items(i).ToString

                Dim Form_Path_InFullForm_Specific As String = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(StrSingolaRiga))
                If System.IO.File.Exists(Form_Path_InFullForm_Specific) Then
                    If Not ProfilePathList.Contains(Form_Path_InFullForm_Specific) Then ProfilePathList.Add(Form_Path_InFullForm_Specific)
                Else
                    If Not File_Missing.Contains(Form_Path_InFullForm_Specific) Then File_Missing.Add(Form_Path_InFullForm_Specific)
                End If


            Next

            'carica 1 path in ogni elemento della lista
            Dim j As Integer
            ' Workspace folders are added without a duplicate or existence check.
            For j = 0 To profileList.Items.Count - 1
                Dim StrSingolaRiga = profileList.Items(j).ToString

                Dim CartellaExtraFiles As String = LandaVik.Folders.Directory_Workspaces_ECT() & "\" & StrSingolaRiga
                ProfilePathList.Add(CartellaExtraFiles)
            Next

            If File_Missing.Count > 0 Then
                Dim LINES_ARRAY(File_Missing.Count - 1) As String
                File_Missing.CopyTo(LINES_ARRAY)
                ' The missing paths are joined one per line into the single parameter of message
                ' 4.
                If Silent = False Then IxneLor.FormAndControlModule.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, LanguageCode, MsgBoxStyle.OkOnly, 4, New String() {String.Join(Environment.NewLine, LINES_ARRAY)})
            End If

            ' The stored paths for the active profile are read before the form starts, so it sees
            ' the last values saved by SaveProfileExtraPaths.
            Dim ProfilePath As String = DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "Profile", "Path")

            Dim ProfileExtrafilesPath As String = DevicesXmlStore.Carica_SingoloSettaggio(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "ProfileExtrafiles", "Path")

            Dim CompressionFormprogetto As New CompressionP.CompressionForm(MainMenuForm)
            ' The form raises this event with the extra file and folder, and the handler stores
            ' both in the active profile.
            AddHandler CompressionFormprogetto.RegistraPercorsoFileAggiuntivi, AddressOf SaveProfileExtraPaths

            CompressionFormprogetto.CaricaDati(0, LandaVik.Folders.GET_Directory_Data_ECT(""), TelvaVik.MenuItemHelper.MenuData, LanguageCode, ProfilePathList, datatemp_, USER_DIR_SPECIFIED_PATH, ProfilePath, ProfileExtrafilesPath, Silent, False)

            'chiusura del form di zip/unzip all fine del suo operato SILENT
            'per cui qui non si fa altro che chiudere il form lasciando tutto il codice al suo posto
            If Silent = True Then
                'ciò occorre perchè on la visualizziamo mai....ed il close asciuga la RAM
                CType(CompressionFormprogetto, Form).Close()
            End If
        End Sub

        'chiamato da dentro compression form
        Public Sub SaveProfileExtraPaths(ByVal ExtraFile As String, ByVal Extrafolder As String)

            'Save the value into INI or (ALTERNATIVE TO INI FOR WINDOWS 7/VISTA)DBINI variables
            Call DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "Profile", "Path", ExtraFile)
            ' Both values are stored for the current ActiveProfileName under the Profile/Path and
            ' ProfileExtrafiles/Path keys that LoadProfileAndDevices reads back.
            Call DevicesXmlStore.Salva_Settaggi(DeviceManagementService, AlterDeviceMode, ActiveProfileName, "ProfileExtrafiles", "Path", Extrafolder)

        End Sub

#End Region

#Region "Device lists"

        'cerca file usr e estrae path files device e WS associati....metteil tutto in devList e profileList come elemento per lista
        Public Sub FillDeviceProfileListBoxes(ByVal ThisTunePath As String, ByVal ECTDevTunePath As ListBox, ByVal ECTProfTunePath As ListBox)

            'Combo DevicePath
            Dim ECTDevTunePathTemp As New List(Of String)
            Dim ECTProfTunePathTemp As New List(Of String)
            ' Fills two list boxes from one USR path. The device box receives one base name per
            ' distinct device, and the profile box receives the file name of each profile the
            ' scanner finds. Both boxes are cleared first, so repeated calls do not accumulate.
            UserDataScanner.UserDatabaseScanner.GetUserDatabaseFiles(ThisTunePath, ECTDevTunePathTemp, ECTProfTunePathTemp)

            ECTDevTunePath.Items.Clear()
            Dim i As Integer
            For i = 0 To ECTDevTunePathTemp.Count - 1
                'pulisci il path
                Dim File_Name_Path_Name As String = ""
                Dim File_Name_Path_Main As String = ""
                Dim File_Name_Path_Ext As String = ""
                Dim File_Name_Path As String = ECTDevTunePathTemp.Item(i)

                Call LandaVik.FileModule.Split_FileName_Into_Parts(File_Name_Path, File_Name_Path_Name, File_Name_Path_Main, File_Name_Path_Ext)

                ' Empty names and the _NOCHANGE and _NODEVICE markers are skipped. The comparison
                ' is on trimmed, upper-cased text, so any casing of a marker is skipped.
                If Trim(UCase(File_Name_Path_Main)) <> "" And Trim(UCase(File_Name_Path_Main)) <> "_NOCHANGE" And Trim(UCase(File_Name_Path_Main)) <> "_NODEVICE" Then
                    Dim DevName As String = DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(File_Name_Path_Main)

                    DevName = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(DevName).Trim

                    Dim index As Integer = DevicesXmlStore.GetDevice_BaseIndex_FromDeviceIDInAnyForm(DevName)
                    Dim baseName As String
                    ' A known device uses its base name from the store, and an unknown one falls
                    ' back to its file name without the extension, so "C:\x\ABC.frm" gives "ABC".
                    If index >= 0 Then
                        baseName = DevicesXmlStore.GetDevice_BaseName_FromDeviceIndex(index)
                    Else
                        Dim path As String = DevName
                        baseName = System.IO.Path.GetFileNameWithoutExtension(path)
                    End If
                    ' The casing records whether the file exists: upper case for an existing file,
                    ' lower case for a missing one. Items.Contains compares strings exactly, so
                    ' both casings are tested to keep one entry per device.
                    If Not ECTDevTunePath.Items.Contains(baseName.ToUpper) And Not ECTDevTunePath.Items.Contains(baseName.ToLower) Then
                        If System.IO.File.Exists(DevName) Then
                            ECTDevTunePath.Items.Add(baseName.ToUpper)
                        Else
                            ECTDevTunePath.Items.Add(baseName.ToLower)
                        End If
                    End If
                End If
            Next

            'Combo ProfilePath
            Dim ArrayPath As New Collection
            ' Collection indexes start at 1, which is why the loop below runs from 1 to Count.
            Call ProfileScanning.ProfileFileScanner.ScanForProfile(ThisTunePath, ArrayPath)

            ECTProfTunePath.Items.Clear()
            'fill ListBox
            Dim K As Integer
            Dim count As Integer = ArrayPath.Count
            For K = 1 To count
                Dim fileString As String = System.IO.Path.GetFileName(CStr(ArrayPath.Item(K)))
                ECTProfTunePath.Items.Add(fileString)
            Next

        End Sub

#End Region

#Region "Profile import"

        Public Sub ImportXipProfile(ByVal Exportpath As String)

            ' String.Compare with True ignores case, so ".xip" and ".XIP" both match. Any other
            ' extension makes this sub do nothing.
            If String.Compare(System.IO.Path.GetExtension(Exportpath), ".XIP", True) = 0 Then

                Dim ProfilePathListSenzadefault As New List(Of String)

                'si crea il compression form da zero qui e si fa tutto li dentro
                Dim CompressionFormprogetto As New CompressionP.CompressionForm(MainMenuForm)
                AddHandler CompressionFormprogetto.RegistraPercorsoFileAggiuntivi, AddressOf SaveProfileExtraPaths
                ' Mode 2 starts with an empty path list and receives Exportpath as the archive to
                ' read.
                CompressionFormprogetto.CaricaDati(2, LandaVik.Folders.GET_Directory_Data_ECT(""), TelvaVik.MenuItemHelper.MenuData, LanguageCode, ProfilePathListSenzadefault, False, Exportpath)

            End If

        End Sub

        'simple generic method which opens a zipped/unzipped workspace. Its like begin ws
        Public Sub ImportProfileArchive(ByVal FileName As String, Optional ByVal JustToTryToOpenIt As Boolean = False, Optional ByVal Silent As Boolean = False)
            'Alcuni controlli preliminari che sono obbligatoriamente da eseguire, come la distruzione dei processi, vengono eseguiti dal chiamante (WorkSpace menu main menu)

            If String.Compare(System.IO.Path.GetExtension(FileName), ".PDBX", True) = 0 Then

                ' .PDBX goes to ProfileManagement, while .XIP and .ZIP go through the compression
                ' form; any other extension is ignored.
                Call UserProfiles.ProfileManagement.ImportProfile(FileName)

            ElseIf String.Compare(System.IO.Path.GetExtension(FileName), ".XIP", True) = 0 Or String.Compare(System.IO.Path.GetExtension(FileName), ".ZIP", True) = 0 Then

                ' The .XIP and .ZIP path uses mode 1 with an empty path list, forwarding
                ' JustToTryToOpenIt and Silent.
                Dim ProfilePathListSenzadefault As New List(Of String)

                'si crea il compression form da zero qui e si fa tutto li dentro
                Dim CompressionFormprogetto As New CompressionP.CompressionForm(MainMenuForm)
                AddHandler CompressionFormprogetto.RegistraPercorsoFileAggiuntivi, AddressOf SaveProfileExtraPaths
                CompressionFormprogetto.CaricaDati(1, LandaVik.Folders.GET_Directory_Data_ECT(""), TelvaVik.MenuItemHelper.MenuData, LanguageCode, ProfilePathListSenzadefault, False, FileName, , , JustToTryToOpenIt, Silent)
            End If

        End Sub

#End Region

#Region "toolstripmenu WS_T"

        Public Sub OpenVersionHistory()

            ' Index 0 opens the IT history page and every other index opens the EN page. Both
            ' pages sit in the installation's Doc folder and are opened with the "open" verb.
            Select Case HelpLanguageIndex
                Case 0
                    ShellExecuteA(MainMenuForm.Handle.ToInt32, "open", LandaVik.Folders.GET_Directory_Installation_ECT("") + "\Doc\" & "ECT_VersionHistory_IT.html", "", "", 1)
                Case Else
                    ShellExecuteA(MainMenuForm.Handle.ToInt32, "open", LandaVik.Folders.GET_Directory_Installation_ECT("") + "\Doc\" & "ECT_VersionHistory_EN.html", "", "", 1)
            End Select

        End Sub

        ''' <summary>
        ''' Estimates the toolbar's full-text width from a hidden mirror strip and switches its
        ''' buttons to icon-only when that width exceeds the screen's working width, or back to
        ''' image and text when it fits. Example: a Left of 0, three counted items of 100 pixels
        ''' each and a MenuStripEnd of 40 without a border give 0 + 3×(100+4) + 40 = 352. A working
        ''' area 300 pixels wide then switches to icons.
        ''' </summary>
        Public Sub SyncOverflowMenu()

            ' The sum starts at the toolbar's left edge, so a toolbar placed further right reaches
            ' the screen width sooner.
            Dim pippo As Integer = MainMenuForm.MainToolBar.Left

            If OverflowMenuStrip Is Nothing Then OverflowMenuStrip = New MenuStrip With {.Visible = False, .Font = New System.Drawing.Font(MainMenuForm.MainToolBar.Font.FontFamily, MainMenuForm.MainToolBar.Font.Size)}

            Dim i As Integer
            For i = 0 To MainMenuForm.MainToolBar.Items.Count - 1

                Dim NewToolStripMenuItem As ToolStripMenuItem
                ' Mirror items are created only for slots that do not exist yet and are reused
                ' afterwards, so the mirror keeps one item per toolbar index named with the
                ' "_fake" suffix.
                If OverflowMenuStrip.Items.Count < i + 1 Then
                    NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(MainMenuForm.MainToolBar.Items(i).Text, MainMenuForm.MainToolBar.Items(i).Image) With {.Name = (MainMenuForm.MainToolBar.Items(i).Name & "_fake")}
                    OverflowMenuStrip.Items.Add(NewToolStripMenuItem)
                Else
                    NewToolStripMenuItem = CType(OverflowMenuStrip.Items(i), ToolStripMenuItem)
                End If


                ' The font is replaced only when the sizes differ, so mirror widths follow the
                ' toolbar's current font size.
                If Not NewToolStripMenuItem.Font.Size.Equals(MainMenuForm.MainToolBar.Items(i).Font.Size) Then
                    NewToolStripMenuItem.Font = New System.Drawing.Font(MainMenuForm.MainToolBar.Items(i).Font.FontFamily, MainMenuForm.MainToolBar.Items(i).Font.Size)
                End If
            Next

            'Check if MainFormBorderIsVisible = ON
            Dim hasBorder As Boolean = GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", Boolean.FalseString).settingValue = Boolean.TrueString
            ' Each counted item adds its width plus 4 pixels of spacing.
            Dim OffsetDim As Integer = 4


            For i = 0 To OverflowMenuStrip.Items.Count - 1
                If OverflowMenuStrip.Items(i).GetType Is GetType(ToolStripMenuItem) Then

                    If MainMenuForm.MainToolBar.Items(i).Text <> OverflowMenuStrip.Items(i).Text Then
                        OverflowMenuStrip.Items(i).Text = MainMenuForm.MainToolBar.Items(i).Text
                    End If

                    Dim VOCEACORRENTE As ToolStripMenuItem = OverflowMenuStrip.Items(i)

                    ' DbServer_fake never counts. The conditional items count only when their
                    ' state flag is on or, for the calibration item, when any edits are
                    ' registered, and all other items always count.
                    Select Case VOCEACORRENTE.Name
                        Case "DbServer_fake"
                        Case "ASAP3T_fake"
                            If Asap3ButtonState = 1 Then
                                pippo += VOCEACORRENTE.Width
                                pippo += OffsetDim
                            End If
                        Case "deviceT_fake"
                            If DeviceButtonState = 1 Then
                                pippo += VOCEACORRENTE.Width
                                pippo += OffsetDim
                            End If
                        Case "EvteLioT_fake"
                            If OscilloscopeButtonState = 1 Then
                                pippo += VOCEACORRENTE.Width
                                pippo += OffsetDim
                            End If
                        Case "CalibrationsBeingEdited_fake"
                            If CalibrationEditing.CalibrationEditRegistry.Entries.Count > 0 Then
                                pippo += VOCEACORRENTE.Width
                                pippo += OffsetDim
                            End If
                        Case "ECU_LoggerT_fake"
                            If EcuLoggerInstalled = True And EcuLoggerButtonState = 1 Then
                                pippo += VOCEACORRENTE.Width
                                pippo += OffsetDim
                            End If
                        Case "Notifica_fake"
                            If ECCE_Alert = True Then
                                pippo += VOCEACORRENTE.Width
                                pippo += OffsetDim
                            End If
                        Case Else
                            pippo += VOCEACORRENTE.Width
                            pippo += OffsetDim
                    End Select
                End If
            Next

            ' Without a border, the width of MenuStripEnd is added as well.
            If Not hasBorder Then
                pippo += MainMenuForm.MenuStripEnd.Width
            End If

            Dim RETTANGOLO_MonitorPiccolo As Rectangle = Screen.FromControl(MainMenuForm).WorkingArea

            If RETTANGOLO_MonitorPiccolo.Width < pippo Then

                If IsToolbarFullText Then
                    IsToolbarFullText = False

                    MainMenuForm.MainToolBar.ShowItemToolTips = True


                    ' The profile button keeps both its image and its text in either mode, and
                    ' only the other buttons lose their text.
                    MainMenuForm.profilefunctions.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                    MainMenuForm.deviceT.DisplayStyle = ToolStripItemDisplayStyle.Image
                    MainMenuForm.displayT.DisplayStyle = ToolStripItemDisplayStyle.Image
                    MainMenuForm.mapeditorT.DisplayStyle = ToolStripItemDisplayStyle.Image
                    MainMenuForm.ASAP3T.DisplayStyle = ToolStripItemDisplayStyle.Image
                    MainMenuForm.meminterfaceT.DisplayStyle = ToolStripItemDisplayStyle.Image
                    MainMenuForm.ECTChartingToolT.DisplayStyle = ToolStripItemDisplayStyle.Image
                    MainMenuForm.EvteLioT.DisplayStyle = ToolStripItemDisplayStyle.Image

                    MainMenuForm.alignmentT.DisplayStyle = ToolStripItemDisplayStyle.Image

                    MainMenuForm.WorkSpaceT.DisplayStyle = ToolStripItemDisplayStyle.Image

                    MainMenuForm.ToolsT.DisplayStyle = ToolStripItemDisplayStyle.Image

                    MainMenuForm.ECU_LoggerT.DisplayStyle = ToolStripItemDisplayStyle.Image


                End If
            Else

                If IsToolbarFullText = False Then
                    IsToolbarFullText = True

                    MainMenuForm.MainToolBar.ShowItemToolTips = False

                    MainMenuForm.profilefunctions.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                    MainMenuForm.deviceT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    MainMenuForm.displayT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    MainMenuForm.mapeditorT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    MainMenuForm.ASAP3T.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    MainMenuForm.meminterfaceT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    MainMenuForm.ECTChartingToolT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    MainMenuForm.EvteLioT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                    MainMenuForm.alignmentT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                    MainMenuForm.WorkSpaceT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                    MainMenuForm.ToolsT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                    MainMenuForm.ECU_LoggerT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText

                End If
            End If

        End Sub

#End Region

#Region "Utility"

        'cartella vuota dati tmp temporanei
        Public Function GetWorkspaceFilePath() As String

            ' Builds the PelreRen\ECT\Workspace chain under the roaming application-data folder
            ' one level at a time, creating each level that is missing. Every call may therefore
            ' create directories. The result is the file "~" followed by TempFileSuffix inside
            ' Workspace.
            Dim WorPath As String
            WorPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\PelreRen"
            If Not System.IO.Directory.Exists(WorPath) Then
                System.IO.Directory.CreateDirectory(WorPath)
            End If

            Dim WorPath1 As String
            WorPath1 = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\PelreRen\ECT"
            If Not System.IO.Directory.Exists(WorPath1) Then
                System.IO.Directory.CreateDirectory(WorPath1)
            End If

            Dim WorPath2 As String
            WorPath2 = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\PelreRen\ECT\Workspace"
            If Not System.IO.Directory.Exists(WorPath2) Then
                System.IO.Directory.CreateDirectory(WorPath2)
            End If


            GetWorkspaceFilePath = System.IO.Path.Combine(WorPath2, "~" + WorkspaceManagement.WorkspaceManager.TempFileSuffix)

        End Function

        Public Sub ExitWithMessage(ByVal msg As String)
            ' The message is logged, and the ECT32 agent process is killed before the program
            ' ends, because End stops execution at once and runs no further code.
            GallaNor.MessageModule.SendDebugMessage(1, msg)
            GallaNor.ECT32AgentLibrary.KillECT32AgentProcess()

            'End the program immediately with no memory release. Required cause Close non funziona....
            'issue mix between vb.net app and dotnetbar
            End

        End Sub

        'calculate the max-min sizeof the form
        Public Sub GetTopBarBounds(ByVal ThisForm As Form, ByRef FormRect As Rectangle)

            ' The bar spans the full working-area width at its top-left corner. Its height is 2
            ' pixels when AutoHideEnabled is set, or the form's current height otherwise, and
            ' GetFormPlacement uses this height to derive the ceiling.
            Dim MonitorPiccolo As Screen = Screen.FromControl(ThisForm)

            Dim MainMenuWidth As Integer = MonitorPiccolo.WorkingArea.Width

            Dim MainMenuHeight As Integer
            If AutoHideEnabled = True Then
                MainMenuHeight = 2
            Else
                MainMenuHeight = ThisForm.Height
            End If

            'Posizioni e dimensioni predefinite per la finestra del ECTMainMenu
            FormRect.Y = MonitorPiccolo.WorkingArea.Top
            FormRect.X = MonitorPiccolo.WorkingArea.Left
            FormRect.Height = MainMenuHeight
            FormRect.Width = MonitorPiccolo.WorkingArea.Width

        End Sub

        'calculate the max-min sizeof the form
        Public Sub GetTopBarBoundsAtOrigin(ByVal ThisForm As Form, ByRef FormRect As Rectangle)

            ' Same size rule as GetTopBarBounds, but the rectangle is anchored at 0,0 instead of
            ' the working area's corner.
            Dim MonitorPiccolo As Screen = Screen.FromControl(ThisForm)

            Dim MainMenuWidth As Integer = MonitorPiccolo.WorkingArea.Width

            Dim MainMenuHeight As Integer
            If AutoHideEnabled = True Then
                MainMenuHeight = 2
            Else
                MainMenuHeight = ThisForm.Height
            End If

            'Posizioni e dimensioni predefinite per la finestra del ECTMainMenu
            FormRect.Y = 0
            FormRect.X = 0
            FormRect.Height = MainMenuHeight
            FormRect.Width = MonitorPiccolo.WorkingArea.Width

        End Sub


#End Region

    End Module

End Namespace
