' Runs the calibration editor's life cycle from one module of shared state. A startup routine
' builds the datasets, the four calibration slots and the device list, and ends the process when
' no device data is found. A periodic routine, run repeatedly, consumes one-shot flags and
' counters on CalibrationBridge, starts or stops communication, polls the server link and a
' charting window on stopwatch intervals, and drains a queue of pending file commands. Starting
' and stopping communication both show a wait cursor and bracket their work with paired add and
' remove trace operations on loaded TabelType 1 calibrations. Device reloads and changed-memory
' updates disable the main form and MainTime while they run, then restore the saved states.
Imports System.Threading
Imports App.Data
Imports App.MenuLocalization
Imports App.Menus
Imports App.Messages
Imports App.Security
Imports App.State
Imports AppOptions
Imports BpGridLayout
Imports Calibration.Conversion
Imports CalibrationEditor
Imports CalibrationGrid2
Imports CalibrationMessaging
Imports CalibrationTreeView
Imports CalibrationViewHelper
Imports ChartAnimation
Imports DeviceHelpers
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports FocusHelpers
Imports ReportServices
Imports StatusBarUpdates

Namespace CalibrationEditorCore
''' <summary>
''' As a Module, every member here is shared process-wide, and the fields below are Public, so any
''' code in the program can change them between calls to these routines.
''' </summary>
Module CalibrationSession

    ''' <summary>
    ''' Nothing in this module starts it. While it is running and under 1000 ms old,
    ''' RunPeriodicUpdate reapplies a fixed icon on each call, then stops it.
    ''' </summary>
    Public IconBlinkTimer As New Stopwatch
    ''' <summary>
    ''' Polled by WaitWhileBusy. Only another thread setting it to False, or that routine's
    ''' five-second limit, lets the wait return.
    ''' </summary>
    Public IsWaiting As Boolean
    Public AppVersion As New VersionModule.ECTVersion
    Public OpenerFormFound As Boolean
    Public RetryCount As Integer
    Public MaxRetryCount As Integer
    ''' <summary>
    ''' Set to My.Computer.Clock.TickCount, in milliseconds, as the last step of
    ''' LoadCalibrationEditor.
    ''' </summary>
    Public LastTickCount As Double
    Public HostIDEqualToGlobalDeviceId As Boolean
    ''' <summary>
    ''' A new Stopwatch reports zero elapsed until it is started. The online server check in
    ''' RunPeriodicUpdate therefore fires only after some code starts or restarts this timer, and
    ''' the check restarts it each time it fires.
    ''' </summary>
    Public ServerCheckTimer As New Stopwatch
    ''' <summary>
    ''' Minimum gap in milliseconds between server link checks. The test is strictly greater than,
    ''' so with 1000 the earliest check comes just after one second.
    ''' </summary>
    Public ServerCheckIntervalMs As Integer = 1000
    ''' <summary>
    ''' Same pattern for the charting-window poll: it fires once this stopwatch exceeds
    ''' ChartingCheckIntervalMs, then restarts it.
    ''' </summary>
    Public ChartingCheckTimer As New Stopwatch
    Public ChartingCheckIntervalMs As Integer = 250
    ''' <summary>
    ''' When True, the start, stop and status code pushes a descriptive operation onto each loaded
    ''' TabelType 1 calibration's OperationBackground and pops it right after the work, so the text
    ''' is visible only while that work runs.
    ''' </summary>
    Public IsOperationTraceEnabled As Boolean
    ''' <summary>
    ''' Cleared by StopCommunication. RunPeriodicUpdate branches on it to choose between the offline
    ''' refresh and the timed server check, and the Case 10 restart loop ends early once it reads
    ''' True.
    ''' </summary>
    Public IsOnline As Boolean
    ''' <summary>
    ''' Read once at startup to decide whether MainForm.Line is made visible; nothing here hides it
    ''' again.
    ''' </summary>
    Public IsLineItemVisible As Boolean

    ''' <summary>
    ''' Startup sequence. StartupModule.IsLoaded stays True from the start of the run until the
    ''' final step. Order matters: the language index is read before the Calibration objects are
    ''' built, because each constructor receives ApplicationState.LanguageIndex.
    ''' </summary>
    Public Sub LoadCalibrationEditor()
        If IsLineItemVisible Then
            My.Forms.MainForm.Line.Visible = True
        End If
        StartupModule.IsLoaded = True

        ' Cleared so that no calibration database file name survives from an earlier load.
        SettingsLoader.CurrentCalibrationDatabaseFullFileName = ""


        ' Fresh datasets are created before they are handed to the two EvneZa.CaricaFileMenu calls
        ' below. Later localization and message calls read these same two objects.
        StartupModule.SettingsDataSet = New DataSet
        StartupModule.ResourceDataSet = New DataSet
        CalibrationWindowManager.RefreshCount = -1
        ' Must run before the Calibration constructors below, which each take
        ' ApplicationState.LanguageIndex.
        LoadLanguageSetting()


        EvneZa.CaricaFileMenu("DalmeTra", StartupModule.SettingsDataSet)
        EvneZa.CaricaFileMenu("ECTCommon", StartupModule.ResourceDataSet)

        ' ReDim with upper bound 3 gives four slots, indices 0 to 3. Every loop in this module
        ' walks 0 to UBound, so all four slots are visited.
        ReDim ApplicationState.CalibrationEditors(3)

        ReDim ApplicationState.Calibrations(3)
        ' All four slots get separately constructed objects that share the same device stores and
        ' pending name list. Later loops read FormLoaded and BasicCalibrationInfo without null
        ' checks and rely on these objects being present.
        ApplicationState.Calibrations(0) = New TalvaLor.Calibration(ApplicationState.LanguageIndex, Nothing, IsOperationTraceEnabled, StartupModule.DeviceXmlStore, StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, DeviceUtilities.PendingDeviceNames)
        ApplicationState.Calibrations(1) = New TalvaLor.Calibration(ApplicationState.LanguageIndex, Nothing, IsOperationTraceEnabled, StartupModule.DeviceXmlStore, StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, DeviceUtilities.PendingDeviceNames)
        ApplicationState.Calibrations(2) = New TalvaLor.Calibration(ApplicationState.LanguageIndex, Nothing, IsOperationTraceEnabled, StartupModule.DeviceXmlStore, StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, DeviceUtilities.PendingDeviceNames)
        ApplicationState.Calibrations(3) = New TalvaLor.Calibration(ApplicationState.LanguageIndex, Nothing, IsOperationTraceEnabled, StartupModule.DeviceXmlStore, StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, DeviceUtilities.PendingDeviceNames)

        AppVersion.Major = 4
        AppVersion.Minor = 10
        AppVersion.Build = 74
        AppVersion.Revision = 0

        ' The directory prefix comes from a localized tooltip text with every ampersand removed,
        ' so a mnemonic such as "&New" becomes "New". When the lookup yields an empty string, the
        ' literal "New" is used.
        CalibrationManager.DirectoryPrefix = Replace(MenuTextHelper.GetMenuItemText("ToolTip", "NEWCALIBRATION", Nothing), "&", "")
        If CalibrationManager.DirectoryPrefix = "" Then
            CalibrationManager.DirectoryPrefix = "New"
        End If

        CalibrationHelpers.LoadUserName()
        StartupModule.ConfigureApplication()
        StartupModule.ResetRuntimeState()

        ' The device folder is ensured before settings are loaded by the next call.
        CalibrationHelpers.EnsureDeviceFolder()
        StartupModule.LoadSettings()
        FocusUtilities.FocusCustomControl(My.Forms.MainForm)

        ' Localization, menu registration and the status bar all use
        ' ApplicationState.LanguageCode, which LoadLanguageSetting set earlier.
        FormAndControlModule.Carico_lingua_form(StartupModule.SettingsDataSet, ApplicationState.LanguageCode, My.Forms.MainForm, My.Forms.MainForm.Name, False)
        MenuLocalizer.RegisterMainMenuLanguage()
        MenuLocalizer.UpdateMainMenuState()
        StartupModule.UpdateStatusBarUser()
        ' Loads the device list through the shared DeviceXmlStore. Its deviceListDataSet is what
        ' the checks below inspect.
        StartupModule.DeviceTable = StartupModule.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, CalibrationBridge.GetCalibrationWindowName(), False, True, False)
        ' The device list is validated only when no window named TELLARODN_MAINMENU_MSG_MANAGER
        ' exists.
        If LandaVik.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_MAINMENU_MSG_MANAGER") = False Then

            ' Three checks run in order: no dataset at all, then a dataset with no tables, then a
            ' "Devices" table with no rows. The first two show message 12 and the last shows
            ' message 10, and each then terminates the application at once with End.
            If StartupModule.DeviceXmlStore.deviceListDataSet Is Nothing Then
                GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 12, New String() {})
                End
            End If
            If StartupModule.DeviceXmlStore.deviceListDataSet.Tables.Count = 0 Then
                GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 12, New String() {})
                End
            End If
            ' Tables("Devices") is looked up only after the table count is known to be non-zero.
            If StartupModule.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows.Count = 0 Then
                GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 10, New String() {})
                End
            End If
        End If

        LastTickCount = My.Computer.Clock.TickCount
        ' Cleared only after every startup step has run, which marks startup as finished.
        StartupModule.IsLoaded = False

    End Sub

    ''' <summary>
    ''' Starts communication for the session. It shows a wait cursor, calls
    ''' CalibrationHelpers.BeginBulkInit with the given flag, then refreshes the IP status. It does
    ''' not set IsOnline itself; the Case 10 loop in RunPeriodicUpdate calls it repeatedly and stops
    ''' once IsOnline reads True.
    ''' </summary>
    Public Sub SetWaitState(ByVal e As Boolean)


        ' The previous cursor is saved and restored at the end, so a caller keeps its own cursor
        ' afterwards.
        Dim cursor_back As Cursor
        cursor_back = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' The trace text is added before the online status is set and removed after the IP status
        ' update, so it brackets exactly the start-up work.
        If IsOperationTraceEnabled Then
            For x = 0 To UBound(ApplicationState.Calibrations)
                If ApplicationState.Calibrations(x).FormLoaded Then
                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.AddOperation("Starting communication ...")
                    End If
                End If
            Next
        End If
        ' Posts status 2 before initialization begins. The timed check in RunPeriodicUpdate later
        ' posts 1 or 2 depending on the server answer.
        CalibrationWindowManager.UpdateOnlineStatus(2)
        CalibrationHelpers.BeginBulkInit(e)
        StatusBarIpUpdater.UpdateIpStatus()
        If IsOperationTraceEnabled Then
            For x = 0 To UBound(ApplicationState.Calibrations)
                If ApplicationState.Calibrations(x).FormLoaded Then
                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.RemoveLastOperation()
                    End If

                End If
            Next
        End If

        ' Zeroing the command counter means a pending 1, 2 or 10 request in RunPeriodicUpdate
        ' counts as consumed, even when this routine is reached by another path.
        CalibrationBridge.CalibrationCounterThree = 0


        'messo il 9 Marzo 2021 perchè non andava lo stato del record!!!press rec per la calib 1!!!
        My.Forms.MainForm.Line.Enabled = True

        ' Both grid column flags are cleared whenever communication starts; StopCommunication ends
        ' the same way.
        CalibrationGridModule.ColumnFlags(0) = False
        CalibrationGridModule.ColumnFlags(1) = False
        Cursor.Current = cursor_back

    End Sub

    ''' <summary>
    ''' Works in two passes. The first resets form communication only for loaded TabelType 1
    ''' calibrations. The second closes the server connection on every slot that has an ECTCommObj,
    ''' loaded or not. Afterwards IsOnline is False and status 4 is posted, the same value the
    ''' offline branch of RunPeriodicUpdate compares LastOnlineStatus with.
    ''' </summary>
    Public Sub StopCommunication()

        Dim cursor_back As Cursor
        cursor_back = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' FormLoaded is read without a null check, so every slot must already hold a Calibration
        ' object.
        For x = 0 To UBound(ApplicationState.Calibrations)

            If ApplicationState.Calibrations(x).FormLoaded Then
                If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                    CalibrationHelpers.ResetFormCommunication(x)
                End If
            End If
        Next

        For x = 0 To UBound(ApplicationState.Calibrations)
            ' This pass checks for Nothing at both levels, so it also copes with slots that lack a
            ' communication object.
            If ApplicationState.Calibrations(x) IsNot Nothing Then
                If ApplicationState.Calibrations(x).ECTCommObj IsNot Nothing Then
                    If IsOperationTraceEnabled Then
                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.AddOperation("Stop communication")
                    End If
                    ApplicationState.Calibrations(x)?.ECTCommObj?.SCO_ChiudiServerComunicazione()
                    If IsOperationTraceEnabled Then
                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.RemoveLastOperation()
                    End If

                End If
            End If
        Next
        ' Set only after the close calls, so code reacting to IsOnline sees False only once every
        ' connection has been asked to close.
        IsOnline = False
        CalibrationWindowManager.UpdateOnlineStatus(4)
        StatusBarIpUpdater.UpdateIpStatus()

        CalibrationBridge.CalibrationCounterThree = 0
        My.Forms.MainForm.Line.Enabled = True
        CalibrationGridModule.ColumnFlags(0) = False
        CalibrationGridModule.ColumnFlags(1) = False

        Cursor.Current = cursor_back
    End Sub

