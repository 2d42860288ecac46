' Runs the application's top-bar main menu, which starts separate tool programs, arranges their
' windows and relays requests between them. MainTimer drives ProcessPendingRequests. That method
' reads one-shot flags on the shared MainMenuStartup and ToolWindowController modules, clears each
' flag it handles and acts on it, so a request is carried out once. Many of those flags are set by
' this form, for example by ToggleMaximize and LoadWorkspaceT_Click. TimerVerificaServer clears
' busy flags ten seconds after their time stamps, which lets held-back workspace imports go ahead.
' Toolbar and menu clicks are turned into numeric codes for RunMenuCommand. Auto-hide compares
' mouse idle time against MinimumMenuWidth, and closing waits for the tool windows before shared
' services are disposed.
Option Compare Text

Imports CalibrationEditing
Imports EcuMainMenuApp
Imports EctToolLauncher
Imports TelvaVik
Imports MenuStartup
Imports ToolWindowManagement
Imports UserProfiles
Imports WorkspaceManagement

Namespace MainMenu
''' <summary>
''' Most cross-process state lives in MainMenuStartup and ToolWindowController; the private fields
''' below hold only this form's layout and mouse-tracking state.
''' </summary>
Friend Class MainMenuForm

    ''' <summary>
    ''' True while HideMenuBar or ShowMenuBar change the border, size or visibility. During that
    ''' time ToggleMaximize, which runs from Resize, does not raise the seven window-state flags, so
    ''' changes made in code are not reported to the tools as user moves.
    ''' </summary>
    Private isAdjustingLayout As Boolean
    ''' <summary>
    ''' Re-entry guard for MainMenuForm_Resize: ToggleMaximize changes WindowState, position and
    ''' width, which raise Resize again while the first call is still running.
    ''' </summary>
    Private isResizing As Boolean = False
    Private isBusy As Boolean = False
    ''' <summary>
    ''' Set to 0 when HideMenuBar collapses the bar and to 1 when ShowMenuBar restores it.
    ''' </summary>
    Private menuBarState As Integer
    ''' <summary>
    ''' Kept up to date by UpdateMouseActivity on each MainTimer tick. When it changes from True to
    ''' False, the auto-hide idle clock in MainMenuStartup.StartupTickCount restarts.
    ''' </summary>
    Private isMouseOverForm As Boolean
    ''' <summary>
    ''' Set by the hover and enter handlers and cleared by the leave handler. While it is True the
    ''' bar is not hidden, even when the pointer is on a dropdown item that lies outside the form's
    ''' bounds.
    ''' </summary>
    Private isMouseOverMenuItem As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Both strips start hidden, and the visible bar is MainToolBar. MenuStripEnd is later
        ' shown by LogFirstLoad, ShowMenuBar or ToolsT_Click, but only when the form border is set
        ' to hidden.
        MainMenuStrip.Visible = False
        MenuStripEnd.Visible = False

    End Sub

    ''' <summary>
    ''' Returns False as soon as any open form has a different Name, so an open modal dialog (About,
    ''' Settings, profile manager) keeps the bar from auto-hiding. With Option Compare Text the Name
    ''' comparison ignores case, and a second form carrying this same Name counts as this form.
    ''' </summary>
    Public Function IsOnlyOpenForm() As Boolean
        Dim retValue As Boolean = True

        For Each frm As Form In Application.OpenForms
            If frm.Name <> Me.Name Then
                retValue = False
                Exit For
            End If
        Next

        Return retValue
    End Function

    Private Sub MainTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MainTimer.Tick

        ' The timer is stopped while requests are processed, so a slow step such as a file copy, a
        ' process start or a modal dialog cannot lead to a nested tick. Finally turns the timer
        ' back on even when a step throws; the exception still leaves this handler.
        MainTimer.Enabled = False

        Try
            ProcessPendingRequests()
        Finally
            MainTimer.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Works in a fixed order: the auto-hide decision, then bring-to-front, layout refresh and
    ''' timeout reset. Next come the four workspace-import launches, each of which ends the tick,
    ''' and then the close request. An Else chain follows in which at most one window-state
    ''' notification is sent per tick. Only when none is pending do the window positioning,
    ''' workspace open, message, calibration-queue and shortcut steps run. Requests that are not
    ''' reached wait for later ticks.
    ''' </summary>
    Private Sub ProcessPendingRequests()

        UpdateMouseActivity()

        ' MinimumMenuWidth is used here as an idle delay in milliseconds; ShowMenuBar sets it to
        ' 400. Example: the pointer leaves at tick 10000. At 10300 the difference is 300, which is
        ' below 400, so ShowMenuBar runs (no effect when already shown). At 10450 HideMenuBar
        ' runs. Because And does not short-circuit, IsOnlyOpenForm is evaluated on every tick.
        If (Not isMouseOverMenuItem) And IsOnlyOpenForm() And (Not isMouseOverForm) And (My.Computer.Clock.TickCount - MainMenuStartup.StartupTickCount >= MainMenuStartup.MinimumMenuWidth) Then
            HideMenuBar()
        Else
            ShowMenuBar()
        End If

        ' One-shot request: this form is passed once to
        ' GallaNor.ProcessAndWindowModule.PortaInPrimoPianoLaWindow, and then the flag is cleared.
        If MainMenuStartup.IsMemoryReadOnly Then
            GallaNor.ProcessAndWindowModule.PortaInPrimoPianoLaWindow(Me)
            MainMenuStartup.IsMemoryReadOnly = False
        End If

        ' The flag is cleared before ToggleMaximize runs, so any Resize or nested work caused by
        ' the toggle cannot see the request again.
        If (ToolWindowController.IsLayoutRefreshRequested) Then
            ToolWindowController.IsLayoutRefreshRequested = False
            ToggleMaximize()
        End If

        ' Any positive CommandTimeoutSeconds is set back to 0 on the next tick.
        If (MainMenuStartup.CommandTimeoutSeconds > 0) Then
            MainMenuStartup.CommandTimeoutSeconds = 0
        End If

        ' The four import blocks share one guard: none of the seven busy flags may be set.
        ' TimerVerificaServer clears each of them 10000 ms after its stamp, so a launch is held
        ' back for at most that long. The request flag is cleared before the directory check, so
        ' the request is dropped if the workspace folder is missing. On success, Exit Sub limits
        ' the form to one launch per tick.
        If (MainMenuStartup.IsCalibrationLocked = False) And (MainMenuStartup.IsDataLoggingEnabled = False) And (MainMenuStartup.IsAutoSaveEnabled = False) And (MainMenuStartup.IsMinimumVoltageActive = False) And (MainMenuStartup.IsMaximumVoltageActive = False) And (MainMenuStartup.IsDeviceConnected = False) And (MainMenuStartup.IsProgrammerBusy = False) And (MainMenuStartup.IsCommServerReady) Then
            MainMenuStartup.IsCommServerReady = False
            Dim sPATH As String = LandaVik.Folders.GetWorkspaceDirectory("")
            If System.IO.Directory.Exists(sPATH) = True Then
                ' Source and destination sit side by side in the workspace folder. For folder
                ' <dir> and suffix <s>, the source is <dir>\~<s> and the destination is
                ' <dir>\~Import_Display.
                Dim nomefileorigine As String = sPATH + "\~" + WorkspaceManager.TempFileSuffix
                Dim nomefiledestinazione As String = IO.Path.Combine(sPATH, "~" + "Import_Display")
                ' If the copy throws, the exception leaves the tick. The request flag is already
                ' False, so the launch is not retried.
                FileCopy(nomefileorigine, nomefiledestinazione)
                ' The tool is started with " /LOADWORKSPACE" followed directly by FreezeRayName,
                ' with no separator between them.
                ToolLauncher.StartDisplays(" /LOADWORKSPACE" + MainMenuStartup.FreezeRayName)
                Exit Sub
            End If
        End If

        ' Same guard, copy and launch as the Display block above, for the calibration editor; the
        ' copy goes to ~Import_CalibrationEditor.
        If (MainMenuStartup.IsCalibrationLocked = False) And (MainMenuStartup.IsDataLoggingEnabled = False) And (MainMenuStartup.IsAutoSaveEnabled = False) And (MainMenuStartup.IsMinimumVoltageActive = False) And (MainMenuStartup.IsMaximumVoltageActive = False) And (MainMenuStartup.IsDeviceConnected = False) And (MainMenuStartup.IsProgrammerBusy = False) And (MainMenuStartup.IsDeviceListLoaded) Then
            MainMenuStartup.IsDeviceListLoaded = False
            Dim sPATH As String = LandaVik.Folders.GetWorkspaceDirectory("")
            If System.IO.Directory.Exists(sPATH) = True Then
                Dim nomefileorigine As String = sPATH + "\~" + WorkspaceManager.TempFileSuffix
                Dim nomefiledestinazione As String = IO.Path.Combine(sPATH, "~" + "Import_CalibrationEditor")
                FileCopy(nomefileorigine, nomefiledestinazione)
                ToolLauncher.StartCalibrationEditor(" /LOADWORKSPACE" + MainMenuStartup.FreezeRayName)
                Exit Sub
            End If
        End If

        ' Same pattern for the memory interface tool. This destination is built by string
        ' concatenation instead of Path.Combine, giving <dir>\~Import_MemoryInterface.
        If (MainMenuStartup.IsCalibrationLocked = False) And (MainMenuStartup.IsDataLoggingEnabled = False) And (MainMenuStartup.IsAutoSaveEnabled = False) And (MainMenuStartup.IsMinimumVoltageActive = False) And (MainMenuStartup.IsMaximumVoltageActive = False) And (MainMenuStartup.IsDeviceConnected = False) And (MainMenuStartup.IsProgrammerBusy = False) And (MainMenuStartup.IsLoggerRunning) Then
            MainMenuStartup.IsLoggerRunning = False
            Dim sPATH As String = LandaVik.Folders.GetWorkspaceDirectory("")
            If System.IO.Directory.Exists(sPATH) = True Then
                Dim nomefileorigine As String = sPATH + "\~" + WorkspaceManager.TempFileSuffix
                Dim nomefiledestinazione As String = sPATH + "\~" + "Import_MemoryInterface"
                FileCopy(nomefileorigine, nomefiledestinazione)
                ToolLauncher.StartMemInterface(" /LOADWORKSPACE" + MainMenuStartup.FreezeRayName)
                Exit Sub
            End If
        End If

        ' Same pattern for the ASAP3 tool, with destination <dir>\~Import_Asap3.
        If (MainMenuStartup.IsCalibrationLocked = False) And (MainMenuStartup.IsDataLoggingEnabled = False) And (MainMenuStartup.IsAutoSaveEnabled = False) And (MainMenuStartup.IsMinimumVoltageActive = False) And (MainMenuStartup.IsMaximumVoltageActive = False) And (MainMenuStartup.IsDeviceConnected = False) And (MainMenuStartup.IsProgrammerBusy = False) And (MainMenuStartup.IsUpdateChecked) Then
            MainMenuStartup.IsUpdateChecked = False
            Dim sPATH As String = LandaVik.Folders.GetWorkspaceDirectory("")
            If System.IO.Directory.Exists(sPATH) = True Then
                Dim nomefileorigine As String = sPATH + "\~" + WorkspaceManager.TempFileSuffix
                Dim nomefiledestinazione As String = sPATH + "\~" + "Import_Asap3"
                FileCopy(nomefileorigine, nomefiledestinazione)
                ToolLauncher.StartAsap3(" /LOADWORKSPACE" + MainMenuStartup.FreezeRayName)
                Exit Sub
            End If
        End If

        ' This flag acts as a close request. It is cleared first, and then Close runs FormClosing,
        ' which can still cancel the close if tool windows do not exit.
        If MainMenuStartup.IsVerboseLogging Then
            MainMenuStartup.IsVerboseLogging = False

            Me.Close()
            Exit Sub
        Else
            ' Each branch of this Else chain handles one flag and skips everything below it for
            ' this tick. The seven flags that ToggleMaximize sets therefore reach
            ' ToolWindowController.SetToolWindowState over seven ticks, in the order 2, 3, 6, 9, 5
            ' and 4, 8, 10. Each call sends the current WindowState after WindowStateInNumero has
            ' converted it.
            If MainMenuStartup.IsDeviceSyncPending Then
                MainMenuStartup.IsDeviceSyncPending = False
                ToolWindowController.SetToolWindowState(2, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
            Else
                If MainMenuStartup.IsUpdateAvailable Then
                    MainMenuStartup.IsUpdateAvailable = False
                    ToolWindowController.SetToolWindowState(3, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                Else
                    If MainMenuStartup.IsLanguageRightToLeft Then
                        MainMenuStartup.IsLanguageRightToLeft = False
                        ToolWindowController.SetToolWindowState(6, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                    Else
                        If MainMenuStartup.IsEditorDirty Then
                            MainMenuStartup.IsEditorDirty = False
                            ToolWindowController.SetToolWindowState(9, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                        Else
                            ' This branch sends two indices in one tick, 5 and then 4, both with
                            ' the same converted window state.
                            If MainMenuStartup.IsLicenseValid Then
                                MainMenuStartup.IsLicenseValid = False
                                ToolWindowController.SetToolWindowState(5, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                                ToolWindowController.SetToolWindowState(4, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                            Else
                                If MainMenuStartup.IsAdminRights Then
                                    MainMenuStartup.IsAdminRights = False
                                    ToolWindowController.SetToolWindowState(8, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                                Else
                                    If MainMenuStartup.IsBatteryPowered Then
                                        MainMenuStartup.IsBatteryPowered = False
                                        ToolWindowController.SetToolWindowState(10, GallaNor.ProcessAndWindowModule.WindowStateInNumero(Me.WindowState))
                                    Else
                                        ' Reached only when none of the seven window-state flags
                                        ' is set. The blocks from here on are independent, so
                                        ' several can run in the same tick. Each Position call
                                        ' receives this form.
                                        If MainMenuStartup.IsUnitMetric Then
                                            MainMenuStartup.IsUnitMetric = False
                                            MainMenuStartup.PositionCalibrationWindow(Me)
                                        End If

                                        ' The display window is positioned only when
                                        ' extern_Display_Is_DPIAWARE is set or this form is on the
                                        ' primary screen. Otherwise IsSimulationMode stays True
                                        ' and is checked again on every tick until that condition
                                        ' holds.
                                        If GallaNor.EvneZa.extern_Display_Is_DPIAWARE Or System.Windows.Forms.Screen.FromControl(Me).Primary Then
                                            If MainMenuStartup.IsSimulationMode Then
                                                MainMenuStartup.IsSimulationMode = False
                                                MainMenuStartup.PositionDisplayWindow(Me)
                                            End If
                                        End If

                                        If MainMenuStartup.IsCompressionEnabled Then
                                            MainMenuStartup.IsCompressionEnabled = False
                                            MainMenuStartup.PositionProgrammerWindow(Me)
                                        End If

                                        If MainMenuStartup.IsDebugOutputOn Then
                                            MainMenuStartup.IsDebugOutputOn = False
                                            MainMenuStartup.PositionAsap3Window(Me)
                                        End If

                                        If MainMenuStartup.IsBackupEnabled Then
                                            MainMenuStartup.IsBackupEnabled = False
                                            MainMenuStartup.PositionDeviceListWindow(Me)
                                            MainMenuStartup.PositionDeviceEditorWindow(Me)
                                        End If

                                        If MainMenuStartup.IsNetworkAvailable Then
                                            MainMenuStartup.IsNetworkAvailable = False
                                            MainMenuStartup.PositionChartingWindow(Me)
                                        End If

                                        If MainMenuStartup.IsPasswordRequired Then
                                            MainMenuStartup.IsPasswordRequired = False
                                            MainMenuStartup.PositionOscilloscopeWindow(Me)
                                        End If

                                        ' The flag is cleared only after OpenWorkspace and
                                        ' RebuildProfileMenu both return. If either throws, or the
                                        ' core managers are not enabled yet, the request stays
                                        ' pending and runs on a later tick.
                                        If MainMenuStartup.IsAutoConnectEnabled Then
                                            If ToolLauncher.AreCoreManagersEnabled() Then
                                                WorkspaceManager.OpenWorkspace()
                                                RebuildProfileMenu()
                                                MainMenuStartup.IsAutoConnectEnabled = False
                                            End If
                                        End If

                                        ' The flag stays set until a window titled
                                        ' TELLARODN_DISPLAY_MSG_MANAGER is found. The
                                        ' store-workspace message is then sent to it once.
                                        If (ToolWindowController.IsToolLaunchPending) Then
                                            Dim hwndMSG As IntPtr
                                            hwndMSG = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
                                            If hwndMSG.ToInt32 > 0 Then
                                                ToolWindowController.IsToolLaunchPending = False
                                                GallaNor.MessageModule.SuperSendMessage(hwndMSG, LandaVik.LorneNex.WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY, 0, 0)
                                            End If
                                        End If

                                        ' The queue is processed first in, first out, one batch
                                        ' per tick. Kind selects the registry call, and a Kind not
                                        ' listed is removed without any action. RemoveAt runs
                                        ' after the call, so a handler that throws leaves its
                                        ' batch at index 0, and the batch is tried again on the
                                        ' next tick.
                                        If CalibrationEditRegistry.ChangeBatches.Count > 0 Then
                                            Select Case CalibrationEditRegistry.ChangeBatches(0).Kind
                                                Case CalibrationEditRegistry.PacketKind.RegisterEdit
                                                    CalibrationEditRegistry.RegisterEdit(CalibrationEditRegistry.ChangeBatches(0).EditData)
                                                Case CalibrationEditRegistry.PacketKind.UnregisterEdit
                                                    CalibrationEditRegistry.UnregisterEdit(CalibrationEditRegistry.ChangeBatches(0).EditData, False)
                                                Case CalibrationEditRegistry.PacketKind.UnregisterEditForced
                                                    CalibrationEditRegistry.UnregisterEdit(CalibrationEditRegistry.ChangeBatches(0).EditData, True)
                                                Case CalibrationEditRegistry.PacketKind.ResetUndoHistory
                                                    CalibrationEditRegistry.ResetUndoHistory(CalibrationEditRegistry.ChangeBatches(0).EditData)
                                                Case CalibrationEditRegistry.PacketKind.RecordEdit
                                                    CalibrationEditRegistry.RecordEdit(CalibrationEditRegistry.ChangeBatches(0).EditData, CalibrationEditRegistry.ChangeBatches(0).GetModifiedBytes())
                                            End Select
                                            CalibrationEditRegistry.ChangeBatches.RemoveAt(0)
                                        End If

                                        ' These two steps run on every tick that gets this far, so
                                        ' Ctrl+Shift+L is noticed only when no window-state
                                        ' notification is pending.
                                        MainMenuStartup.SyncOverflowMenu()
                                        CheckKeyboardShortcut(Me)

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub MainMenuForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' This form is registered as MenuHelper.DeviceStore and the screen-based font scale is set
        ' before any menu text or font is applied. RebuildProfileMenu and ArrangeWindows reuse
        ' MenuHelper.FontScale later.
        MenuHelper.DeviceStore = Me

        MenuHelper.FontScale = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

        IxneLor.FormAndControlModule.SettaFontMenu(Me, True, MenuHelper.FontScale)

        Dim vOState As System.OperatingSystem = System.Environment.OSVersion
        Dim vVersionData As System.Version = vOState.Version

        With vOState

            ' The chart icon depends on the OS: on Win32NT with a major version above 5 it is
            ' Chart3b, and on lower NT versions the badged folder image is used. On other
            ' platforms the icon from the designer stays.
            If .Platform = PlatformID.Win32NT Then
                If vVersionData.Major > 5 Then
                    ECTChartingToolT.Image = My.Resources.Chart3b
                Else
                    ECTChartingToolT.Image = My.Resources.ChartsFolderBadgedELVENO
                End If
            End If

        End With

        MenuHelper.Placeholder()

    End Sub

    ''' <summary>
    ''' Runs the one-time startup layout and settings steps. Between them it sends debug messages
    ''' numbered "first load 1" through "first load 11", so the last number logged shows how far
    ''' startup got.
    ''' </summary>
    Public Sub LogFirstLoad()

        Dim indice As Integer

        indice = 0

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        ' ScaleValue is seeded with the current tick. CheckKeyboardShortcut treats it as the time
        ' of its last poll, so the first shortcut poll happens more than 100 ms after this point.
        MainMenuStartup.ScaleValue = My.Computer.Clock.TickCount

        ' Visible border: column 2 has width 0, column 1 is set to 100, MenuStripEnd is hidden,
        ' the border is FixedSingle and the form takes the toolbar colour. Hidden border:
        ' MenuStripEnd fills a 150-wide column 2 on a borderless navy form. ShowMenuBar and
        ' ToolsT_Click repeat this same block, so all three must be kept in step.
        If MainMenuStartup.MainFormBorderVisible Then
            MenuLayout.ColumnStyles(2).Width = 0
            MenuLayout.ColumnStyles(1).Width = 100

            MenuStripEnd.Visible = False

            Me.FormBorderStyle = FormBorderStyle.FixedSingle

            Me.BackColor = MainToolBar.BackColor
        Else
            MenuStripEnd.Visible = True
            MenuStripEnd.Refresh()
            MenuLayout.ColumnStyles(2).Width = 150

            Me.FormBorderStyle = FormBorderStyle.None

            Me.BackColor = System.Drawing.Color.Navy
        End If

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        ' In auto-hide mode the bar stays above other windows, so the 2-pixel strip left by
        ' HideMenuBar can still be reached by the mouse.
        Me.TopMost = MainMenuStartup.AutoHideEnabled

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)
        LoadMenuTexts()
        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        ToolWindowController.SendNotifyRequestToAll()
        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        ' The current user is loaded before the profile menu is rebuilt.
        ProfileManagement.LoadCurrentUser()
        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        RebuildProfileMenu()
        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)
        ' The general setting "DEVICEEDITORMenu" takes precedence. When it is empty, the "Enabled"
        ' value is read from the active profile's device XML store, and 1 is used if it is absent.
        ' The result is written back to the general settings, so later starts take the Else
        ' branch. Example: empty setting with a stored "0" gives state 0, the button is hidden and
        ' disabled, and 0 is saved.
        Dim SettaggioValore As String = MainMenuStartup.GeneralSettings.GetGeneralSetting("DEVICEEDITORMenu", "").settingValue
        If SettaggioValore = "" Then
            Dim trovato As Boolean = False
            ' Val returns 0 for text that is not numeric, so a value that is found but not a
            ' number hides the device button.
            Dim valoreint As Short = Val(MainMenuStartup.DevicesXmlStore.Carica_SingoloSettaggio(MainMenuStartup.DeviceManagementService, MainMenuStartup.AlterDeviceMode, MainMenuStartup.ActiveProfileName, "DEVICEEDITORMenu", "Enabled", trovato))
            If trovato Then
                MainMenuStartup.DeviceButtonState = valoreint
            Else
                MainMenuStartup.DeviceButtonState = 1
            End If
            MainMenuStartup.GeneralSettings.SetGeneralSetting("DEVICEEDITORMenu", New LandaVik.AppLevelECTSetting(CInt(MainMenuStartup.DeviceButtonState)))
        Else
            ' Convert.ToInt16 throws on a setting that is not numeric, and the exception leaves
            ' LogFirstLoad.
            MainMenuStartup.DeviceButtonState = Convert.ToInt16(SettaggioValore)
        End If

        ' Only state 1 shows and enables the device button; every other value hides and disables
        ' it.
        deviceT.Visible = (MainMenuStartup.DeviceButtonState = 1)
        deviceT.Enabled = (MainMenuStartup.DeviceButtonState = 1)

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        ToolLauncher.UpdateMenuState()

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)

        If GallaNor.BriraLix.GetFreezeRayStatus() Then GallaNor.BriraLix.SetFreezeRayStatus(False)

        indice = indice + 1
        GallaNor.MessageModule.SendDebugMessage(1, "first load " & indice.ToString)
    End Sub

    Private Sub MainMenuForm_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' The timer is stopped first so that no queued request, such as a tool launch, runs while
        ' the form shuts down.
        MainTimer.Enabled = False

        ' Cancel starts from the incoming value and is written back at the end. A cancel set by an
        ' earlier handler therefore survives a successful pass through this one.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim ev As CloseReason = eventArgs.CloseReason

        ' When the setting is missing, its default is True. The workspace is written before the
        ' tools are asked to close, so it reflects the windows that are still open.
        If MainMenuStartup.GeneralSettings.GetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", Boolean.TrueString).settingValue = Boolean.TrueString Then
            WorkspaceManager.WriteWorkspace(MainMenuStartup.GetWorkspaceFilePath())
        End If

        ToolWindowController.CloseToolWindowsWithPrompt(Me)
        Dim result As Boolean
        Dim tempStopw As New Stopwatch
        tempStopw.Start()
        ' Waits in steps of 250 ms for up to 10 s for every tool window to exit. DoEvents keeps
        ' this form processing messages while it waits. Example: a tool that exits after 3 s is
        ' seen after about twelve sleeps, and the loop stops at the next check.
        Do
            System.Windows.Forms.Application.DoEvents()
            result = Not ToolWindowController.IsAnyToolRunning()
            If result Then
                Exit Do
            End If
            System.Threading.Thread.Sleep(250)
        Loop While (tempStopw.ElapsedMilliseconds < 10000)

        tempStopw.Stop()
        ' If tools are still running after 10 s, the close is cancelled and the timer restarted,
        ' leaving the form fully working. The workspace written above stays on disk.
        If Not result Then
            MainTimer.Enabled = True
            Cancel = True
            eventArgs.Cancel = Cancel
            Exit Sub
        End If

        ' The device service dictionaries are cleared only when the service exists, and only after
        ' the tools have exited.
        If MainMenuStartup.DeviceManagementService IsNot Nothing Then
            MainMenuStartup.DeviceManagementService.ClearCommonDeviceSpokDictionary()
            MainMenuStartup.DeviceManagementService.ClearDatasetDictionary()
        End If

        GallaNor.ECT32AgentLibrary.KillECT32AgentProcess()

        eventArgs.Cancel = Cancel

    End Sub

    Private Sub MainMenuForm_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize

        ' ToggleMaximize can change the window state and size, which raises Resize again; the flag
        ' turns those nested calls into no-ops.
        If isResizing Then
            'This prevents recursive calls
        Else

            isResizing = True

            ToggleMaximize()

            isResizing = False
        End If
    End Sub

    ''' <summary>
    ''' Not a plain toggle. A maximized form returns to Normal without raising any flags. A Normal
    ''' form is moved back to the top-bar bounds. A Minimized form is not repositioned. For Normal
    ''' and Minimized, the seven window-state flags are raised unless a layout change made in code
    ''' is in progress, and ProcessPendingRequests forwards them to the tools one per tick.
    ''' </summary>
    Public Sub ToggleMaximize()
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Dim Rect As System.Drawing.Rectangle

            Select Case Me.WindowState
                Case FormWindowState.Normal
                    PositionOnScreen(Rect)
            End Select

            ' Skipped while HideMenuBar or ShowMenuBar change the layout, so hiding or showing the
            ' bar sends no notifications.
            If Not isAdjustingLayout Then
                MainMenuStartup.IsDeviceSyncPending = True
                MainMenuStartup.IsUpdateAvailable = True
                MainMenuStartup.IsLanguageRightToLeft = True
                MainMenuStartup.IsEditorDirty = True

                MainMenuStartup.IsLicenseValid = True
                MainMenuStartup.IsAdminRights = True
                MainMenuStartup.IsBatteryPowered = True
            End If
        End If
    End Sub

    Private Sub MainMenuForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Shared services are torn down after the tools have exited. These first disposals are not
        ' wrapped in Try, so an exception here stops the rest of the teardown.
        MainMenuStartup.WindowMessenger.Dispose()

        CalibrationEditRegistry.ClearAllEntries()

        WorkspaceManager.ResetWorkspaceState()

        ' A temp file that cannot be deleted is logged and left in place; it does not stop the
        ' shutdown.
        If System.IO.File.Exists(MainMenuStartup.MainDirTempFile) Then
            Try
                System.IO.File.Delete(MainMenuStartup.MainDirTempFile)
            Catch ex As Exception

                GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            End Try
        End If

        MenuItemHelper.MenuData.Dispose()
        MenuItemHelper.FallbackMenuData.Dispose()

        For Each MREnt As VallaLin.IxraDex In MainMenuStartup.ServerNodes

            MREnt.Dispose()

        Next MREnt

        MainMenuStartup.DevicesXmlStore.Dispose()
        MainMenuStartup.DeviceScanner.Dispose()

        ' Each step of the remoting teardown has its own Try, so if EndRemoting fails, Dispose and
        ' the clearing of the reference still run.
        Try
            MainMenuStartup.DeviceManagementLauncher.EndRemoting()
        Catch
        End Try
        Try
            MainMenuStartup.DeviceManagementLauncher.Dispose()
        Catch
        End Try
        Try
            MainMenuStartup.DeviceManagementLauncher = Nothing
        Catch
        End Try

        Try
            MainMenuStartup.DeviceManagementService = Nothing
        Catch
        End Try

        Try
            MainMenuStartup.Agent32Launcher.EndRemoting()
        Catch
        End Try
        Try
            MainMenuStartup.Agent32Launcher.Dispose()
        Catch
        End Try
        Try
            MainMenuStartup.Agent32Launcher = Nothing
        Catch
        End Try

        Try
            MainMenuStartup.Agent32Service = Nothing
        Catch
        End Try

        Try
            MainMenuStartup.ChartValueLauncher.EndRemoting()
        Catch
        End Try
        Try
            MainMenuStartup.ChartValueLauncher.Dispose()
        Catch
        End Try

        ' Polls for the display message-manager window to disappear for at most 10 ms of
        ' Environment.TickCount, and then calls ShutdownSystem whether or not the window is gone.
        ' When the window is already absent, the loop ends on its first pass.
        If ToolWindowController.IsMainMenuOpen Then

            Dim hwndMSG As IntPtr
            Dim Start As Long = Environment.TickCount
            Do
                hwndMSG = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
                If hwndMSG.ToInt32 = 0 Then
                    Exit Do
                End If
            Loop While Environment.TickCount - Start < 10
            MenuHelper.ShutdownSystem()

        End If

    End Sub

    ''' <summary>
    ''' Each item's text comes from MenuItemHelper.GetMenuItemWithArgs under the form key
    ''' "MainMenuForm" and the item's own key, so the texts follow the current language. Tooltips
    ''' use the same text with the accelerator markers removed by RemoveAccelerators.
    ''' SyncOverflowMenu runs last so that the overflow menu picks up the new texts.
    ''' </summary>
    Public Sub LoadMenuTexts()

        lineT.Image = My.Resources.sfera_rossa
        lineT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_LINE", Nothing)
        lineT.ToolTipText = MainMenuStartup.RemoveAccelerators(lineT.Text)

        deviceT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DEVICES", Nothing)
        deviceT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DEVICES", Nothing))

        profileT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_PROFILES", Nothing)
        profilefunctions.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_PROFILES", Nothing))

        displayT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DISPLAYS", Nothing)
        displayT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_DISPLAYS", Nothing))

        mapeditorT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CALIBRATIONEDITOR", Nothing)
        mapeditorT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CALIBRATIONEDITOR", Nothing))

        ' The ASAP3 tooltip is a fixed literal and does not change with the language.
        ASAP3T.ToolTipText = "ASAP3"

        meminterfaceT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_MEMORYINTERFACE", Nothing)
        meminterfaceT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_MEMORYINTERFACE", Nothing))

        ECTChartingToolT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CHARTINGTOOL", Nothing)
        ECTChartingToolT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_CHARTINGTOOL", Nothing))

        EvteLioT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_OSCILLOSCOPE", Nothing)
        EvteLioT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_OSCILLOSCOPE", Nothing))

        alignmentT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_ALIGNMENT", Nothing)
        alignmentT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_ALIGNMENT", Nothing))

        alignVertical.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_VERTICAL", Nothing)

        WorkSpaceT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_WORKSPACE", Nothing)
        WorkSpaceT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_WORKSPACE", Nothing))
        LoadWorkspaceT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WORKSPACELOAD", Nothing)
        SaveWorkspaceT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WORKSPACESAVE", Nothing)
        DeleteWorkspaceT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WORKSPACEDELETE", Nothing)

        ' The logger-mode item is hidden every time the texts are loaded.
        ELVENOLoggerModeT.Visible = False

        websiteT.Image = My.Resources.Web_256

        ' This text takes one format argument, passed in a single-element string array.
        websiteT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_WEB", New String() {"Example Motorsport Ltd"})
        Efiwikidoc.Image = My.Resources.info_icon1
        Efiwikidoc.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_EFIWIKIDOC", Nothing)
        ChangeLog.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_CHANGELOG", Nothing)
        ReportIssue.Image = My.Resources.medical_report
        ReportIssue.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_EFIWIKIREPORTISSUE", Nothing)
        collectinfo.Image = My.Resources.lens
        collectinfo.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_EFISENDINFOMAIL", New String() {"Example Motorsport Ltd"})
        ' collectinfo and OpenELVENOInfoFile are hidden on every text load. HelpMenu_Click later sets
        ' OpenELVENOInfoFile.Visible from the files present.
        collectinfo.Visible = False
        OpenELVENOInfoFile.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_OPENEFIINFOFILE", Nothing)
        OpenELVENOInfoFile.Visible = False
        CheckForUpdates.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_CHECKFORUPDATES", Nothing)
        AboutT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_ABOUT", Nothing)
        DisclaimerT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_DISCLAIMERT", Nothing)

        ToolsT.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_TOOLS", Nothing)
        ToolsT.ToolTipText = MainMenuStartup.RemoveAccelerators(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_TOP_TOOLS", Nothing))

        CalibrationsBeingEdited.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "LABEL_CALIBRATIONSBEINGEDITED", Nothing)

        MainMenuStartup.SyncOverflowMenu()

    End Sub

    ''' <summary>
    ''' Toolbar buttons whose names start with "K" carry their command number in the rest of the
    ''' name; because of CompareMethod.Text the prefix may be either case. Example: "K92" gives
    ''' RightSafe(name, 2) = "92", which starts the Displays. Other names are ignored. A remainder
    ''' that is not numeric gives Val = 0, and no command has that number.
    ''' </summary>
    Public Sub HandleToolbarButtonClick(ByVal nome_button As System.Windows.Forms.ToolStripButton)
        Dim nome As String
        nome = nome_button.Name
        If InStr(nome, "K", CompareMethod.Text) = 1 Then
            Dim valore As Integer = Val(LandaVik.StringModule.RightSafe(nome, Len(nome) - 1))

            RunMenuCommand(valore)
        End If
    End Sub

    Private Sub TimerVerificaServer_Tick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles TimerVerificaServer.Tick

        ' After a save, the workspace button gets its normal icon and the menu back colour again,
        ' and the flag is cleared so this runs once.
        If (MainMenuStartup.IsSaveInProgress) Then
            Me.WorkSpaceT.Image = My.Resources.workspace
            WorkSpaceT.BackColor = MainMenuStartup.MenuBackColor
            MainMenuStartup.IsSaveInProgress = False
        End If

        ' Each busy flag has its own tick stamp and expires 10000 ms after it. Example:
        ' IsProgrammerBusy stamped at 50000 is still set at 59000 and cleared at the first check
        ' after 60000, which releases the import guard in ProcessPendingRequests. And evaluates
        ' both operands, which has no side effects here.
        If MainMenuStartup.IsDataLoggingEnabled And (My.Computer.Clock.TickCount - MainMenuStartup.GainValue > 10000) Then
            MainMenuStartup.IsDataLoggingEnabled = False
        End If

        If MainMenuStartup.IsAutoSaveEnabled And (My.Computer.Clock.TickCount - MainMenuStartup.OffsetValue > 10000) Then
            MainMenuStartup.IsAutoSaveEnabled = False
        End If

        If MainMenuStartup.IsMinimumVoltageActive And (My.Computer.Clock.TickCount - MainMenuStartup.MinimumVoltage > 10000) Then
            MainMenuStartup.IsMinimumVoltageActive = False
        End If

        If MainMenuStartup.IsMaximumVoltageActive And (My.Computer.Clock.TickCount - MainMenuStartup.MaximumVoltage > 10000) Then
            MainMenuStartup.IsMaximumVoltageActive = False
        End If

        If MainMenuStartup.IsDeviceConnected And (My.Computer.Clock.TickCount - MainMenuStartup.SamplingRate > 10000) Then
            MainMenuStartup.IsDeviceConnected = False
        End If

        If MainMenuStartup.IsProgrammerBusy And (My.Computer.Clock.TickCount - MainMenuStartup.ProgrammerBusyTick > 10000) Then
            MainMenuStartup.IsProgrammerBusy = False
        End If

        If MainMenuStartup.IsCalibrationLocked And (My.Computer.Clock.TickCount - MainMenuStartup.ThresholdValue > 10000) Then
            MainMenuStartup.IsCalibrationLocked = False
        End If

        ' Runs on every tick of this timer, whatever the flags are.
        MainMenuStartup.SyncProcessWindowStates()

    End Sub

    ''' <summary>
    ''' Polls at most once every 100 ms, measured from ScaleValue. ScaleValue is updated only when a
    ''' poll actually runs. GetAsyncKeyState returns a negative value while a key is held, so
    ''' Ctrl+Shift+L must all be down at the moment of the poll; it then runs command 80, the same
    ''' command as a click on lineT.
    ''' </summary>
    Public Sub CheckKeyboardShortcut(ByRef eventSender As Form)

        If My.Computer.Clock.TickCount - MainMenuStartup.ScaleValue > 100 Then

            If MenuHelper.GetAsyncKeyState(Keys.ShiftKey) < 0 AndAlso MenuHelper.GetAsyncKeyState(Keys.ControlKey) < 0 AndAlso MenuHelper.GetAsyncKeyState(Keys.L) < 0 Then
                RunMenuCommand(80)
            End If

            MainMenuStartup.ScaleValue = My.Computer.Clock.TickCount
        End If

    End Sub

    ''' <summary>
    ''' Opens the profile manager through command 82.
    ''' </summary>
    Private Sub SelectUser_Click(ByVal i As Object, ByVal e As EventArgs)

        RunMenuCommand(82)

    End Sub

    ''' <summary>
    ''' Keeps the first two dropdown items and rebuilds the rest. First, LoadProfileList(True, True)
    ''' counts the profiles and prunes stale ones. Up to 10 recent profiles are then added as direct
    ''' items, but only those whose folder still exists. With more than 10 profiles, a heading
    ''' label, a separator and an all-profiles submenu grouped by initial letter are added as well.
    ''' Example: 8 profiles gives only the recent items, while 25 gives label, recent items,
    ''' separator and the lettered submenu.
    ''' </summary>
    Public Sub RebuildProfileMenu()

        Dim ind As Integer
        ' Runs backwards so that each RemoveAt leaves the indices still to be visited unchanged.
        ' With two or fewer items, nothing is removed.
        For ind = profilefunctions.DropDownItems.Count - 1 To 2 Step -1
            profilefunctions.DropDownItems.RemoveAt(ind)
        Next

        Dim countLast30 As Integer

        countLast30 = LoadProfileList(True, True)

        Dim listaprofili() As LandaVik.ProfileModule.Profiledata
        listaprofili = ProfileManagement.GetRecentProfiles(10)
        If listaprofili.Length > 0 Then
            If countLast30 > 10 Then
                Dim label As New ToolStripLabel()
                label.Text = MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_MRU_PROFILES", Nothing)
                profilefunctions.DropDownItems.Add(label)
            End If

            For i As Integer = 0 To listaprofili.Length - 1
                If MainMenuStartup.DevicesXmlStore.ProfileFolderExists(listaprofili(i).nameP) Then
                    Dim prx As ToolStripItem = profilefunctions.DropDownItems.Add(listaprofili(i).nameP, Nothing)

                    AddHandler prx.Click, AddressOf ProfileItem_Click
                    AddHandler prx.MouseHover, AddressOf OnMenuHover
                    AddHandler prx.MouseEnter, AddressOf OnMenuEnter
                    AddHandler prx.MouseLeave, AddressOf OnMenuLeave
                End If
            Next

        End If

        If countLast30 > 10 Then
            Dim separ As New ToolStripSeparator

            profilefunctions.DropDownItems.Add(separ)

            ' The submenu is stored in MainMenuStartup.ToolsMenuItem, which LoadProfileList(False,
            ' False) then fills. When it is Nothing, the Else branch below, both LoadProfileList
            ' and SelectProfileMenuItem skip all submenu work.
            MainMenuStartup.ToolsMenuItem = CType(profilefunctions.DropDownItems.Add(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_ALL_PROFILES", Nothing)), ToolStripMenuItem)

            LoadProfileList(False, False)
        Else
            MainMenuStartup.ToolsMenuItem = Nothing
        End If

        ' Fonts are applied again last so that the items created above get the current screen
        ' scale.
        IxneLor.FormAndControlModule.SettaFontMenu(Me, False, MenuHelper.FontScale)

    End Sub

    ''' <summary>
    ''' Finds the letter group from the first character of the name, then the item whose text
    ''' matches the name ignoring case, and clears its Image. An empty name makes Substring throw;
    ''' ProfileItem_Click, the caller here, catches that exception. If no group or no item matches,
    ''' nothing changes.
    ''' </summary>
    Public Sub SelectProfileMenuItem(ByVal NomeNazioneTab As String)

        Dim initialLetter As String
        Dim letterMenu As ToolStripMenuItem

        initialLetter = NomeNazioneTab.Substring(0, 1).ToUpper

        letterMenu = Nothing
        If Not (MainMenuStartup.ToolsMenuItem Is Nothing) Then

            For Each item As ToolStripItem In MainMenuStartup.ToolsMenuItem.DropDownItems
                If item.Text = initialLetter Then
                    letterMenu = CType(item, ToolStripMenuItem)
                    Exit For
                End If
            Next

        End If

        If Not (letterMenu Is Nothing) Then
            For Each item As ToolStripItem In letterMenu.DropDownItems
                If item.Text.ToUpper = NomeNazioneTab.ToUpper Then
                    item.Image = Nothing
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the number of profile folders that end up with a .PDBX file, and stores that number
    ''' in ProfileManagement.ProfileVersion. solocontatore = True only counts. CaricaDForm = True
    ''' also hands the folder list to RemoveStaleProfiles. When solocontatore is False and the
    ''' submenu exists, each profile is also added under its letter group.
    ''' </summary>
    Public Function LoadProfileList(ByVal solocontatore As Boolean, ByVal CaricaDForm As Boolean) As Integer

        Dim i As Int16
        Dim profileName As String
        Dim pdbxFile As String = ""

        profileName = ""
        i = 0

        ' From here on a statement that fails is skipped and execution continues at the next
        ' statement, so no error reaches the caller.
        On Error Resume Next

        ' The recent-profile menu is cleared only when this call is filling the submenu.
        If (Not solocontatore) And (Not (MainMenuStartup.ToolsMenuItem Is Nothing)) Then
            ProfileManagement.ClearRecentProfileMenu()
        End If

        Dim sPATH As String
        sPATH = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\"
        Dim profileDirs() As String
        profileDirs = System.IO.Directory.GetDirectories(sPATH)

        ' Sorting the folder paths makes letter groups and their items appear in sorted order.
        System.Array.Sort(profileDirs)

        For x As Integer = 0 To profileDirs.Length - 1
            Dim profileDir As String = profileDirs(x)

            ' Only folders with a .USR extension, in any case, are profiles. Example:
            ' "USER\Track1.usr" gives the name "TRACK1" and expects the file
            ' "USER\Track1.usr\TRACK1.PDBX". EnsureDefaultProfileFile gets one chance to create
            ' that file before it is counted.
            If System.IO.Path.GetExtension(profileDir).ToUpper() = ".USR".ToUpper() Then
                profileName = System.IO.Path.GetFileNameWithoutExtension(profileDir).ToUpper()
                pdbxFile = profileDir & "\" & profileName & ".PDBX"
                Dim eisExists As Boolean
                eisExists = System.IO.File.Exists(pdbxFile)
                If Not eisExists Then
                    ProfileManagement.EnsureDefaultProfileFile(profileDir, profileName)
                    eisExists = System.IO.File.Exists(pdbxFile)
                End If

                If eisExists Then
                    i = i + 1

                    If (Not solocontatore) And (Not (MainMenuStartup.ToolsMenuItem Is Nothing)) Then

                        Dim initialLetter As String
                        initialLetter = profileName.Substring(0, 1).ToUpper
                        Dim letterMenu As ToolStripMenuItem
                        letterMenu = Nothing

                        For Each item As ToolStripItem In MainMenuStartup.ToolsMenuItem.DropDownItems
                            If item.Text = initialLetter Then
                                letterMenu = CType(item, ToolStripMenuItem)
                                Exit For
                            End If
                        Next

                        ' A letter group is created the first time a profile with that initial
                        ' letter is found, and is then reused for later profiles with the same
                        ' letter.
                        If (letterMenu Is Nothing) Then
                            letterMenu = CType(MainMenuStartup.ToolsMenuItem.DropDownItems.Add(initialLetter), ToolStripMenuItem)
                        End If

                        Dim prx As ToolStripItem = letterMenu.DropDownItems.Add(profileName, Nothing)

                        AddHandler prx.Click, AddressOf ProfileItem_Click
                        AddHandler prx.MouseHover, AddressOf OnMenuHover
                        AddHandler prx.MouseEnter, AddressOf OnMenuEnter
                        AddHandler prx.MouseLeave, AddressOf OnMenuLeave

                    End If
                End If

            Else
                ' Entries that are not .USR folders are blanked, so RemoveStaleProfiles receives
                ' blanks for them. .USR folders that still have no .PDBX file keep their paths.
                profileDirs(x) = ""
            End If

        Next

        If CaricaDForm Then
            ProfileManagement.RemoveStaleProfiles(profileDirs)
        End If

        ProfileManagement.ProfileVersion = i

        LoadProfileList = i

    End Function

    Private Sub ProfileItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try

            ' The item text is uppercased to match the names LoadProfileList produces. The menu is
            ' rebuilt before SelectProfileMenuItem runs, so the image is cleared on the newly
            ' created item. Any exception in the sequence is only logged.
            Dim ProfiloNuovo As String = UCase(CType(eventSender, System.Windows.Forms.ToolStripMenuItem).Text)
            ProfileManagement.SelectProfile(ProfiloNuovo)

            ProfileManagement.LoadCurrentUser()

            RebuildProfileMenu()

            SelectProfileMenuItem(ProfiloNuovo)

        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Central dispatcher for menu and toolbar commands; a number with no matching Case does
    ''' nothing. The online help and website commands first check for an internet connection and
    ''' show message 206 when there is none. Help opens one of two pages chosen by
    ''' HelpLanguageIndex: 0 gives the first page, and any other value gives the second.
    ''' </summary>
    Public Sub RunMenuCommand(ByVal valore As Integer)

        Select Case valore

            Case 112

                MainMenuStartup.AboutDialog.ShowDialog(Me)

            Case 121
                If Not GallaNor.InternetConnectionCheck.IsInternetConnected() Then
                    IxneLor.FormAndControlModule.Gestione_MsgBox(Me, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 206, Nothing)
                Else
                    Select Case MainMenuStartup.HelpLanguageIndex

                        Case 0
                            MainMenuStartup.ShellExecuteA(Me.Handle.ToInt32(), "open", "https://support.vendor.example/ect_it.php", "", "", 1)

                        Case Else
                            MainMenuStartup.ShellExecuteA(Me.Handle.ToInt32(), "open", "https://support.vendor.example/ect_en.php", "", "", 1)

                    End Select
                End If

            Case 131

                MainMenuStartup.OpenVersionHistory()

            ' Starts the default mail handler through a mailto target given as the process file
            ' name.
            Case 122
                Dim mailsender As New Process
                mailsender.StartInfo.FileName = "mailto:software@vendor.example?subject=&body="
                mailsender.Start()

            Case 111
                If Not GallaNor.InternetConnectionCheck.IsInternetConnected() Then
                    IxneLor.FormAndControlModule.Gestione_MsgBox(Me, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 206, Nothing)
                Else
                    MainMenuStartup.ShellExecuteA(Me.Handle.ToInt32(), "open", My.Resources.websiteurl, "", "", 1)
                End If

            ' Changing the language stores the index, derives LanguageCode and saves the index in
            ' the registry. The setting is then reloaded, the menu texts applied again and the
            ' profile menu rebuilt. Str(0) returns " 0", which Trim turns into "0", so
            ' LanguageCode becomes "L0"; case 91 gives "L1" the same way.
            Case 90

                MainMenuStartup.HelpLanguageIndex = 0
                MainMenuStartup.LanguageCode = "L" + Trim(Str(MainMenuStartup.HelpLanguageIndex))
                LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("Default Language", MainMenuStartup.HelpLanguageIndex)
                ToolLauncher.LoadLanguageSetting()

                MainMenuStartup.ApplyMenuTexts()
                RebuildProfileMenu()

            Case 91

                MainMenuStartup.HelpLanguageIndex = 1
                MainMenuStartup.LanguageCode = "L" + Trim(Str(MainMenuStartup.HelpLanguageIndex))
                LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("Default Language", MainMenuStartup.HelpLanguageIndex)

                ToolLauncher.LoadLanguageSetting()

                MainMenuStartup.ApplyMenuTexts()
                RebuildProfileMenu()

            Case 81

                Me.Close()

            Case 79
                Me.WindowState = FormWindowState.Minimized
            Case 80

            ' After the modal profile manager closes, the menu, the current user, the process
            ' window states and the menu state are all refreshed, because the dialog may have
            ' changed the profile.
            Case 82

                My.Forms.ProfileManagerForm.ShowDialog(Me)

                RebuildProfileMenu()

                ProfileManagement.LoadCurrentUser()
                MainMenuStartup.SyncProcessWindowStates()

                ToolLauncher.UpdateMenuState()

            Case 87

                ToolLauncher.StartDeviceEditor(MainMenuStartup.FreezeRayName)

            Case 92
                ToolLauncher.StartDisplays(MainMenuStartup.FreezeRayName)

            Case 93
                ToolLauncher.StartCalibrationEditor(MainMenuStartup.FreezeRayName)

            Case 103
                ToolLauncher.StartMemInterface(MainMenuStartup.FreezeRayName)

            Case 108
                ToolLauncher.StartAsap3(MainMenuStartup.FreezeRayName)

            Case 107
                ToolLauncher.StartChartingTool()

            Case 109
                ToolLauncher.StartOscilloscope()

            ' Tiles the tool windows below the bar.
            Case 100
                ArrangeWindows()

        End Select

    End Sub

    Private Sub MainMenuForm_Activated(ByVal e As System.Object, ByVal i As System.EventArgs) Handles Me.Activated

    End Sub

    ''' <summary>
    ''' When the toolbar is visible, the bar stays up and the idle clock restarts as long as any of
    ''' the five listed items reports Visible. Otherwise, with auto-hide on, the panel, toolbar, end
    ''' strip and border are removed. When the toolbar is already hidden, the form is only shrunk to
    ''' 2 pixels. isAdjustingLayout is held True around both changes so the Resize handling raises
    ''' no window-state flags.
    ''' </summary>
    Public Sub HideMenuBar()

        If MainToolBar.Visible Then

            If profileT.Visible Then
                ResetIdleTimer()
            Else
                If LoadWorkspaceT.Visible Then
                    ResetIdleTimer()
                Else

                    If alignVertical.Visible Then
                        ResetIdleTimer()
                    Else

                        If languageT.Visible Then
                            ResetIdleTimer()
                        Else

                            If websiteT.Visible Then
                                ResetIdleTimer()
                            Else

                                If MainMenuStartup.AutoHideEnabled Then

                                    isAdjustingLayout = True

                                    menuBarState = 0

                                    MainMenuPaneL.Visible = False
                                    MainToolBar.Visible = False
                                    MenuStripEnd.Visible = False
                                    Me.FormBorderStyle = FormBorderStyle.None
                                    Me.Refresh()

                                    isAdjustingLayout = False
                                End If

                            End If
                        End If
                    End If
                End If

            End If

        Else

            If MainMenuStartup.AutoHideEnabled Then

                isAdjustingLayout = True

                ' A 2-pixel strip is all that remains. UpdateMouseActivity detects the pointer
                ' over it, and ProcessPendingRequests then calls ShowMenuBar on the next tick.
                If Not Me.Height = 2 Then Me.Height = 2

                isAdjustingLayout = False

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only when the toolbar is hidden. MenuLayout is hidden while the border and column
    ''' widths are set, and shown again once they are final. MinimumMenuWidth is reset to 400, so
    ''' the next auto-hide waits 400 ms of idle time.
    ''' </summary>
    Public Sub ShowMenuBar()

        If Not MainToolBar.Visible Then

            isAdjustingLayout = True

            menuBarState = 1

            MenuLayout.Visible = False

            MainToolBar.Visible = True

            If MainMenuStartup.MainFormBorderVisible Then
                MenuLayout.ColumnStyles(2).Width = 0
                MenuLayout.ColumnStyles(1).Width = 100

                MenuStripEnd.Visible = False

                Me.FormBorderStyle = FormBorderStyle.FixedSingle

                Me.BackColor = MainToolBar.BackColor
            Else
                MenuStripEnd.Visible = True
                MenuStripEnd.Refresh()
                MenuLayout.ColumnStyles(2).Width = 150

                Me.FormBorderStyle = FormBorderStyle.None

                Me.BackColor = System.Drawing.Color.Navy
            End If

            MainMenuPaneL.Visible = True
            MenuLayout.Visible = True

            MainMenuStartup.IsPowerCheckPending = True

            MainMenuStartup.MinimumMenuWidth = 400
            Me.Refresh()

            isAdjustingLayout = False

        End If

    End Sub

    Private Sub ExitItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        RunMenuCommand(81)

    End Sub

    Private Sub ExitButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        RunMenuCommand(81)
    End Sub

    ''' <summary>
    ''' lineT runs command 80, the same command the Ctrl+Shift+L shortcut runs.
    ''' </summary>
    Private Sub lineT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lineT.Click
        RunMenuCommand(80)
    End Sub

    Private Sub HelpOnline_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        RunMenuCommand(85)
    End Sub

    Private Sub deviceT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles deviceT.Click
        RunMenuCommand(87)
    End Sub

    Private Sub profileT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles profileT.Click
        RunMenuCommand(82)
    End Sub

    Private Sub displayT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles displayT.Click
        RunMenuCommand(92)
    End Sub

    Private Sub mapeditorT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mapeditorT.Click
        RunMenuCommand(93)
    End Sub

    Private Sub meminterfaceT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles meminterfaceT.Click
        RunMenuCommand(103)
    End Sub

    Private Sub ECTChartingToolT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ECTChartingToolT.Click
        RunMenuCommand(107)
    End Sub

    Private Sub EvteLioT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EvteLioT.Click
        RunMenuCommand(109)
    End Sub

    Private Sub alignVertical_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles alignVertical.Click
        RunMenuCommand(100)
    End Sub

    Private Sub alignHorizontal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles alignHorizontal.Click
        RunMenuCommand(101)
    End Sub

    Private Sub Language_0_t_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Language_0_t.Click
        RunMenuCommand(90)
    End Sub

    Private Sub Language_1_T_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Language_1_T.Click
        RunMenuCommand(91)
    End Sub

    Private Sub websiteT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles websiteT.Click
        RunMenuCommand(111)

    End Sub

    Private Sub Efiwikidoc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Efiwikidoc.Click
        RunMenuCommand(121)

    End Sub

    Private Sub ReportIssue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReportIssue.Click
        RunMenuCommand(122)
    End Sub

    Private Sub AboutT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AboutT.Click
        RunMenuCommand(112)
    End Sub

    Private Sub Minimize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        RunMenuCommand(79)
    End Sub

    Private Sub Unused_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Tiles up to four tool windows side by side directly under the bar. A tool is counted when
    ''' its message-manager window exists and its ToolWindowController state field is not 1; the
    ''' display tool also needs DPI awareness or the primary screen. Example: form width 1920, bar
    ''' height 60, work area height 1040 and three tools give windows 640 wide and 980 tall, with
    ''' lefts at Left, Left+640 and Left+1280 and tops at Rect.Bottom.
    ''' </summary>
    Public Sub ArrangeWindows()

        Dim AreaRect As System.Drawing.Rectangle
        Dim currentscreen As System.Windows.Forms.Screen
        currentscreen = System.Windows.Forms.Screen.FromControl(Me)

        MenuHelper.FontScale = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

        Dim Rect As System.Drawing.Rectangle
        ' The bar itself is moved back into place first, and Rect gets the bar bounds used for
        ' OrigineY and the height calculation.
        PositionOnScreen(Rect)

        Dim s_incupati As Integer = 0
        Dim MsgMan_DisplayHwnd As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
        Dim MsgMan_CalibEdHwnd As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        Dim MsgMan_ProgrammerHwnd As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        Dim MsgMan_ASAP3Hwnd As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")

        If GallaNor.EvneZa.extern_Display_Is_DPIAWARE Or System.Windows.Forms.Screen.FromControl(Me).Primary Then
            If (MsgMan_DisplayHwnd.ToInt32 <> 0) And (Not (ToolWindowController.ToolStartDelay = 1)) Then s_incupati = s_incupati + 1
        End If
        If (MsgMan_CalibEdHwnd.ToInt32 <> 0) And (Not (ToolWindowController.MaxWaitSeconds = 1)) Then s_incupati = s_incupati + 1
        If (MsgMan_ProgrammerHwnd.ToInt32 <> 0) And (Not (ToolWindowController.ProgrammerWindowState = 1)) Then s_incupati = s_incupati + 1
        If (MsgMan_ASAP3Hwnd.ToInt32 <> 0) And (Not (ToolWindowController.ToolWindowIndex = 1)) Then s_incupati = s_incupati + 1

        ' With no tool to place, the method returns before reading the screen's work area.
        If s_incupati = 0 Then Exit Sub

        IxneLor.FormAndControlModule.AreaUtile(currentscreen, AreaRect)
        Dim Newtop As Integer = AreaRect.Height - Rect.Height
        ' CInt rounds the quotient to the nearest whole number, with halves going to the even
        ' number. Example: width 1000 with three tools gives 333, so the three tiles cover 999
        ' pixels.
        Dim Width As Integer = CInt(Me.Width / s_incupati)
        Dim OrigineX As Integer = Me.Left
        Dim OrigineY As Integer = Rect.Bottom

        Dim thispos As Point
        Dim thissize As Point

        If GallaNor.EvneZa.extern_Display_Is_DPIAWARE Or System.Windows.Forms.Screen.FromControl(Me).Primary Then
            If (MsgMan_DisplayHwnd.ToInt32 <> 0) And (Not (ToolWindowController.ToolStartDelay = 1)) Then

                thispos.X = OrigineX
                thispos.Y = OrigineY

                thissize.X = Width
                thissize.Y = Newtop
                ' Only the display tool also receives the screen scale, as a percentage: a
                ' FontScale of 1.25 is sent as 125.
                GallaNor.MessageModule.SuperSendMessage(MsgMan_DisplayHwnd, LandaVik.LorneNex.WM_ECTDN_TARGET_SCREEN_SCALE, CInt(MenuHelper.FontScale * 100), 0)
                GallaNor.MessageModule.SuperSendMessage(MsgMan_DisplayHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, thispos.Y, 0)
                GallaNor.MessageModule.SuperSendMessage(MsgMan_DisplayHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_LEFT, thispos.X, 0)
                GallaNor.MessageModule.SuperSendMessage(MsgMan_DisplayHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, thissize.Y, 0)
                GallaNor.MessageModule.SuperSendMessage(MsgMan_DisplayHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_WIDTH, thissize.X, 0)

                OrigineX = OrigineX + Width

            End If
        End If

        If (MsgMan_CalibEdHwnd.ToInt32 <> 0) And (Not (ToolWindowController.MaxWaitSeconds = 1)) Then
            GallaNor.MessageModule.SuperSendMessage(MsgMan_CalibEdHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, OrigineY, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_CalibEdHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_LEFT, OrigineX, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_CalibEdHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, Newtop, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_CalibEdHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_WIDTH, Width, 0)

            OrigineX = OrigineX + Width
        End If

        If (MsgMan_ProgrammerHwnd.ToInt32 <> 0) And (Not (ToolWindowController.ProgrammerWindowState = 1)) Then
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ProgrammerHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, OrigineY, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ProgrammerHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_LEFT, OrigineX, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ProgrammerHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, Newtop, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ProgrammerHwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_WIDTH, Width, 0)

            OrigineX = OrigineX + Width
        End If

        If (MsgMan_ASAP3Hwnd.ToInt32 <> 0) And (Not (ToolWindowController.ToolWindowIndex = 1)) Then
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ASAP3Hwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_TOP, OrigineY, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ASAP3Hwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_LEFT, OrigineX, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ASAP3Hwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_HEIGHT, Newtop, 0)
            GallaNor.MessageModule.SuperSendMessage(MsgMan_ASAP3Hwnd, LandaVik.LorneNex.WM_ECTDN_ALIGN_WIDTH, Width, 0)

            OrigineX = OrigineX + Width
        End If

    End Sub

    ''' <summary>
    ''' Moves the form to the top-bar bounds that MainMenuStartup.GetTopBarBounds returns and takes
    ''' its width from them, leaving the height as it is. Rect is ByRef, so callers can use the
    ''' bounds afterwards.
    ''' </summary>
    Public Sub PositionOnScreen(ByRef Rect As Rectangle)
        MainMenuStartup.GetTopBarBounds(Me, Rect)

        Me.Top = Rect.Top
        Me.Left = Rect.Left

        Me.Width = Rect.Width

    End Sub

    Private Sub ComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim theid As String

        theid = CType(eventSender, System.Windows.Forms.ToolStripComboBox).SelectedItem.ToString

    End Sub

    ''' <summary>
    ''' Manufacturer opens the About dialog, the same command as AboutT.
    ''' </summary>
    Private Sub Manufacturer_Click(ByVal i As Object, ByVal e As EventArgs) Handles Manufacturer.Click

        RunMenuCommand(112)

    End Sub

    ''' <summary>
    ''' The workspace is not opened here. Setting IsAutoConnectEnabled hands the request to
    ''' ProcessPendingRequests, which opens it once AreCoreManagersEnabled returns True. Calibration
    ''' windows are closed first only while the core managers are not yet enabled.
    ''' </summary>
    Private Sub LoadWorkspaceT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LoadWorkspaceT.Click

        If Not CanEditWorkspace() Then
            Exit Sub
        Else

            If Not ToolLauncher.AreCoreManagersEnabled() Then
                ToolWindowController.CloseCalibrationWindows()
            End If

            MainMenuStartup.IsAutoConnectEnabled = True

        End If

    End Sub

    Private Sub SaveWorkspaceT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveWorkspaceT.Click

        If Not CanEditWorkspace() Then
            Exit Sub
        Else

            WorkspaceManager.SaveWorkspace()

        End If

    End Sub

    Private Sub CheckForUpdates_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CheckForUpdates.Click

        ' IsProfileImportPending is True only while StartUpdateDownloader runs, and False again
        ' once it returns.
        MainMenuStartup.IsProfileImportPending = True

        StartUpdateDownloader()

        MainMenuStartup.IsProfileImportPending = False

    End Sub

    ''' <summary>
    ''' Resolves a proxy and starts the first "*Downloader.EXE" found in the installation's Bin
    ''' folder with quoted arguments. Those arguments are this executable's path, the
    ''' WindowMessenger handle, the setup parameters, the proxy host and the proxy port. With the
    ''' proxy disabled, the host is "" and the port "0". Example: port 8080 becomes " 8080" through
    ''' Str and "8080" after Trim.
    ''' </summary>
    Public Sub StartUpdateDownloader()
        Dim proxyhost As String = ""
        Dim proxyPort As Integer = 0
        Dim proxyResult As Boolean

        Try
            ' Manual mode uses the stored URI and port; otherwise host and port come from the
            ' system proxy lookup. Any exception, including a stored port that is not numeric,
            ' falls back to no proxy.
            Dim proxyoption As String = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_Enabled", False).settingValue
            If proxyoption = Boolean.TrueString Then
                Dim usemanualPROXY As Boolean = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_Manual", False).settingValue = Boolean.TrueString
                If usemanualPROXY Then
                    proxyhost = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYURI", "").settingValue
                    proxyPort = MainMenuStartup.GeneralSettings.GetGeneralSetting("PROXY_HTTPPROXYPort", 0).settingValue
                Else
                    proxyhost = (GallaNor.NetworkModule.GetProxyServerName("http://www.microsoft.com", proxyResult))
                    proxyPort = (GallaNor.NetworkModule.GetProxyServerPort("http://www.microsoft.com", proxyResult))
                End If

            End If

        Catch ex As Exception
            proxyhost = ""
            proxyPort = 0
        End Try

        Dim programdata() As String = System.IO.Directory.GetFiles(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\Bin", "*Downloader.EXE")
        ' Directory.GetFiles does not guarantee any order, so when several downloaders match,
        ' which one runs is not fixed.
        If programdata.Length > 0 Then
            Dim EXENAme As String = programdata(0)

            If (System.IO.File.Exists(EXENAme)) Then

                Dim parametri As String = "-compare" & LandaVik.StringModule.Virgolette() & Application.ExecutablePath & LandaVik.StringModule.Virgolette() & " -callingApplicationWindowHandle" & LandaVik.StringModule.Virgolette() & CStr(CInt(MainMenuStartup.WindowMessenger.Handle)).Trim() & LandaVik.StringModule.Virgolette() & " -setupParameters" & LandaVik.StringModule.Virgolette() & "/START=Yes" & LandaVik.StringModule.Virgolette() & " -HTTPProxyServer" & LandaVik.StringModule.Virgolette() & proxyhost & LandaVik.StringModule.Virgolette() & " -HTTPProxyPort" & LandaVik.StringModule.Virgolette() & Trim(Str(proxyPort)) & LandaVik.StringModule.Virgolette()

                GallaNor.ProcessAndWindowModule.ExecProcess(EXENAme, parametri, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' After the modal settings dialog, the profile menu is rebuilt. AutoHide (with TopMost) and
    ''' the border layout are applied only when their stored value differs from the current one. The
    ''' border block repeats the one in LogFirstLoad and ShowMenuBar.
    ''' </summary>
    Private Sub ToolsT_Click(ByVal i As Object, ByVal e As EventArgs) Handles ToolsT.Click

        My.Forms.Settings.ShowDialog(Me)

        RebuildProfileMenu()

        Dim newvalueB As Boolean = MainMenuStartup.GeneralSettings.GetGeneralSetting("AutoHide", Boolean.FalseString).settingValue = Boolean.TrueString
        If (MainMenuStartup.AutoHideEnabled) <> newvalueB Then
            MainMenuStartup.AutoHideEnabled = newvalueB
            Me.TopMost = MainMenuStartup.AutoHideEnabled
        End If

        Dim newvalueC As Boolean = MainMenuStartup.GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", Boolean.FalseString).settingValue = Boolean.TrueString
        If (MainMenuStartup.MainFormBorderVisible) <> newvalueC Then
            MainMenuStartup.MainFormBorderVisible = newvalueC
            If MainMenuStartup.MainFormBorderVisible Then
                MenuLayout.ColumnStyles(2).Width = 0
                MenuLayout.ColumnStyles(1).Width = 100

                MenuStripEnd.Visible = False

                Me.FormBorderStyle = FormBorderStyle.FixedSingle

                Me.BackColor = MainToolBar.BackColor
            Else
                MenuStripEnd.Visible = True
                MenuStripEnd.Refresh()
                MenuLayout.ColumnStyles(2).Width = 150

                Me.FormBorderStyle = FormBorderStyle.None

                Me.BackColor = System.Drawing.Color.Navy
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True in every case, so the workspace items stay enabled and their handlers always go
    ''' ahead.
    ''' </summary>
    Public Function CanEditWorkspace() As Boolean

        Return True

    End Function

    Private Sub DeleteWorkspaceT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeleteWorkspaceT.Click

        If Not CanEditWorkspace() Then Exit Sub

        DeleteWorkspaceFile()

    End Sub

    ''' <summary>
    ''' Lists the *.XML files in the workspace folder in a single-choice dialog without a Cancel
    ''' button, and asks for Yes or No (default No) before deleting the chosen file. Closing the
    ''' list without a selection leaves Nomefile empty, and the method exits. If the workspace
    ''' folder is missing, nothing is shown.
    ''' </summary>
    Public Sub DeleteWorkspaceFile()

        Dim sDBNamePath As String = ""
        Dim sDB1FileName As String = ""
        Dim pathnome_File As String
        Dim Nomefile As String = ""

        Dim result As Integer
        pathnome_File = ""

        Dim strCaption As String = MenuItemHelper.GetOpenFileMenuItem("DELETE_EWS_TITLE", "STANDARD_OPEN")

        Dim sPATH As String
        sPATH = LandaVik.Folders.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(sPATH) Then Exit Sub

        Dim estensione As String
        ' Removing the dot from ".XML" leaves "XML", so the pattern below is "*.XML".
        estensione = Replace(".XML", ".", "", 1, -1, CompareMethod.Text)

        Dim di As New System.IO.DirectoryInfo(sPATH)
        Dim aryFi As System.IO.FileInfo() = di.GetFiles("*." & estensione)

        Dim L_criteri_selezione As New IxneLor.FrmListaStringhePlain
        IxneLor.FormAndControlModule.Carico_lingua_form(MenuItemHelper.MenuData, MainMenuStartup.LanguageCode, L_criteri_selezione, "frmListaStringhePlain", False)
        L_criteri_selezione.Text = MainMenuStartup.GetMenuText("CmdOpenFile", "DELETE_EWS_TITLE", Nothing)

        L_criteri_selezione.SetCustomOkButtonText(MainMenuStartup.GetMenuText("frmListaStringhePlain", "Select", Nothing))
        L_criteri_selezione.My_CancelVisibility = False

        L_criteri_selezione.My_MultiSelectFlag = False
        L_criteri_selezione.My_RecordsCount = 0
        L_criteri_selezione.My_Record = Nothing
        L_criteri_selezione.My_List = New System.Data.DataTable
        L_criteri_selezione.My_Rowfilter = ""
        L_criteri_selezione.My_List.Columns.Clear()
        L_criteri_selezione.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("File", 10, Nothing))

        Dim row1 As DataRow
        For i As Integer = 0 To UBound(aryFi)
            row1 = L_criteri_selezione.My_List.NewRow()
            row1("File") = aryFi(i).Name

            L_criteri_selezione.My_List.Rows.Add(row1)
        Next
        L_criteri_selezione.My_ColumnNameToSort = "File"

        ' A 1-by-2 array with one row: the column name and its shown caption are both "File".
        L_criteri_selezione.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
        L_criteri_selezione.My_ColumnNamesToShowInTheVariableList(0, 0) = "File"
        L_criteri_selezione.My_ColumnNamesToShowInTheVariableList(0, 1) = "File"

        L_criteri_selezione.CaricaValori()

        ' Message boxes are suppressed while the list dialog is open, and the previous setting is
        ' restored afterwards, even when it was already True.
        Dim tempmem As Boolean = MainMenuStartup.IsMessageBoxSuppressed
        MainMenuStartup.IsMessageBoxSuppressed = True
        L_criteri_selezione.ShowDialog(Me)
        MainMenuStartup.IsMessageBoxSuppressed = tempmem

        If Not (L_criteri_selezione.My_Record Is Nothing) Then
            Nomefile = CStr(L_criteri_selezione.My_Record(0)("File"))

        End If
        L_criteri_selezione.Dispose()

        If String.IsNullOrEmpty(Nomefile) Then
            Exit Sub

        End If

        Nomefile = sPATH & "\" & Nomefile
        If System.IO.File.Exists(Nomefile) Then

            pathnome_File = Trim(Nomefile)
            LandaVik.FileModule.Split_FileName_Into_Parts(pathnome_File, sDBNamePath, sDB1FileName, estensione)

            Dim MsgToDisplay As String = pathnome_File
            Dim messLines(0) As String
            messLines(0) = vbCrLf & MsgToDisplay
            result = CInt(MainMenuStartup.ShowMessageBoxWithTitle(Me, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 1, messLines))
            ' 1 and 6 are the MsgBoxResult values for Ok and Yes, so either answer confirms the
            ' delete.
            If (result = 1) Or (result = 6) Then

                Try
                    System.IO.File.Delete(pathnome_File)

                Catch ex As Exception

                    GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                    Dim Ems10 As String = MainMenuStartup.GetMenuText("MsgBox", "MSG10", Nothing)
                    ' A failed delete is logged and then reported to the user with the localized
                    ' MSG10 text plus the exception message.
                    MsgBox(Ems10 + vbCrLf + ex.Message, MsgBoxStyle.Exclamation)

                End Try

            End If
        End If

    End Sub

    ''' <summary>
    ''' The cursor and the form's location are both converted into client coordinates. For a
    ''' borderless form the origin is then (0,0), and the test reduces to a cursor inside 0..Width
    ''' and 0..Height, edges included. Example: a borderless bar at the top with height 2 counts the
    ''' cursor at y = 1 as inside and at y = 5 as outside.
    ''' </summary>
    Public Sub UpdateMouseActivity()
        Dim m_pos As Point

        m_pos = Me.PointToClient(New Point(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y))

        Dim m_origin As Point = Me.PointToClient(Me.Location)

        If (m_pos.X >= m_origin.X) And (m_pos.Y >= m_origin.Y) And (m_pos.X <= Me.Width) And (m_pos.Y <= Me.Height) Then

            If Not isMouseOverForm Then
                isMouseOverForm = True
            End If

        Else

            ' The idle clock restarts only when the pointer moves from inside to outside, so the
            ' hide delay counts from the moment the pointer left.
            If isMouseOverForm Then

                isMouseOverForm = False

                MainMenuStartup.StartupTickCount = My.Computer.Clock.TickCount

            End If

        End If

    End Sub

    Private Sub MainMenuForm_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Click

    End Sub

    Private Sub MainMenuForm_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Enter

    End Sub

    Private Sub MainMenuForm_MouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick

    End Sub

    ''' <summary>
    ''' These handlers are also attached to the profile items created in RebuildProfileMenu and
    ''' LoadProfileList. ResetIdleTimer acts only when the pointer is outside the form.
    ''' </summary>
    Public Sub OnMenuHover(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles alignVertical.MouseHover, websiteT.MouseHover, AboutT.MouseHover, LoadWorkspaceT.MouseHover, SaveWorkspaceT.MouseHover, CheckForUpdates.MouseHover, DeleteWorkspaceT.MouseHover

        isMouseOverMenuItem = True
        ResetIdleTimer()

    End Sub

    Public Sub OnMenuEnter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles alignVertical.MouseEnter, websiteT.MouseEnter, AboutT.MouseEnter, LoadWorkspaceT.MouseEnter, SaveWorkspaceT.MouseEnter, CheckForUpdates.MouseEnter, DeleteWorkspaceT.MouseEnter

        isMouseOverMenuItem = True
        ResetIdleTimer()
    End Sub

    ''' <summary>
    ''' Leaving an item clears the flag and restarts the idle clock, so a dropdown that extends
    ''' outside the form is hidden only after the full delay.
    ''' </summary>
    Public Sub OnMenuLeave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles alignVertical.MouseLeave, websiteT.MouseLeave, AboutT.MouseLeave, LoadWorkspaceT.MouseLeave, SaveWorkspaceT.MouseLeave, CheckForUpdates.MouseLeave, DeleteWorkspaceT.MouseLeave
        isMouseOverMenuItem = False
        ResetIdleTimer()
    End Sub

    Private Sub ToolStripMenuItemIconize_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ToolStripMenuItemIconize.Click

        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub ToolStripMenuItemExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ToolStripMenuItemExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Restarts the auto-hide clock only while the pointer is outside the form. Inside the form,
    ''' isMouseOverForm already blocks hiding, and leaving restarts the clock.
    ''' </summary>
    Public Sub ResetIdleTimer()
        If Not isMouseOverForm Then
            MainMenuStartup.StartupTickCount = My.Computer.Clock.TickCount
        End If
    End Sub

    Private Sub MainMenuForm_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

    End Sub

    Private Sub MainMenuForm_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.GotFocus

    End Sub

    Private Sub MainMenuForm_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.LostFocus

    End Sub

    Private Sub MainMenuForm_SizeChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.SizeChanged

    End Sub

    Private Sub MainMenuForm_StyleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.StyleChanged

    End Sub

    Private Sub MainMenuForm_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged

    End Sub

    ''' <summary>
    ''' Measures the text with one space appended, using TextRenderer. If the height comes back as
    ''' 0, the height of "Mg" measured through GDI+ is used instead. Any exception returns an empty
    ''' SizeF, and Using disposes the Graphics object.
    ''' </summary>
    Public Function MeasureTextSize(ByVal STESTO_DA_MISURARE As String, ByVal An_Font As Font) As System.Drawing.SizeF
        Dim result As New SizeF
        Try

            Dim g As Graphics
            g = Me.CreateGraphics
            Using g
                Dim ST2 As String = STESTO_DA_MISURARE & " "
                result = CType(TextRenderer.MeasureText(ST2, An_Font), SizeF)
                If result.Height = 0 Then
                    result.Height = g.MeasureString("Mg", An_Font).Height
                End If
            End Using
        Catch ex As Exception
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Starts the downloader directly, without setting IsProfileImportPending as the
    ''' CheckForUpdates item does.
    ''' </summary>
    Private Sub Notifica_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Notifica.Click
        StartUpdateDownloader()

    End Sub

    Private Sub DisclaimerT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DisclaimerT.Click

        My.Forms.Disclaimer.ShowDialog(Me)

    End Sub

    ''' <summary>
    ''' When the workspace menu opens, its three sub-items are enabled according to
    ''' CanEditWorkspace.
    ''' </summary>
    Private Sub WorkSpaceT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles WorkSpaceT.Click
        Dim abilitato As Boolean
        abilitato = CanEditWorkspace()

        LoadWorkspaceT.Enabled = abilitato
        SaveWorkspaceT.Enabled = abilitato
        DeleteWorkspaceT.Enabled = abilitato

    End Sub

    Private Sub ELVENOLoggerModeT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ELVENOLoggerModeT.Click

    End Sub

    ''' <summary>
    ''' Opens a chosen .efiinfo file from the temporary ELVENO folder. A password is asked for, and
    ''' a cipher is built from it. If the decrypted file is a valid archive, it is offered for
    ''' profile import. Otherwise the file is decrypted as text, written next to the original and
    ''' shown. Example: "a.efiinfo" is written as "a.efiinfotxt" and deleted after it has been
    ''' shown.
    ''' </summary>
    Private Sub OpenELVENOInfoFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OpenELVENOInfoFile.Click

        Dim filepath() As String
        ReDim filepath(0)

        Dim sEdPath_ELVENO As String
        sEdPath_ELVENO = LandaVik.FileModule.GetTemporaryDirectory() & "ELVENO"

        Dim annullato As Boolean

        If GallaNor.DialogModule.ApriFile(Me, filepath, MenuItemHelper.GetOpenFileMenuItem("OPEN_EFIINFO_TITLE", "STANDARD_OPEN"), "", "efiinfo", sEdPath_ELVENO, "", False) Then

            If System.IO.File.Exists(filepath(0)) Then

                Dim Seed As String
                Dim mycriptosfrs As String
                Dim passwd As String
                Seed = ""
                mycriptosfrs = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890"

                Dim Uri_Pwd_Valida As Boolean = True

                passwd = ""

                Do
                    Dim redoaStack() As String = {}

                    ' The input is trimmed before the length check, so input of only spaces counts
                    ' as empty. The prompt repeats until it gets 1 to 10 characters, or the user
                    ' cancels and the method ends.
                    passwd = Trim(IxneLor.FormAndControlModule.Gestione_InputBox(Me, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, 6, redoaStack, Seed, mycriptosfrs, annullato, Uri_Pwd_Valida))
                    If annullato Then
                        Exit Sub

                    End If
                Loop While passwd.Length < 1 Or passwd.Length > 10

                Dim cifratore As New GallaNor.Triple(passwd)

                ' Archive path: the file is decrypted to CurrentProfile.xip in the temp ELVENO
                ' folder, imported only on Yes or Ok, then deleted, also after a throw. Any
                ' exception is swallowed.
                If IsValidEncryptedArchive(cifratore, filepath(0)) Then

                    Dim FileDecifrato As String = ""
                    Try

                        Dim contents As Byte() = System.IO.File.ReadAllBytes(filepath(0))
                        ' Decrypt the file.
                        Dim decrypted As Byte() = cifratore.DecryptBuffer(contents)

                        FileDecifrato = LandaVik.FileModule.GetTemporaryDirectory & "ELVENO\" & "CurrentProfile.xip"
                        My.Computer.FileSystem.WriteAllBytes(FileDecifrato, decrypted, False)

                        Dim result As MsgBoxResult
                        result = IxneLor.FormAndControlModule.Gestione_MsgBox(Me, My.Application.Info.Title, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 84, Nothing)

                        If (result = MsgBoxResult.Yes) Or (result = MsgBoxResult.Ok) Then
                            MainMenuStartup.ImportProfileArchive(FileDecifrato, False, False)
                        End If

                    Catch
                    Finally
                        If FileDecifrato <> "" Then LandaVik.FileModule.SafeKill(FileDecifrato)
                    End Try

                Else
                    Dim mytext As String

                    mytext = My.Computer.FileSystem.ReadAllText(filepath(0))

                    mytext = cifratore.DecryptData(mytext)

                    ' An empty decrypted text shows nothing and creates no file.
                    If mytext.Length > 0 Then
                        Dim filename As String = filepath(0) & "txt"
                        Try
                            System.IO.File.WriteAllText(filename, mytext)
                            ' The file is shown only if it exists after a 300 ms pause, and a
                            ' failed delete of it afterwards is ignored.
                            Threading.Thread.Sleep(300)
                            If System.IO.File.Exists(filename) Then
                                GallaNor.EvneZa.ShowTextfileInDefaultApplicationOrECTRTFEditor(filename, True)
                                Try
                                    System.IO.File.Delete(filename)
                                Catch
                                End Try
                            End If
                        Catch ex As Exception
                        End Try

                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Decrypts the whole file into a temp file with a random name and opens it read-only as a
    ''' CompressionP.ZipFile; the result is that object's Valid. Any exception, such as a wrong
    ''' password or a corrupt file, gives False. Finally closes the archive and deletes the temp
    ''' file, ignoring errors during cleanup. The caller decrypts the file a second time for the
    ''' import.
    ''' </summary>
    Public Function IsValidEncryptedArchive(ByVal cipher As GallaNor.Triple, ByVal encryptedFileName As String) As Boolean
        Dim isValid As Boolean
        Dim tempnamezip23 As String = ""
        Dim zfx As CompressionP.ZipFile = Nothing
        Try

            Dim mycontents As Byte() = System.IO.File.ReadAllBytes(encryptedFileName)
            Dim mydecdedData As Byte() = cipher.DecryptBuffer(mycontents)
            tempnamezip23 = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName() & ".xip")
            System.IO.File.WriteAllBytes(tempnamezip23, mydecdedData)
            zfx = New CompressionP.ZipFile(tempnamezip23, IO.FileMode.Open, IO.FileAccess.Read, True)
            isValid = zfx.Valid

        Catch ex As Exception

            isValid = False
        Finally
            Try
                If zfx IsNot Nothing Then zfx.Close()
                If tempnamezip23 <> "" Then IO.File.Delete(tempnamezip23)
            Catch
            End Try
        End Try

        Return isValid

    End Function

    ''' <summary>
    ''' The temp ELVENO folder is created first so GetFiles does not throw. OpenELVENOInfoFile is shown
    ''' only when *.efiinfo files are present there.
    ''' </summary>
    Private Sub HelpMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpMenu.Click
        Try
            System.IO.Directory.CreateDirectory(LandaVik.FileModule.GetTemporaryDirectory() & "ELVENO")
        Catch ex As Exception
        End Try

        Try
            OpenELVENOInfoFile.Visible =
             (System.IO.Directory.GetFiles(LandaVik.FileModule.GetTemporaryDirectory() & "ELVENO", "*.efiinfo").Length > 0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ChangeLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChangeLog.Click

        RunMenuCommand(131)

    End Sub

    ''' <summary>
    ''' Starts the ECU logger directly, without going through RunMenuCommand.
    ''' </summary>
    Private Sub ECU_LoggerT_Click(ByVal i As Object, ByVal e As EventArgs) Handles ECU_LoggerT.Click
        Call ToolLauncher.StartEcuLogger()

    End Sub

    Private Sub ASAP3T_Click(ByVal i As Object, ByVal e As EventArgs) Handles ASAP3T.Click

        RunMenuCommand(108)

    End Sub

    Private Sub MainMenuForm_ResizeEnd(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.ResizeEnd
        Dim Rect As System.Drawing.Rectangle

        ' After the user drags or resizes the bar, it is moved back to the top-bar bounds.
        PositionOnScreen(Rect)

    End Sub

    Private Sub MainToolBar_ItemClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MainToolBar.ItemClicked

    End Sub

    Private Sub MainMenuForm_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Keeps MenuLayout the same colour as the toolbar on every paint, so the border changes
        ' that set the form colour do not show through the layout.
        MenuLayout.BackColor = MainToolBar.BackColor

    End Sub

    Private Sub alignmentT_Click(ByVal i As Object, ByVal e As System.EventArgs) Handles alignmentT.Click

    End Sub

End Class
End Namespace