#Region "IdleTimer"

    ''' <summary>
    ''' Handles one tick of pending work, in this order: icon blink, one-shot flags, the
    ''' CalibrationCounterTwo early exit, layout and option flags, then a Select on
    ''' CalibrationCounterThree. In that Select, 10, 1 and 2 are commands, and every other value
    ''' falls through to the routine online or offline polling, chart updates and the pending file
    ''' queue. Each flag is reset before its action runs, so an action that throws is not repeated
    ''' on the next call.
    ''' </summary>
    Public Sub RunPeriodicUpdate()

        ' Failures while setting the icon are swallowed, so the flag handling below still runs.
        Try
            If My.Forms.MainForm IsNot Nothing Then
                If My.Forms.MainForm.Visible Then

                    If IconBlinkTimer IsNot Nothing Then

                        If IconBlinkTimer.IsRunning Then
                            ' Within the first second the icon is reapplied on every call. Once
                            ' 1000 ms have passed the stopwatch is stopped, IsRunning becomes
                            ' False, and this block is skipped until something restarts the
                            ' stopwatch.
                            If IconBlinkTimer.ElapsedMilliseconds < 1000 Then
                                My.Forms.MainForm.Icon = My.Resources._3dgraph_test
                            Else
                                IconBlinkTimer.Stop()
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try


        If CalibrationBridge.CalibrationFlagTwenty Then
            CalibrationBridge.CalibrationFlagTwenty = False
        End If
        ' Flag five pushes CalibrationBridge.PendingEditData through SyncSessionData once per
        ' setting.
        If CalibrationBridge.CalibrationFlagFive Then
            CalibrationBridge.CalibrationFlagFive = False
            CalibrationBridge.SyncSessionData(CalibrationBridge.PendingEditData)
        End If
        ' While a file dialog is open the flag stays set, so the reload is retried on a later call
        ' instead of being lost.
        If CalibrationBridge.CalibrationFlagFour And (Not CalibrationHelpers.IsFileDialogOpen) Then
            CalibrationBridge.CalibrationFlagFour = False
            ReloadCalibrationsFromDevice()
        End If

        ' At 2, the main menu is notified with 1, the counter moves to 3 so the notice is not
        ' repeated, and the rest of this tick is skipped. Any other value falls through.
        Select Case CalibrationBridge.CalibrationCounterTwo
            Case 2
                CalibrationBridge.NotifyMainMenu(1)
                CalibrationBridge.CalibrationCounterTwo = 3
                Exit Sub
        End Select

        ' Flag ten is consumed only together with flag eleven. If eleven is False, ten stays set
        ' for a later call.
        If CalibrationBridge.CalibrationFlagEleven Then
            CalibrationBridge.CalibrationFlagEleven = False
            If CalibrationBridge.CalibrationFlagTen Then
                CalibrationBridge.CalibrationFlagTen = False
                FormAndControlModule.MaximizeFormWithCeiling(Screen.FromControl(My.Forms.MainForm), My.Forms.MainForm, CalibrationBridge.CalibrationCounterFour)
            End If
        End If
        ' Each of the four alignment flags adjusts the main form against its own counter and is
        ' followed by its own ExportWorkspace call, so two flags set in the same tick export
        ' twice.
        If CalibrationBridge.CalibrationFlagTwelve Then
            CalibrationBridge.CalibrationFlagTwelve = False
            FormAndControlModule.TryTopAlignment(My.Forms.MainForm, CalibrationBridge.CalibrationCounterFive)
            WorkspaceState.ExportWorkspace()
        End If
        If CalibrationBridge.CalibrationFlagThirteen Then
            CalibrationBridge.CalibrationFlagThirteen = False
            FormAndControlModule.TryLeftAlignment(My.Forms.MainForm, CalibrationBridge.CalibrationCounterSix)
            WorkspaceState.ExportWorkspace()
        End If
        If CalibrationBridge.CalibrationFlagFourteen Then
            CalibrationBridge.CalibrationFlagFourteen = False
            FormAndControlModule.TryHeightAlignment(My.Forms.MainForm, CalibrationBridge.CalibrationCounterSeven)
            WorkspaceState.ExportWorkspace()
        End If
        If CalibrationBridge.CalibrationFlagFifteen Then
            CalibrationBridge.CalibrationFlagFifteen = False
            FormAndControlModule.TryWidthAlignment(My.Forms.MainForm, CalibrationBridge.CalibrationCounterEight)
            WorkspaceState.ExportWorkspace()
        End If
        ' Flags sixteen to nineteen all reload editor options first. Sixteen then rebuilds each
        ' loaded slot's strip chart, seventeen resets the object index and reruns the tree
        ' selection code, nineteen runs ApplyF8Logic, and eighteen only reloads.
        If CalibrationBridge.CalibrationFlagSixteen Then
            CalibrationBridge.CalibrationFlagSixteen = False
            StartupModule.LoadEditorOptions()
            For x = 0 To UBound(ApplicationState.Calibrations)
                If ApplicationState.Calibrations(x).FormLoaded Then
                    StripChartHelper.BuildStripChart(x)
                End If
            Next
        End If
        If CalibrationBridge.CalibrationFlagSeventeen Then
            CalibrationBridge.CalibrationFlagSeventeen = False
            StartupModule.LoadEditorOptions()
            For x = 0 To UBound(ApplicationState.Calibrations)
                If ApplicationState.Calibrations(x).FormLoaded Then
                    ' The index is reset before the selection handler runs, so the handler starts
                    ' from object 0.
                    ApplicationState.Calibrations(x).indice_oggetto = 0
                    ApplicationState.CalibrationEditors(x).ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
                End If
            Next
        End If
        If CalibrationBridge.CalibrationFlagEighteen Then
            CalibrationBridge.CalibrationFlagEighteen = False
            StartupModule.LoadEditorOptions()
        End If
        If CalibrationBridge.CalibrationFlagNineteen Then
            CalibrationBridge.CalibrationFlagNineteen = False
            StartupModule.LoadEditorOptions()
            For x = 0 To UBound(ApplicationState.Calibrations)
                If ApplicationState.Calibrations(x).FormLoaded Then
                    ApplicationState.CalibrationEditors(x).ApplyF8Logic(x)
                End If
            Next
        End If

        ' Counter three carries a command: 10 restarts communication, 1 starts it if offline, and
        ' 2 stops it if online. Each case resets the counter to 0 first, so the command runs once.
        Select Case CalibrationBridge.CalibrationCounterThree
            Case 10
                ' Passed to SetSpin_Pronta for each matching slot; its value is not read here
                ' afterwards.
                Dim toolbarChanged As Boolean
                CalibrationBridge.CalibrationCounterThree = 0
                ' User input and MainTime ticks are held off for the whole restart; both are
                ' enabled again at the end of this case.
                My.Forms.MainForm.Enabled = False
                My.Forms.MainForm.MainTime.Enabled = False
                StopCommunication()


                For x = 0 To UBound(ApplicationState.Calibrations)
                    If ApplicationState.Calibrations(x).FormLoaded Then
                        If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                            CalibrationCommands.SetSpin_Pronta(x, toolbarChanged, False)
                        End If
                    End If
                Next

                CalibrationCommands.RefreshLoadedForms()

                ' Makes up to 30 attempts one second apart, blocking the calling thread for as
                ' long as about 30 seconds. Each attempt calls SetWaitState(True), and the loop
                ' ends early as soon as IsOnline reads True afterwards. If it never does, the loop
                ' runs out and the form is re-enabled anyway.
                For x = 1 To 30

                    SetWaitState(True)

                    If IsOnline Then
                        Exit For
                    End If
                    Thread.Sleep(1000)
                Next

                My.Forms.MainForm.Line.Enabled = True
                My.Forms.MainForm.MainTime.Enabled = True

                My.Forms.MainForm.Enabled = True
                My.Forms.MainForm.Refresh()

            ' Start request: communication is started only when not already online. MainTime is
            ' paused around the start and then re-enabled.
            Case 1
                CalibrationBridge.CalibrationCounterThree = 0
                My.Forms.MainForm.MainTime.Enabled = False

                If Not IsOnline Then
                    SetWaitState(False)
                End If

                My.Forms.MainForm.Line.Enabled = True
                My.Forms.MainForm.MainTime.Enabled = True

            ' Stop request: nothing is stopped when already offline, but the line and timer are
            ' re-enabled and the form refreshed either way.
            Case 2
                Dim toolbarChanged As Boolean
                CalibrationBridge.CalibrationCounterThree = 0
                My.Forms.MainForm.MainTime.Enabled = False

                If IsOnline Then
                    StopCommunication()


                    For x = 0 To UBound(ApplicationState.Calibrations)
                        If ApplicationState.Calibrations(x).FormLoaded Then
                            If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                CalibrationCommands.SetSpin_Pronta(x, toolbarChanged, False)
                            End If
                        End If
                    Next

                    CalibrationCommands.RefreshLoadedForms()
                End If

                My.Forms.MainForm.Line.Enabled = True
                My.Forms.MainForm.MainTime.Enabled = True
                My.Forms.MainForm.Refresh()


            ' With no command pending, a language change comes first, then a window state sync.
            ' The routine polling below runs only when neither flag is set, so either flag delays
            ' polling by one call.
            Case Else


                If CalibrationBridge.CalibrationFlagSeven Then
                    CalibrationBridge.CalibrationFlagSeven = False
                    MenuLocalizer.ChangeLanguage(CalibrationBridge.CalibrationCounterOne)

                ElseIf CalibrationBridge.CalibrationFlagEight Then
                    CalibrationBridge.CalibrationFlagEight = False
                    Try
                        ' Applies the requested state only when exactly one side is minimized, for
                        ' example a Normal form asked to minimize, or a minimized form asked to
                        ' restore. A Normal form asked to maximize is left alone, since neither
                        ' state is minimized.
                        If (My.Forms.MainForm.WindowState = FormWindowState.Minimized And LandaVik.ProcessAndWindowModule.NumeroInWindowState(CalibrationBridge.CalibrationShortValue) <> FormWindowState.Minimized) Or (My.Forms.MainForm.WindowState <> FormWindowState.Minimized And LandaVik.ProcessAndWindowModule.NumeroInWindowState(CalibrationBridge.CalibrationShortValue) = FormWindowState.Minimized) Then
                            My.Forms.MainForm.WindowState = LandaVik.ProcessAndWindowModule.NumeroInWindowState(CalibrationBridge.CalibrationShortValue)
                        End If

                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                Else

                    ' Offline: the status 4 update and its trace happen only when LastOnlineStatus
                    ' is not already 4, so repeated calls do not post it again. The static tables
                    ' are refreshed on every call.
                    If Not IsOnline Then 'NON CONNESSO


                        If CalibrationWindowManager.LastOnlineStatus <> 4 Then
                            If IsOperationTraceEnabled Then
                                For x = 0 To UBound(ApplicationState.Calibrations)
                                    If ApplicationState.Calibrations(x).FormLoaded Then
                                        If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                            ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.AddOperation("Communication status set to false because on line parameter is false")
                                        End If
                                    End If
                                Next
                            End If
                            CalibrationWindowManager.UpdateOnlineStatus(4)
                            StatusBarIpUpdater.UpdateIpStatus()
                            If IsOperationTraceEnabled Then
                                For x = 0 To UBound(ApplicationState.Calibrations)
                                    If ApplicationState.Calibrations(x).FormLoaded Then
                                        If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                            ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.RemoveLastOperation()
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        CalibrationWindowManager.RefreshStaticTables()

                    Else 'CONNESSO

                        ' Online: runs at most one server check per interval. A communicating
                        ' form, if one is found, is asked whether it is connected. A False answer
                        ' stops communication and posts 2, and a True answer posts 1. With no
                        ' communicating form (index -1), 1 is posted without asking.
                        If ServerCheckTimer.ElapsedMilliseconds > ServerCheckIntervalMs Then
                            CommonModuleAC.ValutoSeInibireStandBy()
                            Dim idx As Integer = CalibrationHelpers.FindCommunicatingForm()
                            If idx > -1 Then

                                If CalibrationBridge.CalibrationCounterThree <> 10 Then
                                    If Not ApplicationState.Calibrations(idx).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then

                                        StopCommunication()

                                        If IsOperationTraceEnabled Then
                                            For x = 0 To UBound(ApplicationState.Calibrations)
                                                If ApplicationState.Calibrations(x).FormLoaded Then
                                                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.AddOperation("Communication closed due to failed server connection timed check")
                                                    End If
                                                End If
                                            Next
                                        End If

                                        CalibrationWindowManager.UpdateOnlineStatus(2)

                                        If IsOperationTraceEnabled Then
                                            For x = 0 To UBound(ApplicationState.Calibrations)
                                                If ApplicationState.Calibrations(x).FormLoaded Then
                                                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.RemoveLastOperation()
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Else

                                        If IsOperationTraceEnabled Then
                                            For x = 0 To UBound(ApplicationState.Calibrations)
                                                If ApplicationState.Calibrations(x).FormLoaded Then
                                                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.AddOperation("Communication is working")
                                                    End If
                                                End If
                                            Next
                                        End If

                                        CalibrationWindowManager.UpdateOnlineStatus(1)

                                        If IsOperationTraceEnabled Then
                                            For x = 0 To UBound(ApplicationState.Calibrations)
                                                If ApplicationState.Calibrations(x).FormLoaded Then
                                                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                                        ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.RemoveLastOperation()
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Else
                                If IsOperationTraceEnabled Then
                                    For x = 0 To UBound(ApplicationState.Calibrations)
                                        If ApplicationState.Calibrations(x).FormLoaded Then
                                            If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                                ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.AddOperation("Communication is working")
                                            End If
                                        End If
                                    Next
                                End If

                                CalibrationWindowManager.UpdateOnlineStatus(1)

                                If IsOperationTraceEnabled Then
                                    For x = 0 To UBound(ApplicationState.Calibrations)
                                        If ApplicationState.Calibrations(x).FormLoaded Then
                                            If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 1 Then
                                                ApplicationState.Calibrations(x).ECTCommObj.OperationBackground.RemoveLastOperation()
                                            End If
                                        End If
                                    Next
                                End If

                            End If

                            ' Restarted only after a check, so the next check waits a full
                            ' interval from here.
                            ServerCheckTimer.Restart()
                            CalibrationWindowManager.RefreshStaticTables()
                        End If

                        ' MainTime runs every 10 ms while the status is 1 and every 60 ms
                        ' otherwise; the interval is written only when it differs. While the
                        ' status is not 1, the IP status is also refreshed on each call.
                        If CalibrationWindowManager.LastOnlineStatus <> 1 Then
                            If My.Forms.MainForm.MainTime.Interval <> 60 Then
                                My.Forms.MainForm.MainTime.Interval = 60
                            End If
                            StatusBarIpUpdater.UpdateIpStatus()
                        ElseIf CalibrationWindowManager.LastOnlineStatus = 1 Then
                            If My.Forms.MainForm.MainTime.Interval <> 10 Then
                                My.Forms.MainForm.MainTime.Interval = 10
                            End If
                        End If

                    End If

                    ' Chart animation updates are skipped while CalibrationFlagTwo is set.
                    If Not CalibrationBridge.CalibrationFlagTwo Then
                        ChartAnimator.UpdateAnimatedCharts()
                    End If


                    ' At most once per charting interval, IsReadOnly is set from whether a window
                    ' with the given title exists, and dc records whether that changed. For
                    ' example, dc is True when the window has just appeared and IsReadOnly went
                    ' from False to True.
                    If ChartingCheckTimer.ElapsedMilliseconds > ChartingCheckIntervalMs Then
                        Dim backup As Boolean = ApplicationState.IsReadOnly
                        ApplicationState.IsReadOnly = LandaVik.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECT Charting Tool")
                        Dim dc As Boolean = (ApplicationState.IsReadOnly <> backup)

                        ChartingCheckTimer.Restart()
                        For x = 0 To UBound(ApplicationState.Calibrations)
                            ' Only loaded TabelType 0 calibrations are touched. An error in one
                            ' slot is logged and the loop moves on to the next slot.
                            If ApplicationState.Calibrations(x).CalibrazioneCaricata Then
                                Try
                                    If ApplicationState.Calibrations(x).BasicCalibrationInfo.TabelType = 0 Then

                                        ' On a change, each loaded slot clears the shared chart
                                        ' channel values, resets its last grid values to "0" and
                                        ' its found breakpoints to 0, blanks the three value
                                        ' labels and updates its row heights, so readings from
                                        ' before the switch are not shown.
                                        If dc Then
                                            If ApplicationState.Calibrations(x).FormLoaded Then
                                                StartupModule.SharedChartChannel.ClearChartingToolChannelValues(StartupModule.ChartValueGetSet)

                                                ' The found cell is re-highlighted only when the
                                                ' BUTTON20 toolbar item is visible.
                                                If ApplicationState.CalibrationEditors(x).GetToolbarItemVisibility(ApplicationState.CalibrationEditors(x).ToolStripOnLine.Items("BUTTON20")) Then
                                                    CalibrationGridModule.HighlightFoundCell(x, ApplicationState.Calibrations(x).indice_oggetto)
                                                End If

                                                ApplicationState.Calibrations(x).LastDatoX_Grid(1) = "0"
                                                ApplicationState.Calibrations(x).LastDatoX_Grid(2) = "0"
                                                ApplicationState.Calibrations(x).LastBp2_trovato = 0
                                                ApplicationState.Calibrations(x).LastBp1_trovato = 0


                                                ApplicationState.CalibrationEditors(x).GetTooStripItemFromName(ApplicationState.CalibrationEditors(x).ToolStripOnLine, "HorizontalValue").Text = ""
                                                ApplicationState.CalibrationEditors(x).GetTooStripItemFromName(ApplicationState.CalibrationEditors(x).ToolStripOnLine, "VerticalValue").Text = ""
                                                ApplicationState.CalibrationEditors(x).GetTooStripItemFromName(ApplicationState.CalibrationEditors(x).ToolStripOnLine, "RelatedChannelValue").Text = ""

                                                ApplicationState.CalibrationEditors(x).ToolStripOnLine.Refresh()


                                                CalibrationGridModule.UpdateTableRowHeight(x)
                                            End If
                                        End If

                                        ' SetAnimationActive runs twice, first with IsReadOnly and
                                        ' then with the slot's own animation_is_active, so the
                                        ' second value is the one applied last.
                                        CalibrationGridModule.SetAnimationActive(x, ApplicationState.IsReadOnly)
                                        CalibrationGridModule.SetAnimationAvailable(x, ApplicationState.IsReadOnly)
                                        CalibrationGridModule.SetAnimationActive(x, ApplicationState.Calibrations(x).animation_is_active)
                                    End If

                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try

                            End If
                        Next
                    End If


                    ' Pending file commands are handled first in, first out: item 0 is read and
                    ' removed on each pass until the list is empty, with MainTime paused
                    ' meanwhile. Strings that match no case are dropped without effect.
                    If StartupModule.PendingFiles.Count > 0 Then
                        My.Forms.MainForm.MainTime.Enabled = False
                        Dim PendingFileString As String
                        Do
                            PendingFileString = StartupModule.PendingFiles(0)
                            StartupModule.PendingFiles.RemoveAt(0)

                            Select Case PendingFileString
                                ' A clone needs both slot 0 and slot 1 to have objects. The grid
                                ' group and selection lists are cleared even when the transfer is
                                ' skipped.
                                Case "Clone0to1"
                                    CalibrationGridModule.GroupIds.Clear()
                                    CalibrationGridModule.SelectedKeys.Clear()
                                    If ApplicationState.Calibrations(0).num_oggetti > 0 And ApplicationState.Calibrations(1).num_oggetti > 0 Then
                                        ComparisonModule.TransferCalibrationTable(0, 1)
                                    End If
                                Case "Clone1to0"
                                    CalibrationGridModule.GroupIds.Clear()
                                    CalibrationGridModule.SelectedKeys.Clear()
                                    If ApplicationState.Calibrations(0).num_oggetti > 0 And ApplicationState.Calibrations(1).num_oggetti > 0 Then
                                        ComparisonModule.TransferCalibrationTable(1, 0)
                                    End If
                                ' Each save is skipped when its slot has no objects.
                                Case "Save0"
                                    Dim saveResult As Boolean
                                    If ApplicationState.Calibrations(0).num_oggetti > 0 Then
                                        CalibrationGridModule.SaveCalibrationTable(0, ApplicationState.Calibrations(0).file_tabella, True, saveResult)
                                    End If
                                ' The TAB and S19 variants save next to the table file with the
                                ' extension replaced. A table at cal\engine.bin is saved as
                                ' cal\engine.TAB or cal\engine.S19.
                                Case "Save0TAB"
                                    Dim saveResult As Boolean
                                    If ApplicationState.Calibrations(0).num_oggetti > 0 Then
                                        Dim svPathFileApp As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ApplicationState.Calibrations(0).file_tabella), System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(0).file_tabella) & ".TAB")
                                        CalibrationGridModule.SaveCalibrationTable(0, svPathFileApp, True, saveResult)
                                    End If
                                Case "Save0S19"
                                    Dim saveResult As Boolean
                                    If ApplicationState.Calibrations(0).num_oggetti > 0 Then
                                        Dim svPathFileApp As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ApplicationState.Calibrations(0).file_tabella), System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(0).file_tabella) & ".S19")
                                        CalibrationGridModule.SaveCalibrationTable(0, svPathFileApp, True, saveResult)
                                    End If


                                Case "Save1"
                                    Dim saveResult As Boolean
                                    If ApplicationState.Calibrations(1).num_oggetti > 0 Then
                                        CalibrationGridModule.SaveCalibrationTable(1, ApplicationState.Calibrations(1).file_tabella, True, saveResult)
                                    End If
                                Case "Save1TAB"
                                    Dim saveResult As Boolean
                                    If ApplicationState.Calibrations(1).num_oggetti > 0 Then
                                        Dim svPathFileApp As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ApplicationState.Calibrations(1).file_tabella), System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(1).file_tabella) & ".TAB")
                                        CalibrationGridModule.SaveCalibrationTable(1, svPathFileApp, True, saveResult)
                                    End If
                                Case "Save1S19"
                                    Dim saveResult As Boolean
                                    If ApplicationState.Calibrations(1).num_oggetti > 0 Then
                                        Dim svPathFileApp As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ApplicationState.Calibrations(1).file_tabella), System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(1).file_tabella) & ".S19")
                                        CalibrationGridModule.SaveCalibrationTable(1, svPathFileApp, True, saveResult)
                                    End If
                                ' Close only enables EndTimer. Any remaining queued commands are
                                ' still processed in this loop first.
                                Case "Close"
                                    My.Forms.MainForm.EndTimer.Enabled = True
                            End Select
                        Loop Until StartupModule.PendingFiles.Count = 0
                        My.Forms.MainForm.MainTime.Enabled = True
                    End If
                End If

        End Select

    End Sub

#End Region

#Region "ECTFileInfoCode"

    ''' <summary>
    ''' Reads "Default Language" from the client registry settings and falls back to 0 on any
    ''' failure, including a value CShort cannot convert. DefaultLanguageFlag is 1 exactly when the
    ''' index is 0. Str puts a leading space before non-negative numbers, which Trim removes, so
    ''' index 2 gives "L2" and index 0 gives "L0".
    ''' </summary>
    Public Sub LoadLanguageSetting()
        Try
            ApplicationState.LanguageIndex = CShort(RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Default Language", 0))
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            ApplicationState.LanguageIndex = 0
        End Try
        If ApplicationState.LanguageIndex = 0 Then
            ApplicationState.DefaultLanguageFlag = 1
        Else
            ApplicationState.DefaultLanguageFlag = 0
        End If
        ApplicationState.LanguageCode = "L" & Trim(Str(ApplicationState.LanguageIndex))
    End Sub
#End Region

#Region "NewCalibrationSoftware"

    ''' <summary>
    ''' Sets OpenerFormFound to True when any open form is named "Opener". It never sets the field
    ''' back to False, so once found it stays True.
    ''' </summary>
    Public Sub CheckOpenerFormExists()
        For Each fr As Form In Application.OpenForms
            If fr.Name = "Opener" Then
                OpenerFormFound = True
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "MultiDeviceCode"
    ''' <summary>
    ''' Rereads each loaded calibration's device description and reloads its objects only when the
    ''' signature, encryption or password protection differs from what the calibration holds;
    ''' unchanged devices are left alone. The main form, MainTime and cursor are saved, disabled or
    ''' set to waiting, and restored at the end. If no slot is loaded afterwards, a calibration
    ''' editor is opened, and when that returns False the panel layout is applied instead.
    ''' </summary>
    Public Sub ReloadCalibrationsFromDevice()

        CheckOpenerFormExists()
        Dim cursor_back As Cursor
        cursor_back = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Dim formEnabled As Boolean = My.Forms.MainForm.Enabled
        My.Forms.MainForm.Enabled = False
        Dim timerEnabled As Boolean = My.Forms.MainForm.MainTime.Enabled
        My.Forms.MainForm.MainTime.Enabled = False
        Dim loadedCount As Byte

        For x = 0 To UBound(ApplicationState.Calibrations)
            If ApplicationState.Calibrations(x).FormLoaded Then

                ' Each slot gets its own new dataset for the device macro data. The dataset is
                ' disposed after the version check whenever the read succeeds.
                Dim deviceDataSet As New DataSet
                '13 Marzo 2025 inserito perchè prima era nothing!!
                StartupModule.DeviceTable = ApplicationState.Calibrations(x).CalibJalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, CalibrationBridge.GetCalibrationWindowName(), False, True, False)

                Dim DevIdx As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(x).Device_selezionato_fullPathDeviceName)

                Dim multiDeviceFlag As Boolean
                Dim FoundDescr As Boolean = False
                Dim descriptionFlag As Boolean = False
                Dim signatureValue As String = ""
                Dim DatabaseIsEncrypted As Boolean = False
                Dim DatabaseIsPasswordProtected As Boolean = False
                Dim loadResult As Boolean
                If ApplicationState.Calibrations(x).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(x).Device_selezionato_fullPathDeviceName), multiDeviceFlag, FoundDescr, descriptionFlag, signatureValue, Not StartupModule.DeviceAlterFlag, DatabaseIsEncrypted, DatabaseIsPasswordProtected, False, True) Then

                    If CalibrationManager.CheckDatabaseVersion(deviceDataSet, False) Then
                        ' Any one difference is enough: a changed signature, or a switch in
                        ' encryption or password protection, triggers a full object reload and
                        ' view reset, and descriptorName is cleared.
                        If ApplicationState.Calibrations(x).device_della_calibrazione_signatureValue <> signatureValue Or ApplicationState.Calibrations(x).BasicCalibrationInfo.CurrentDatabaseIsEncrypted <> DatabaseIsEncrypted Or ApplicationState.Calibrations(x).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected <> DatabaseIsPasswordProtected Then

                            CalibrationCommands.LoadObjectData(x, loadResult, True)

                            CalibrationManager.ResetCalibrationView(x)
                            ApplicationState.Calibrations(x).descriptorName = ""

                        End If
                    End If
                    deviceDataSet.Dispose()
                End If

            End If

        Next

        CalibrationCommands.AdjustMinimumWidth()

        ' Counts the slots still loaded; a Byte is large enough because there are four slots.
        For x = 0 To UBound(ApplicationState.Calibrations)
            If ApplicationState.Calibrations(x).FormLoaded Then
                loadedCount = CByte(loadedCount + 1)
            End If
        Next

        If loadedCount = 0 Then
            If Not CalibrationManager.OpenCalibrationEditor() Then
                StartupModule.ApplyPanelLayout()
            End If
        End If

        ComparisonModule.RefreshCalibrationMenus(False)
        My.Forms.MainForm.MainTime.Enabled = timerEnabled
        My.Forms.MainForm.Enabled = formEnabled
        Cursor.Current = cursor_back

    End Sub
#End Region

    ''' <summary>
    ''' Applies a memory change reported in CalibrationBridge.PendingEditData to the other open
    ''' calibrations on the same device. It runs only while online and only for a non-zero 1-based
    ''' calibration index. Index 0 means there is nothing to match, and the routine returns before
    ''' the form is disabled.
    ''' </summary>
    Public Sub UpdateChangedCalibrationArea()
        If Not IsOnline Then Exit Sub

        ' The character fields are turned into trimmed strings, and the device name is uppercased
        ' so the match below ignores case.
        Dim deviceName As String = New String(CalibrationBridge.PendingEditData.FullDeviceNameWithMultiIDAndElf)
        deviceName = deviceName.Trim().ToUpper()
        Dim objectGuid As String = New String(CalibrationBridge.PendingEditData.ECTObjectGUID)
        objectGuid = objectGuid.Trim()
        Dim category As Integer = CalibrationBridge.PendingEditData.CalibrationCategory
        Dim extension As String = New String(CalibrationBridge.PendingEditData.CalibrationExtensionWithoutStartingDot)
        Dim calibrationIndex As Integer = CalibrationBridge.PendingEditData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex
        Dim changedStart As ULong = CalibrationBridge.PendingEditData.ChangedMemoryAreaStartAddress
        Dim changedSize As Integer = CalibrationBridge.PendingEditData.ChangedMemoryAreaSize
        If calibrationIndex = 0 Then Exit Sub

        Dim cursor_back As Cursor
        cursor_back = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Dim formEnabled As Boolean = My.Forms.MainForm.Enabled
        My.Forms.MainForm.Enabled = False
        Dim timerEnabled As Boolean = My.Forms.MainForm.MainTime.Enabled
        My.Forms.MainForm.MainTime.Enabled = False

        For calIdx = 0 To UBound(ApplicationState.Calibrations)
            ' A slot matches only when all of these hold: it is loaded with TabelType 1, its
            ' editing GUID differs from the one that made the change, its device file name without
            ' extension equals the device name ignoring case, and it agrees on category, extension
            ' and memory-map index. Extensions are compared without dots or case, so ".cal"
            ' matches "CAL".
            If ApplicationState.Calibrations(calIdx).FormLoaded AndAlso
                ApplicationState.Calibrations(calIdx).BasicCalibrationInfo.TabelType = 1 AndAlso
                ApplicationState.Calibrations(calIdx).CalibrationEditingGUID.Trim() <> objectGuid AndAlso
                StringModule.StringaNonNull(ApplicationState.Calibrations(calIdx).Device_della_calibrazione_fullPathDeviceName) <> "" AndAlso
                System.IO.Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(calIdx).Device_della_calibrazione_fullPathDeviceName).Trim().ToUpper() = deviceName AndAlso
                CInt(ApplicationState.Calibrations(calIdx).Requested_Calibration_Category) = category AndAlso
                ApplicationState.Calibrations(calIdx).descriptorCustomCalibrationExtensionWithStartingDot.Trim().ToUpper().Trim("."c) = extension.Trim().ToUpper() AndAlso
                ApplicationState.Calibrations(calIdx).ProgressiveMemoryMapCalibration1BasedIndex = calibrationIndex Then

                ' Finds the first object whose byte range fully contains the changed area. With a
                ' table base of 0x1000, an object at offset 0x20 that is 16 bytes long spans
                ' 0x1020 to 0x102F. A 4-byte change at 0x1024 ends at 0x1027 and matches; one at
                ' 0x102E ends at 0x1031 and does not. A change that only partly overlaps an object
                ' finds nothing.
                Dim foundIndex As Integer = 0
                For objIdx = 1 To ApplicationState.Calibrations(calIdx).num_oggetti
                    If CULng(ApplicationState.Calibrations(calIdx).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + CType(ApplicationState.Calibrations(calIdx).OGGETTI_ARRAY(objIdx), OggettoDescrittoreClass).byte_inizio.QByte) <= changedStart And
                        CULng(ApplicationState.Calibrations(calIdx).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + CType(ApplicationState.Calibrations(calIdx).OGGETTI_ARRAY(objIdx), OggettoDescrittoreClass).byte_inizio.QByte) + CType(ApplicationState.Calibrations(calIdx).OGGETTI_ARRAY(objIdx), OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1 >= changedStart + changedSize - 1 Then
                        foundIndex = objIdx
                        Exit For
                    End If
                Next

                If foundIndex > 0 Then
                    CType(ApplicationState.Calibrations(calIdx).OGGETTI_ARRAY(foundIndex), OggettoDescrittoreClass).GiaLetto = False
                    Dim committed As Boolean = False
                    ' When the vector flag is set and the changed object is the one currently
                    ' selected, the slot commits instead of rereading. Otherwise the object is
                    ' read again, and on success the tree values and device tree are refreshed.
                    ' The calibration pair is recalculated in both cases.
                    If CalibrationGridModule.IsVectorFlagSet(calIdx) Then
                        Dim currentObject As Integer = ApplicationState.Calibrations(calIdx).indice_oggetto
                        If currentObject = foundIndex Then
                            CalibrationCommands.TryCommitCalibration(calIdx)
                            committed = True
                        End If
                    End If
                    If Not committed Then
                        If CalibrationGridModule.ReadCalibrationObject(calIdx, foundIndex) Then
                            CalibrationTreeBuilder.UpdateNodeValues(calIdx, ApplicationState.CalibrationEditors(calIdx).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
                            ComparisonModule.RefreshDeviceTree(calIdx)
                            ApplicationState.CalibrationEditors(calIdx).ElencoGruppiEOggettiTreeDEV.Refresh()
                        End If
                    End If
                    ComparisonModule.RecalculateCalibrationPair(calIdx, foundIndex)
                End If
            End If
        Next

        My.Forms.MainForm.MainTime.Enabled = timerEnabled
        My.Forms.MainForm.Enabled = formEnabled
        Cursor.Current = cursor_back
    End Sub

    ''' <summary>
    ''' Busy-waits until IsWaiting is False or more than 5000 ms have passed since entry. The loop
    ''' body runs once before IsWaiting is tested, and nothing in the loop yields or pumps messages.
    ''' IsWaiting therefore has to be cleared by another thread; otherwise the wait lasts the full
    ''' five seconds.
    ''' </summary>
    Public Sub WaitWhileBusy()
        Dim startTick As Long = Environment.TickCount
        Do
            If Environment.TickCount - startTick > 5000 Then Exit Sub
        Loop While IsWaiting
    End Sub

End Module
End Namespace
