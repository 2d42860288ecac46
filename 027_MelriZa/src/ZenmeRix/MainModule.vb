' Runs the main MDI window from Windows Forms timers. StartStartupTimer waits until logging is
' enabled, then StartPolling starts a 10 ms poll timer whose ticks call RunPollCycle. Each cycle
' follows splitter moves and scroll requests, then, at a fast or slow interval chosen by
' connection state, runs the communication alarm, the tab tooltip layout, RefreshCalibrationState
' and the one-time CompleteStartup. Other code raises requests by setting flags in DisplayState,
' ActiveTabTracker and DeviceLinkModule, and PrintMode carries connect and disconnect commands.
' RefreshCalibrationState clears each flag before acting on it, so each request is handled once.
' The module also manages page tabs and the containers sized beneath them, keyboard shortcuts,
' control search, log and lock button captions, shutdown through CloseAllWindows then
' DisposeResources, and a disposable scope that switches process DPI awareness.
Imports DevComponents.DotNetBar
Imports MelriZa
Imports MelriZa.DisplayFormStateClass
Imports GallaNor.CommonModuleAC
Imports GallaNor.BriraLix
Imports GallaNor.FontModule
Imports TorriRix.Dpi
Imports App.Devices
Imports AppState
Imports BitSequenceConversion
Imports ControlConfiguration
Imports CalibrationOptions
Imports CalibrationNotifications
Imports DeviceLink
Imports DeviceCommunication
Imports DisplayLogging
Imports DisplayWorkspace
Imports Dialogs
Imports MenuUtilities
Imports StreamCopy
Imports Access

Namespace ZenmeRix
Module MainModule
    ''' <summary>
    ''' References to controls of the main form, assigned from outside this module;
    ''' RefreshPageLayout, SelectNextTab, OpenNewPage and the tab handlers dereference them, and
    ''' only PageTabStrip is checked for Nothing, so all must be set before those run.
    ''' </summary>
    Public PageTabStrip As DevComponents.DotNetBar.SuperTabStrip
    Public RefreshTimer As System.Windows.Forms.Timer
    Public ContentPanel As System.Windows.Forms.Panel
    Public SideSplitter As DevComponents.DotNetBar.ExpandableSplitter
    Public SideStatusStrip As System.Windows.Forms.StatusStrip
    Public UpperStatusStrip As System.Windows.Forms.StatusStrip
    Public LowerStatusStrip As System.Windows.Forms.StatusStrip
#Region "Declarations"
    ''' <summary>
    ''' Index, in the cloned candidate list built by SearchVariableOnEnter, of the last match; -1
    ''' means no match yet, so the next search starts from index 0.
    ''' </summary>
    Private SearchIndex As Integer = -1
    Private WindowMessaging As ClsWindowMessaging
    ''' <summary>
    ''' Last seen Top and Left of the fixed-screens splitter; UpdateSplitterPosition compares
    ''' against these so the page layout is redrawn only after the splitter has actually moved.
    ''' </summary>
    Public SplitterTop As Integer
    Public SplitterLeft As Integer
    Public LastDisplayText As String
    Public StartupTimer As System.Windows.Forms.Timer
    Public PollTimer As System.Windows.Forms.Timer
#End Region

#Region "Dichiarazione variabili timer"
    ''' <summary>
    ''' Starts at the fast interval; RunPollCycle switches it between the fast and slow values on
    ''' every tick, following DisplayState.IsTooltipShown.
    ''' </summary>
    Public PollIntervalMs As Integer = BitSequenceHelper.SetFastPollInterval()
#End Region
    ''' <summary>
    ''' Gates all periodic work in RunPollCycle; the tab-change, page-close and connection-command
    ''' handlers clear it while they run so no cycle overlaps them, then restore or set it again.
    ''' </summary>
    Public PollingActive As Boolean = False
    ''' <summary>
    ''' Restarted by StartPolling; RunPollCycle assigns the window icon only while this reads under
    ''' one second.
    ''' </summary>
    Public IconBlinkStopwatch As New Stopwatch

#Region "Il pazienza timer"
    ''' <summary>
    ''' Starts when the module is initialised and is restarted each time RunPollCycle runs its
    ''' throttled block, so its elapsed time is the gap since the last full cycle.
    ''' </summary>
    Public CycleStopwatch As Stopwatch = Stopwatch.StartNew
#End Region
    ''' <summary>
    ''' Re-entrancy guard for RefreshCalibrationState; that method calls DoEvents and may open modal
    ''' dialogs, either of which can let another timer tick reach it, and the guard makes the nested
    ''' call return at once.
    ''' </summary>
    Private RefreshInProgress As Boolean
#Region "Dichiarazione proprietà condivise"

    ''' <summary>
    ''' Creates the one-shot startup timer; its 10 ms ticks keep checking until MdiController
    ''' reports that logging is enabled.
    ''' </summary>
    Public Sub StartStartupTimer()
        StartupTimer = New System.Windows.Forms.Timer()
        AddHandler StartupTimer.Tick, AddressOf OnStartupTimerTick
        StartupTimer.Interval = 10
        StartupTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Fires repeatedly until logging is enabled, then disables itself and starts polling; it is
    ''' the only caller of StartPolling in this module.
    ''' </summary>
    Private Sub OnStartupTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
        If MdiController.IsLoggingEnabled And Not MdiController.IsShuttingDown Then
            StartupTimer.Enabled = False
            Call StartPolling()
            ' With IsShuttingDown now True the condition above stays False, so even a tick already
            ' queued cannot start polling a second time.
            MdiController.IsShuttingDown = True
        End If
    End Sub
    ''' <summary>
    ''' Runs once, on the first throttled cycle in which no connection command is pending; if
    ''' PrintMode is still set, for example because RefreshCalibrationState returned early,
    ''' completion waits for a later cycle.
    ''' </summary>
    Private Sub CompleteStartup()
        If Not DisplayState.IsStartupComplete And DisplayState.PrintMode = DisplayState.CommunicationCommand.Null Then
            DisplayState.IsStartupComplete = True

            ' Under the GetFreezeRayStatus condition the stored workspace DataSet is written to
            ' the import path as XML and then loaded, instead of the restore paths below.
            If GetFreezeRayStatus() Then
                Dim workspaceData As DataSet = GetFreezeRayWorkspace()
                Dim workspaceFolder = LandaVik.Folders.GetWorkspaceDirectory("")
                ' Without the workspace directory the load is skipped, but the redraw and the
                ' re-enabling of the main form and toolbar below still run.
                If System.IO.Directory.Exists(workspaceFolder) Then
                Dim importPath As String = DisplayWorkspaceModule.GetImportFilePath()
                workspaceData.WriteXml(importPath)
                DisplayWorkspaceModule.LoadWorkspaceAndStart()
                End If
            Else
                ' IsUpdating and ARGS_Workspace_File are both cleared before acting, so each
                ' restore or load happens once even if both flags are set.
                If DisplayState.IsUpdating Then
                    DisplayState.IsUpdating = False
                    DisplayWorkspaceModule.RestoreWorkspaceQuietly()
                End If
                If DisplayState.ARGS_Workspace_File Then
                    DisplayState.ARGS_Workspace_File = False
                    DisplayWorkspaceModule.LoadWorkspaceAndStart()
                End If
            End If
            ' Always reached once startup completes: export is enabled, the workspace is redrawn,
            ' and the main form and toolbar are enabled again.
            DisplayWorkspaceModule.ExportRequested = True
            DisplayWorkspaceModule.RedrawWorkspace()
            MdiController.MdiForm.Enabled = True
            MdiController.MdiForm.MainToolStrip.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Replaces the icon and poll stopwatches with fresh ones and starts the 10 ms poll timer;
    ''' PollingActive becomes True here, so the first tick already does full work.
    ''' </summary>
    Public Sub StartPolling()
        IconBlinkStopwatch = New Stopwatch
        IconBlinkStopwatch.Start()
        PollTimer = New System.Windows.Forms.Timer()
        AddHandler PollTimer.Tick, AddressOf OnPollTimerTick
        PollTimer.Interval = 10
        PollTimer.Enabled = True
        PollingActive = True
        BitSequenceHelper.PollStopwatch = New Stopwatch
        BitSequenceHelper.PollStopwatch.Start()
    End Sub
    Private Sub OnPollTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
        RunPollCycle()
    End Sub
    ''' <summary>
    ''' Called on every poll-timer tick. The icon step is wrapped in a Try so a failure there never
    ''' stops the rest of the cycle; nothing else happens until PollingActive is True.
    ''' </summary>
    Public Sub RunPollCycle()
        Try
            If frmMDI IsNot Nothing Then
                If frmMDI.Visible Then
                    If Not IconBlinkStopwatch Is Nothing Then
                        If IconBlinkStopwatch.IsRunning Then
                            ' The icon is assigned on every tick during the first 1000 ms after
                            ' StartPolling; after that the stopwatch is stopped and later ticks
                            ' skip this branch.
                            If IconBlinkStopwatch.ElapsedMilliseconds < 1000 Then
                                frmMDI.Icon = My.Resources.display1
                            Else
                                IconBlinkStopwatch.Stop()
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
        ' The splitter and scroll checks run on every tick; only the block further down is
        ' throttled by PollIntervalMs.
        If PollingActive Then
            UpdateSplitterPosition()
            ApplyPendingScroll()
            ' IsTooltipShown is set True by this module after a successful connect and False after
            ' closing communication, so connected sessions poll at the fast interval.
            If DisplayState.IsTooltipShown Then
                If Not PollIntervalMs = BitSequenceHelper.SetFastPollInterval() Then
                    PollIntervalMs = BitSequenceHelper.SetFastPollInterval()
                End If
            Else
                If Not PollIntervalMs = BitSequenceHelper.SetSlowPollInterval() Then
                    PollIntervalMs = BitSequenceHelper.SetSlowPollInterval()
                End If
            End If
            ' At the fast interval the block runs on every tick; otherwise it waits for the
            ' interval. For example, with a slow interval of 500 ms and a 10 ms timer, the block
            ' runs about once every fifty ticks.
            If PollIntervalMs = BitSequenceHelper.SetFastPollInterval() Or CycleStopwatch.ElapsedMilliseconds >= PollIntervalMs Then
                CycleStopwatch.Restart()
                ' The order matters: UpdateCommunicationAlarm may set PrintMode to Query,
                ' RefreshCalibrationState handles that command in the same cycle, and
                ' CompleteStartup runs last so it sees PrintMode back at Null.
                DisplayWorkspaceModule.RestoreExportedWorkspace()
                Call UpdateCommunicationAlarm()
                Call UpdateTabTooltipsAndLayout()
                Call RefreshCalibrationState()
                Call CompleteStartup()
            End If
        Else
            'qui i display ancora non sono caricati
        End If
    End Sub
    ''' <summary>
    ''' Consumes pending requests in a fixed order, each cleared before its action so it runs once:
    ''' window refreshes, retries, window closes, status-strip icons, send-points and send-targets,
    ''' z-order, resize and alignment, editor settings, connection commands, then language, window
    ''' state and device refreshes, ending with the routine communication tasks.
    ''' </summary>
    Public Sub RefreshCalibrationState()
        If BitSequenceHelper.IsBusyCheckEnabled Then
            ' The two early exits come before RefreshInProgress is set, so they leave the guard
            ' untouched; requests stay pending until a later cycle.
            If MdiController.MdiForm.GetRefreshWorker().IsBusy Then Exit Sub
        End If
        ' IsRecordingActive is held True by OnRefreshCompleted while archived variable lists are
        ' replaced, so no cycle runs during that swap.
        If MdiController.IsRecordingActive Then Exit Sub
        If RefreshInProgress Then Exit Sub
        RefreshInProgress = True
        If DisplayState.LearnStateChanged Then
            DisplayState.LearnStateChanged = False
            CalibrationWindowLoader.RefreshLearnState()
        End If
        If DisplayState.IsLoading Then
            DisplayState.IsLoading = False
            CalibrationWindowLoader.UpdateCommandVisibility()
        End If
        If DisplayState.IsCalibrating Then
            DisplayState.IsCalibrating = False
            WindowMessageNotifier.SyncCalibrationData(DisplayState.CalibrationData)
            CalibrationWindowLoader.UpdateConnectionState()
        End If
        ' The config and TCP retries run on every cycle for as long as their conditions hold, not
        ' once per request.
        If DeviceLinkModule.ConfigPending Then
            DeviceLinkModule.RetryConfigSend()
        End If
        If BitSequenceHelper.CommunicationReady Then
            DeviceLinkModule.RetryTcpSend()
        End If
        ' PendingCloseIndex uses -1 as "nothing pending"; it is reset before CloseWindow so a
        ' close that fails is not retried forever.
        If Not ActiveTabTracker.PendingCloseIndex < 0 Then
            Dim closeIndex = ActiveTabTracker.PendingCloseIndex
            ActiveTabTracker.PendingCloseIndex = -1
            DisplayState.DisplayForms(closeIndex).CloseWindow()
            ' DoEvents lets the close be processed now; any tick it dispatches into this method
            ' returns early because RefreshInProgress is still True.
            My.Application.DoEvents()
        End If
        '/*inserito condiviso per tutti i displays al posto di tutti bi_timer per verifica se qualcuno e nel gruppo supervisione e visualizzazione non è attivo*/
        For j1% = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(j1).Loaded Then
                If DisplayState.DisplayForms(j1).ContentPanel.Controls.Count > 0 Then
                    Dim infoStrip As System.Windows.Forms.StatusStrip = CType(DisplayState.DisplayForms(j1).ContentPanel.Controls.Item("info"), System.Windows.Forms.StatusStrip)
                    ' The lookup assumes that when ContentPanel has any controls, one is a
                    ' StatusStrip keyed "info" holding both image items.
                    If infoStrip.Items.Item("stackedcontrolsimage").Visible <> DisplayState.FormStates(j1).SomeControlsAreStacked Then
                        infoStrip.Items.Item("stackedcontrolsimage").Visible = DisplayState.FormStates(j1).SomeControlsAreStacked
                        infoStrip.Refresh()
                        DisplayState.DisplayForms(j1).ContentPanel.Refresh()
                    End If
                    If infoStrip.Items.Item("outsidecontrolsimage").Visible <> DisplayState.FormStates(j1).SomeControlsAreOutside Then
                        infoStrip.Items.Item("outsidecontrolsimage").Visible = DisplayState.FormStates(j1).SomeControlsAreOutside
                        infoStrip.Refresh()
                        DisplayState.DisplayForms(j1).ContentPanel.Refresh()
                    End If
                End If
            End If
        Next
        '/*---- display Send Position or target ----- */
        If ActiveTabTracker.SendPointsRequest.Pending Then
            ' Pending is cleared first; only Category 1 requests do anything, and the rest are
            ' dropped.
            ActiveTabTracker.SendPointsRequest.Pending = False
            If ActiveTabTracker.SendPointsRequest.Category = 1 Then ' Send Points
                AppUtilities.ShowToastNotification(ActiveTabTracker.SendPointsRequest.Message)
                For j1% = 0 To UBound(DisplayState.FormStates)
                    If DisplayState.FormStates(j1).Loaded Then
                        ' In sub-modes 0 and 1 the request applies only when its DeviceIndex is 1;
                        ' then each updatable potentiometer of the same calibration category gets
                        ' its password reset and its side grid hidden.
                        Select Case DisplayState.FormStates(j1).Sottomodalita_comunicazione
                            Case 0, 1
                                If ActiveTabTracker.SendPointsRequest.DeviceIndex = 1 Then
                                    For Each win As VallaLin.CtrlWinClass In DisplayState.ControlCache(j1).Values
                                        If win.CtrlAggiornabile Then
                                            Select Case win.tipo
                                                Case CtrlTypeEnum.CTRL_TIPO_POT
                                                    If win.CalibrazionePassaggio.CalibrationCategory = ActiveTabTracker.SendPointsRequest.Category Then
                                                        MdiController.CalibrationEditor.SetCommonPassword(win.DbMisBasePuro_get(), 1, "")
                                                        Dim potFound As Boolean
                                                        Dim pot As Controllo_tipo_potenziometro = DisplayState.DisplayForms(win.windowindex).GetPotentiometerControl(win.MyKeyInCollection, potFound)
                                                        If potFound Then
                                                            pot.MySideGrid.Visible = False
                                                            ' Setting column 1 of the main layout to width 0
                                                            ' collapses the space the hidden side grid occupied.
                                                            pot.SetMainLayoutColumnStyleWidth(1, 0)
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next
                                End If
                            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                                ' In calibration mode a window matches only when both its 1-based
                                ' memory-map index and its calibration category equal the
                                ' request's.
                                If DisplayState.FormStates(j1).Base.ProgressiveMemoryMapCalibration1BasedIndex = ActiveTabTracker.SendPointsRequest.DeviceIndex And CInt(DisplayState.FormStates(j1).Base.CalibrationCategory) = ActiveTabTracker.SendPointsRequest.Category Then
                                    MdiController.CalibrationEditor.SetCommonPassword(DisplayState.FormStates(j1).Base.DeviceShortName_base, DisplayState.FormStates(j1).Base.ProgressiveMemoryMapCalibration1BasedIndex, "")

                                    ' Both flags are cleared so the window's device parameters are
                                    ' treated as not valid until they are read again.
                                    DisplayState.FormStates(j1).Base.DeviceParametersOk = False
                                    DisplayState.FormStates(j1).Base.Parola_Ok = False

                                    For Each win As VallaLin.CtrlWinClass In DisplayState.ControlCache(j1).Values
                                        Select Case win.tipo
                                            ' Curve and map arrays are reset to unspecified
                                            ' stability with their toolstrips and grid hidden; the
                                            ' First_Run and Reset_Layout flags make the next
                                            ' update rebuild them.
                                            Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                                Dim arrayFound As Boolean
                                                Dim calibrationArray As Controllo_tipo_CalibrationArray = DisplayState.DisplayForms(win.windowindex).GetCalibrationArrayControl(win.MyKeyInCollection, arrayFound)
                                                calibrationArray.Stability = LandaVik.LorneNex.ArrayStabilitylevels.Unspecified
                                                calibrationArray.SetToolStripArrayVisibility(False)
                                                calibrationArray.SetToolOnLineVisibility(False)
                                                calibrationArray.SplitGridE2D.Visible = False
                                                win.CalibrationArray_First_Run = True
                                                win.CalibrationArray_Reset_Layout = True
                                        End Select
                                    Next
                                End If
                        End Select
                    End If
                Next
            End If
        End If
        ' Mirrors the send-points handling, but potentiometers go through
        ' ResetPasswordPotentiometer and calibration windows reload their device parameters before
        ' their arrays are reset.
        If ActiveTabTracker.SendTargetsRequest.Pending Then
            ActiveTabTracker.SendTargetsRequest.Pending = False
            If ActiveTabTracker.SendTargetsRequest.Category = 1 Then ' Send target points
                AppUtilities.ShowToastNotification(ActiveTabTracker.SendTargetsRequest.Message)
                For j1% = 0 To UBound(DisplayState.FormStates)
                    If DisplayState.FormStates(j1).Loaded Then
                        Select Case DisplayState.FormStates(j1).Sottomodalita_comunicazione
                            Case 0, 1
                                If ActiveTabTracker.SendTargetsRequest.DeviceIndex = 1 Then
                                    For Each win As VallaLin.CtrlWinClass In DisplayState.ControlCache(j1).Values
                                        If win.CtrlAggiornabile Then
                                            Select Case win.tipo
                                                Case CtrlTypeEnum.CTRL_TIPO_POT
                                                    If win.CalibrazionePassaggio.CalibrationCategory = ActiveTabTracker.SendTargetsRequest.Category Then PotentiometerCalibrationModule.ResetPasswordPotentiometer(win)
                                            End Select
                                        End If
                                    Next
                                End If
                            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                                If DisplayState.FormStates(j1).Base.ProgressiveMemoryMapCalibration1BasedIndex = ActiveTabTracker.SendTargetsRequest.DeviceIndex And CInt(DisplayState.FormStates(j1).Base.CalibrationCategory) = ActiveTabTracker.SendTargetsRequest.Category Then
                                    DisplayState.FormStates(j1).Base.DeviceParametersOk = False
                                    DisplayState.FormStates(j1).Base.Parola_Ok = False
                                    ' CommunicationOK is filled by LoadDeviceParameters; its
                                    ' result and the function's return value are not used here.
                                    Dim CommunicationOK As Boolean = False
                                    If Not BitSequenceHelper.LoadDeviceParameters(j1, MdiController.GetFirstUpdatableTitle(j1), CommunicationOK) Then
                                    End If
                                    For Each win As VallaLin.CtrlWinClass In DisplayState.ControlCache(j1).Values
                                        Select Case win.tipo
                                            Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                                Dim arrayFound As Boolean
                                                Dim calibrationArray As Controllo_tipo_CalibrationArray = DisplayState.DisplayForms(win.windowindex).GetCalibrationArrayControl(win.MyKeyInCollection, arrayFound)
                                                calibrationArray.Stability = LandaVik.LorneNex.ArrayStabilitylevels.Unspecified
                                                calibrationArray.SetToolStripArrayVisibility(False)
                                                calibrationArray.SetToolOnLineVisibility(False)
                                                calibrationArray.SplitGridE2D.Visible = False
                                                win.CalibrationArray_First_Run = True
                                                win.CalibrationArray_Reset_Layout = True
                                        End Select
                                    Next
                                End If
                        End Select
                    End If

                Next
            End If
        End If
        ' ZOrder acts as a small state machine: 2 asks for the topmost state and moves to 3, and
        ' DisposeResources later takes 3 to 4. The GoTo ends this cycle, so every request below
        ' waits for the next one.
        Select Case DisplayState.ZOrder
            Case 2
                WindowMessageNotifier.SetTopMostState(1)
                DisplayState.ZOrder = 3
                GoTo EndRefresh
        End Select
        ' IsResizable and IsMaximized both trigger the same workspace redraw and page layout
        ' refresh.
        If DisplayState.IsResizable Then
            DisplayState.IsResizable = False
            DisplayWorkspaceModule.RedrawWorkspace()
            RefreshPageLayout()
        End If
        If DisplayState.IsMaximized Then
            DisplayState.IsMaximized = False
            DisplayWorkspaceModule.RedrawWorkspace()
            RefreshPageLayout()
        End If
        ' These alignment requests need a current screen and are skipped while CurrentScreen is
        ' Nothing; the flag stays set until a screen is available.
        If DisplayState.IsMinimized And DisplayState.CurrentScreen IsNot Nothing Then
            DisplayState.IsMinimized = False
            If DisplayState.IsLocalized Then
                DisplayState.IsLocalized = False
                If DisplayState.DpiPercent > 0 Then
                    ' Stored coordinates are divided by the DPI ratio: at 150 percent the ratio is
                    ' 1.5, so a SelectedRow of 900 is passed as 600. A DpiPercent of 0 or less
                    ' skips the call rather than divide by zero.
                    Dim dpi_ratio As Single = CSng(DisplayState.DpiPercent / 100.0)
                    IxneLor.FormAndControlModule.MaximizeFormWithCeiling(DisplayState.CurrentScreen, MdiController.MdiForm, DisplayState.SelectedRow / dpi_ratio)
                End If
            End If
        End If
        If DisplayState.IsSelectionActive And DisplayState.CurrentScreen IsNot Nothing Then
            DisplayState.IsSelectionActive = False
            If DisplayState.DpiPercent > 0 Then
                Dim dpi_ratio As Single = CSng(DisplayState.DpiPercent / 100.0)
                IxneLor.FormAndControlModule.TryTopAlignment(MdiController.MdiForm, DisplayState.SelectedColumn / dpi_ratio)
            End If
            DisplayWorkspaceModule.RedrawWorkspace()
        End If
        If DisplayState.IsDragging And DisplayState.CurrentScreen IsNot Nothing Then
            DisplayState.IsDragging = False
            If DisplayState.DpiPercent > 0 Then
                Dim dpi_ratio As Single = CSng(DisplayState.DpiPercent / 100.0)
                IxneLor.FormAndControlModule.TryLeftAlignment(MdiController.MdiForm, DisplayState.TargetLeft / dpi_ratio)
            End If
            DisplayWorkspaceModule.RedrawWorkspace()
        End If
        If DisplayState.IsHovered And DisplayState.CurrentScreen IsNot Nothing Then
            DisplayState.IsHovered = False
            If DisplayState.DpiPercent > 0 Then
                Dim dpi_ratio As Single = CSng(DisplayState.DpiPercent / 100.0)
                IxneLor.FormAndControlModule.TryHeightAlignment(MdiController.MdiForm, DisplayState.TargetHeight / dpi_ratio)
            End If
            DisplayWorkspaceModule.RedrawWorkspace()
        End If
        If DisplayState.IsWidthAlignRequested And DisplayState.CurrentScreen IsNot Nothing Then
            DisplayState.IsWidthAlignRequested = False
            If DisplayState.DpiPercent > 0 Then
                Dim dpi_ratio As Single = CSng(DisplayState.DpiPercent / 100.0)
                IxneLor.FormAndControlModule.TryWidthAlignment(MdiController.MdiForm, DisplayState.KeyRepeatDelay / dpi_ratio)
            End If
            DisplayWorkspaceModule.RedrawWorkspace()
        End If
        ' Each of these four flags reloads editor settings, then applies the step specific to that
        ' request.
        If DisplayState.IsFullScreen Then
            DisplayState.IsFullScreen = False
            MdiController.LoadEditorSettings()
            MdiController.ApplyCalibrationColors()
        End If
        If DisplayState.IsLayoutDirty Then
            DisplayState.IsLayoutDirty = False
            MdiController.LoadEditorSettings()
            MdiController.VerifyCalibrationBp()
        End If
        If DisplayState.EditorSettingsChanged Then
            DisplayState.EditorSettingsChanged = False
            MdiController.LoadEditorSettings()
        End If
        If DisplayState.CalibrationControlsChanged Then
            DisplayState.CalibrationControlsChanged = False
            MdiController.LoadEditorSettings()
            MdiController.RefreshCalibrationControls()
        End If
        ' PrintMode is reset to Null first in every case, so a command that throws or reconnects
        ' slowly is not replayed on the next cycle.
        Select Case DisplayState.PrintMode
            ' Query makes a single connection attempt. PollingActive is False while it runs and
            ' True again afterwards, whether or not the connection succeeded.
            Case DisplayState.CommunicationCommand.Query
                DisplayState.PrintMode = DisplayState.CommunicationCommand.Null
                PollingActive = False
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                If Not MdiController.ServerNodes(0).Connected Then
                    BitSequenceHelper.ConnectToServer(MdiController.ServerNodes(0))
                    CalibrationWindowLoader.ShowSplashLogo(True)
                    BitSequenceHelper.CheckAllDevicesStatus()
                    CalibrationWindowLoader.UpdateConnectionState()
                    If MdiController.ServerNodes(0).Connected Then
                        DisplayState.IsTooltipShown = True
                        VallaLin.CtrlWinClass.ComLanguage = True
                        hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(False)
                        MdiController.ElapsedTicks = Environment.TickCount
                        CalibrationWindowLoader.RefreshDevices()
                    End If
                End If
                MdiController.MdiForm.CommunicationLineEnabled = True
                MdiController.IsRemoteSessionOpen = True
                PollingActive = True
            ' Main differs from Query by disabling the main form and retrying the connection.
            Case DisplayState.CommunicationCommand.Main
                DisplayState.PrintMode = DisplayState.CommunicationCommand.Null
                MdiController.MdiForm.Enabled = False
                PollingActive = False
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                If Not MdiController.ServerNodes(0).Connected Then
                    ' Up to 30 attempts one second apart, so a server that never answers blocks
                    ' the UI thread for about 30 seconds before the form is re-enabled.
                    For sleepalittle = 1 To 30
                        BitSequenceHelper.ConnectToServer(MdiController.ServerNodes(0))
                        If MdiController.ServerNodes(0).Connected Then Exit For
                        Call System.Threading.Thread.Sleep(1000)
                    Next
                    CalibrationWindowLoader.ShowSplashLogo(True)
                    BitSequenceHelper.CheckAllDevicesStatus()
                    CalibrationWindowLoader.UpdateConnectionState()
                    If MdiController.ServerNodes(0).Connected Then
                        DisplayState.IsTooltipShown = True
                        VallaLin.CtrlWinClass.ComLanguage = True
                        hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(False)
                        MdiController.ElapsedTicks = Environment.TickCount
                        CalibrationWindowLoader.RefreshDevices()
                    End If
                End If
                MdiController.MdiForm.CommunicationLineEnabled = True
                MdiController.IsRemoteSessionOpen = True
                PollingActive = True
                MdiController.MdiForm.Enabled = True
            ' Closes an open connection, runs one forced round of communication tasks to update
            ' the windows, then resets potentiometer tables and calibration arrays. PollingActive
            ' is left as it was.
            Case DisplayState.CommunicationCommand.DisconnectPause
                DisplayState.PrintMode = DisplayState.CommunicationCommand.Null
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                If MdiController.ServerNodes(0).Connected Then
                    BitSequenceHelper.CloseCommunication()
                    BitSequenceHelper.ForceRefresh = True
                    BitSequenceHelper.RunCommunicationTasks(True)
                    BitSequenceHelper.ForceRefresh = False
                    DisplayState.IsTooltipShown = False
                    VallaLin.CtrlWinClass.ComLanguage = False
                    If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then MdiController.ServerNodes(0).ECTCommObj.OperationBackground.AddOperation("Closing communication")
                    MdiController.UpdateCommunicationStatus(4)
                    If MdiController.ServerNodes(0).ECTCommObj.log_is_enabled Then MdiController.ServerNodes(0).ECTCommObj.OperationBackground.RemoveLastOperation()
                    MdiController.UpdateServerIpLabel()
                    CalibrationWindowLoader.UpdateConnectionState()
                    CalibrationWindowLoader.ShowSplashLogo(True)
                    BitSequenceHelper.RefreshAllWindows()
                    BitSequenceHelper.ReloadPotentiometerTables(1100)
                    BitSequenceHelper.ResetCalibrationArrayControls()
                End If
                MdiController.MdiForm.CommunicationLineEnabled = True
                MdiController.IsRemoteSessionOpen = True
                'fine paused
            Case DisplayState.CommunicationCommand.Start
                ' Start drops any open connection and then reconnects with the same 30-attempt
                ' loop as Main, without refreshing the device list afterwards.
                DisplayState.PrintMode = DisplayState.CommunicationCommand.Null
                'inizio Conect
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                If MdiController.ServerNodes(0).Connected Then
                    BitSequenceHelper.CloseCommunication()
                    BitSequenceHelper.ForceRefresh = True
                    BitSequenceHelper.ForceRefresh = False
                    DisplayState.IsTooltipShown = False
                    VallaLin.CtrlWinClass.ComLanguage = False
                End If
                If Not MdiController.ServerNodes(0).Connected Then
                    For sleepalittle = 1 To 30
                        BitSequenceHelper.ConnectToServer(MdiController.ServerNodes(0))
                        If MdiController.ServerNodes(0).Connected Then Exit For
                        Call System.Threading.Thread.Sleep(1000)
                    Next
                    CalibrationWindowLoader.ShowSplashLogo(True)
                    BitSequenceHelper.CheckAllDevicesStatus()
                    CalibrationWindowLoader.UpdateConnectionState()
                    If MdiController.ServerNodes(0).Connected Then
                        DisplayState.IsTooltipShown = True
                        VallaLin.CtrlWinClass.ComLanguage = True
                        hMt90rerO9e4DGddxWvK.ManageAuthorizations.LoadPermissions(False)
                        MdiController.ElapsedTicks = Environment.TickCount
                    End If
                End If
                MdiController.MdiForm.CommunicationLineEnabled = True
                MdiController.IsRemoteSessionOpen = True
                PollingActive = True
        End Select

        ' Only one branch of this chain runs per cycle: a pending language change defers the
        ' window-state request, and both defer the device refreshes in the final branch.
        If DisplayState.IsTransparent Then
            DisplayState.IsTransparent = False
            MdiController.ChangeLanguage(DisplayState.BorderWidth)
        ElseIf DisplayState.IsSnapToGrid Then
            DisplayState.IsSnapToGrid = False
            Try
                ' And binds tighter than Or, so the state is changed only when exactly one of
                ' current and requested is Minimized. Minimized to Normal applies; Maximized to
                ' Normal does not, because neither state is Minimized.
                If MdiController.MdiForm.WindowState = FormWindowState.Minimized And Not GallaNor.ProcessAndWindowModule.NumeroInWindowState(DisplayState.RequestedWindowState) = FormWindowState.Minimized Or Not MdiController.MdiForm.WindowState = FormWindowState.Minimized And GallaNor.ProcessAndWindowModule.NumeroInWindowState(DisplayState.RequestedWindowState) = FormWindowState.Minimized Then
                    MdiController.MdiForm.WindowState = GallaNor.ProcessAndWindowModule.NumeroInWindowState(DisplayState.RequestedWindowState)
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Else
            ' The remote session is closed and any pending check is awaited before the controls
            ' are touched, then reopened; the same bracket is used for each device refresh below.
            If DisplayState.IsOverlay Then
                DisplayState.IsOverlay = False
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                WindowMessageNotifier.RefreshControlsForCalibrationChange(DisplayState.CalibrationData)
                CalibrationWindowLoader.UpdateConnectionState()
                MdiController.IsRemoteSessionOpen = True
            End If
            ' These three requests each stay set while the loader is active, the display is locked
            ' or suspended, or a dialog is open, and are retried on later cycles. Logs are asked
            ' to update before the device list is rebuilt.
            If DisplayState.DeviceRefreshRequested Then
                If Not CalibrationWindowLoader.IsActive And Not DisplayState.IsLocked And Not DisplayState.IsFormSuspended And Not MdiController.IsDialogOpen Then
                    DisplayState.DeviceRefreshRequested = False
                    If LogManager.GeneralLogActive Or LogManager.ManualLogActive Then
                        LogManager.RequestLogUpdate(False)
                    End If
                    If LogManager.FixedAreaLogActive Then
                        LogManager.RequestLogUpdate(True)
                    End If
                    MdiController.IsRemoteSessionOpen = False
                    BitSequenceHelper.WaitForPendingCheck()
                    CalibrationWindowLoader.RefreshDevices()
                    MdiController.IsRemoteSessionOpen = True
                End If
            End If
            If DisplayState.IsRightToLeft Then
                If Not CalibrationWindowLoader.IsActive And Not DisplayState.IsLocked And Not DisplayState.IsFormSuspended And Not MdiController.IsDialogOpen Then
                    DisplayState.IsRightToLeft = False
                    If LogManager.GeneralLogActive Or LogManager.ManualLogActive Then
                        LogManager.RequestLogUpdate(False)
                    End If
                    If LogManager.FixedAreaLogActive Then
                        LogManager.RequestLogUpdate(True)
                    End If
                    MdiController.IsRemoteSessionOpen = False
                    BitSequenceHelper.WaitForPendingCheck()
                    CalibrationWindowLoader.RefreshDevices()
                    MdiController.IsRemoteSessionOpen = True
                End If
            End If
            If DisplayState.DeviceListChanged Then
                If Not CalibrationWindowLoader.IsActive And Not DisplayState.IsLocked And Not DisplayState.IsFormSuspended And Not MdiController.IsDialogOpen Then
                    DisplayState.DeviceListChanged = False
                    If LogManager.GeneralLogActive Or LogManager.ManualLogActive Then
                        LogManager.RequestLogUpdate(False)
                    End If
                    If LogManager.FixedAreaLogActive Then
                        LogManager.RequestLogUpdate(True)
                    End If
                    MdiController.IsRemoteSessionOpen = False
                    BitSequenceHelper.WaitForPendingCheck()
                    CalibrationWindowLoader.RefreshDevices()
                    MdiController.IsRemoteSessionOpen = True
                End If
            End If
            ' While IsTopMost is set, each cycle only waits for pending checks; otherwise, with
            ' the session open, it runs the communication tasks, passing whether a connection is
            ' up.
            If DisplayState.IsTopMost Then
                MdiController.IsRemoteSessionOpen = False
                BitSequenceHelper.WaitForPendingCheck()
                MdiController.IsRemoteSessionOpen = True
            ElseIf MdiController.IsRemoteSessionOpen Then
                BitSequenceHelper.RunCommunicationTasks(DisplayState.IsTooltipShown)
            End If
        End If
' Every path out of the method after the guard is set ends here, including the z-order GoTo, so
' the guard is cleared for the next cycle.
EndRefresh:
        RefreshInProgress = False
    End Sub
#End Region
#Region "Dichiarazione models pannelli generali"

    ''' <summary>
    ''' Reacts only to a moved splitter of the docking side in use (Top when bottom-docked, Left
    ''' when right-docked) and skips the redraw while it is hidden; the cached value is updated even
    ''' then.
    ''' </summary>
    Public Sub UpdateSplitterPosition()
        If MdiController.MdiForm.FixedScreensExpandableSplitter.Expanded Then
            If CType(MdiController.MdiForm.FixedScreensExpandableSplitter, Splitter).Dock = DockStyle.Bottom And Not MdiController.MdiForm.FixedScreensExpandableSplitter.Top = SplitterTop Then
                SplitterTop = MdiController.MdiForm.FixedScreensExpandableSplitter.Top
                If MdiController.MdiForm.FixedScreensExpandableSplitter.Visible Then
                    RefreshPageLayout()
                    DisplayWorkspaceModule.RedrawWorkspace()
                End If
            ElseIf CType(MdiController.MdiForm.FixedScreensExpandableSplitter, Splitter).Dock = DockStyle.Right And Not MdiController.MdiForm.FixedScreensExpandableSplitter.Left = SplitterLeft Then
                SplitterLeft = MdiController.MdiForm.FixedScreensExpandableSplitter.Left
                If MdiController.MdiForm.FixedScreensExpandableSplitter.Visible Then
                    RefreshPageLayout()
                    DisplayWorkspaceModule.RedrawWorkspace()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Restores focus inside the active window when nothing in its content panel has it: the first
    ''' selected potentiometer when the link is enabled, then the controls behind any value writers.
    ''' It then applies a pending scroll.
    ''' </summary>
    Public Sub ApplyPendingScroll()
        Dim activeIndex As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        If activeIndex > -1 Then
            If DeviceLinkModule.LinkEnabled Then
                ' Only the first selected potentiometer in the dictionary's enumeration order gets
                ' focus.
                If DisplayState.DisplayForms(activeIndex).ContentPanel.ActiveControl Is Nothing Then
                    For Each ctw As VallaLin.CtrlWinClass In DisplayState.ControlCache(activeIndex).Values
                        If ctw.Selected Then
                            If ctw.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                DisplayState.DisplayForms(activeIndex).FocusPotentiometer(ctw)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            If DisplayState.DisplayForms IsNot Nothing Then
                If DisplayState.DisplayForms.Length > activeIndex Then
                    If DisplayState.DisplayForms(activeIndex).HasValueWriters() Then
                        If DisplayState.DisplayForms(activeIndex).ContentPanel.ActiveControl Is Nothing Then
                            For Each writer As KeyValuePair(Of String, ValueWriterClass) In DisplayState.DisplayForms(activeIndex).ValueWriters
                                ' Each writer's text box Tag holds the key used to find its
                                ' control; every writer is focused in turn, so the last one
                                ' enumerated ends up with focus.
                                Dim ms1 As String = Convert.ToString(writer.Value.EditFreedomTextBox.Tag)
                                Dim b_ok As Boolean = False
                                Dim ctw2 As VallaLin.CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(ms1, b_ok)
                                DisplayState.DisplayForms(activeIndex).FocusPotentiometer(ctw2)
                            Next
                        End If
                    End If
                End If
            End If
        End If
        ' Only the sign of ScrollDelta is used, so any accumulated amount becomes one step:
        ' positive sends 107 and negative sends 109. The delta is cleared even when no window is
        ' active, so scrolling does not carry over.
        If DisplayState.ScrollDelta <> 0 Then
            If activeIndex > -1 Then
                If DeviceLinkModule.LinkEnabled Then
                    If activeIndex > -1 Then
                        If Math.Sign(DisplayState.ScrollDelta) = 1 Then
                            DisplayState.DisplayForms(activeIndex).ProcessKeyForSelection(107)
                        ElseIf Math.Sign(DisplayState.ScrollDelta) = -1 Then
                            DisplayState.DisplayForms(activeIndex).ProcessKeyForSelection(109)
                        End If
                    End If
                End If
            End If
            DisplayState.ScrollDelta = 0
        End If
    End Sub
    ''' <summary>
    ''' Sets each page tab's tooltip from the number of loaded windows whose Subtitle equals the tab
    ''' name. When RefreshCounter is 1 it also lays out the selected page's container and hides all
    ''' others. Each tab has its own Try so one failure does not stop the rest.
    ''' </summary>
    Public Sub UpdateTabTooltipsAndLayout()
        Try
            ' setta la Tooltip con il conteggio delle finestre caricate
            For Each stt As SuperTabItem In MdiController.MdiForm.PagesTabStrip.Tabs
                Try
                    Dim bi% = 0
                    Dim j1 As Short
                    For j1 = 0 To UBound(DisplayState.FormStates)
                        If DisplayState.FormStates(j1).Loaded Then
                            If DisplayState.DisplayForms(j1).Subtitle = stt.Name Then
                                bi = bi + 1
                            End If
                        End If
                    Next
                    ' For example, a tab "Main" whose container has 3 bars and which holds 2
                    ' loaded windows gets the tooltip "Main (3,2)" here, or "Main (2)" in the
                    ' other branch.
                    If (DisplayState.RefreshCounter = 1) Then
                        Dim tabContainer = CalibrationWindowLoader.FindTabByPageKey(stt.Name)
                        If stt.Tooltip <> stt.Name & " (" & tabContainer.GetBarManager().Bars.Count & "," & bi & ")" Then
                            stt.Tooltip = stt.Name & " (" & tabContainer.GetBarManager().Bars.Count & "," & bi & ")"
                        End If
                        If Not DisplayState.TabContainers Is Nothing Then
                            Dim selectedKey As String = ActiveTabTracker.GetSelectedPageKey()
                            For i% = 0 To (DisplayState.TabContainers.Count - 1)
                                If DisplayState.TabContainers(i%).PageKey = selectedKey Then
                                    If DisplayState.RefreshCounter = 1 Then
                                        ' The container is moved only when its Top differs from
                                        ' the tab strip's bottom, so a placed container is not
                                        ' laid out again on every cycle. Its height reaches down
                                        ' to the main status strip.
                                        If Not DisplayState.TabContainers(i%).Top = MdiController.MdiForm.PagesTabStrip.Top + MdiController.MdiForm.PagesTabStrip.Height Then
                                            Try
                                                DisplayState.TabContainers(i%).Dock = System.Windows.Forms.DockStyle.None
                                                DisplayState.TabContainers(i%).Top = MdiController.MdiForm.PagesTabStrip.Top + MdiController.MdiForm.PagesTabStrip.Height
                                                DisplayState.TabContainers(i%).Height = MdiController.MdiForm.MainStatusStrip.Top - (MdiController.MdiForm.PagesTabStrip.Top + MdiController.MdiForm.PagesTabStrip.Height)
                                                DisplayState.TabContainers(i%).Left = 0
                                                DisplayState.TabContainers(i%).Width = MdiController.MdiForm.PagesTabStrip.Width
                                                DisplayState.TabContainers(i%).Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                                                DisplayState.TabContainers(i%).Visible = True
                                                For Each item As DevComponents.DotNetBar.Bar In DisplayState.TabContainers(i%).GetBarManager().Bars
                                                    item.RecalcLayout()
                                                Next
                                            Catch ex As Exception
                                                SuperDebugPrint(ex.Message)
                                            End Try
                                        End If
                                    Else
                                        DisplayState.TabContainers(i%).Visible = False
                                    End If
                                Else
                                    DisplayState.TabContainers(i%).Visible = False
                                End If
                            Next
                        End If
                    Else
                        If stt.Tooltip <> stt.Name & " (" & bi & ")" Then
                            stt.Tooltip = stt.Name & " (" & bi & ")"
                        End If
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' While GetFreezeRayStatus is True the main form stays disabled, a Query is requested if no
    ''' connection is up, the general log is started, and a beep plays at most every 3 seconds.
    ''' </summary>
    Public Sub UpdateCommunicationAlarm()
        If GetFreezeRayStatus() Then
            If MdiController.MdiForm.Enabled Then
                MdiController.MdiForm.Enabled = False
            End If
            If Not DisplayState.IsTooltipShown Then
                DisplayState.PrintMode = DisplayState.CommunicationCommand.Query
            End If
            If Not LogManager.GeneralLogActive Then
                LogManager.ToggleGeneralLog()
                MdiController.ElapsedTicks = Environment.TickCount
            Else
                ' ElapsedTicks is also reset when the log starts and after each connect, so the
                ' first beep comes at least 3000 ms after those events; TickCount differences stay
                ' correct across its sign wrap.
                If Environment.TickCount - MdiController.ElapsedTicks > 3000 Then
                    Try
                        My.Computer.Audio.Play(My.Resources.Beep, AudioPlayMode.Background)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                    MdiController.ElapsedTicks = Environment.TickCount
                End If
            End If
        Else
            If Not MdiController.MdiForm.Enabled Then
                MdiController.MdiForm.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' These helpers set a toolbar button's caption from the menu text lookup, adding " On" in the
    ''' running state, together with the matching image.
    ''' </summary>
    Public Sub SetLogF3Running()
        MdiController.MdiForm.LogF3CommandText = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_F3") & " On"
        MdiController.MdiForm.LogF3CommandImage = My.Resources.ClockWorking
    End Sub
    Public Sub SetLogF3Stopped()
        MdiController.MdiForm.LogF3CommandText = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_F3") & ""
        MdiController.MdiForm.LogF3CommandImage = My.Resources.ClockStill
    End Sub
    Public Sub SetLogFixedAreaButton()
        MdiController.MdiForm.LogFixedAreaCommand.Text = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_LOGFIXEDAREAVALUES") & ""
        MdiController.MdiForm.LogFixedAreaCommand.Image = My.Resources.ClockStill
    End Sub
    Public Sub SetManualLogRunning()
        MdiController.MdiForm.LogManMainCommandText = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_MANLOG") & " On"
        MdiController.MdiForm.LogManMainCommandImage = My.Resources.fotogrammiATTIVO2
    End Sub
    Public Sub SetManualLogStopped()
        MdiController.MdiForm.LogManMainCommandText = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_MANLOG") & ""
        MdiController.MdiForm.LogManMainCommandImage = My.Resources.fotogrammi2
    End Sub
    ''' <summary>
    ''' The " On" caption is set only while the device link is enabled; the image changes either
    ''' way.
    ''' </summary>
    Public Sub SetPotentiometerUnlocked()
        If DeviceLinkModule.LinkEnabled Then MdiController.MdiForm.PotCommandText = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_F4") & ": On"
        MdiController.MdiForm.PotCommandImage = My.Resources.lock_open_G2
    End Sub
    Public Sub SetPotentiometerLocked()
        MdiController.MdiForm.PotCommandText = MenuItemLookup.ResolveMenuItem(frmMDI.Name, "BUTTON_F4") & ""
        MdiController.MdiForm.PotCommandImage = My.Resources.lock_R2
    End Sub
    ''' <summary>
    ''' A windowIndex below zero (the default -1) applies the level to every cached control; any
    ''' other value limits it to that window's controls.
    ''' </summary>
    Public Sub SetSmoothingLevel(ByVal smoothingLevel As Integer, Optional ByVal windowIndex As Integer = -1)
        For Each dic As Dictionary(Of Integer, VallaLin.CtrlWinClass) In DisplayState.ControlCache.Values
            For Each win As VallaLin.CtrlWinClass In dic.Values
                If windowIndex < 0 Or windowIndex = win.windowindex Then
                    win.SmoothingLevel = smoothingLevel
                End If
            Next
        Next
    End Sub
#End Region
#Region "Dichiarazione subs pannelli generali"
    ''' <summary>
    ''' The message registration comes before the ClsWindowMessaging instance is created and kept in
    ''' WindowMessaging.
    ''' </summary>
    Public Sub RegisterWindowMessages()
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        '///Richiesta Aggiornamento tutte le finestre caricate
        WindowMessaging = New ClsWindowMessaging()
    End Sub
    ''' <summary>
    ''' Saves the workspace and turns off export before closing anything, so the saved layout still
    ''' lists every window. A window whose closing handler cancels stops the loop and sets cancel;
    ''' windows closed before it stay closed and the shutdown steps below are skipped.
    ''' </summary>
    Public Sub CloseAllWindows(ByVal sender As Object, ByRef cancel As Boolean)
        DisplayWorkspaceModule.SaveWorkspace()
        DisplayWorkspaceModule.ExportRequested = False
        For j1 As Short = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(j1).Loaded Then
                Dim mmk As Boolean = False
                ' Windows with no child kind always close; others close only when they are not
                ' docked or are not real children.
                If Not DisplayState.DisplayForms(j1).GetChildKind() = CalibrationWindowLoader.WindowResult.None Then
                    mmk = Not DisplayState.DisplayForms(j1).IsDocked() Or Not DisplayState.FormStates(j1).RealChild
                End If
                If DisplayState.DisplayForms(j1).GetChildKind() = CalibrationWindowLoader.WindowResult.None Or mmk Then
                    ' ApplicationExitCall is passed so each window's closing logic sees an
                    ' application exit rather than a user close.
                    Dim fcea As New System.Windows.Forms.FormClosingEventArgs(CloseReason.ApplicationExitCall, False)
                    DisplayState.DisplayForms(j1).OnFormClosing(sender, fcea)
                    If fcea.Cancel Then
                        cancel = True
                        Exit For
                    End If
                    DisplayState.DisplayForms(j1).CloseWindow()
                    CalibrationWindowLoader.RunStartupChecks()
                End If
            End If
        Next
        If cancel = True Then Exit Sub
        ' The poll stopwatch is stopped and pending checks are awaited before all logs stop, so no
        ' check is still running when logging ends.
        BitSequenceHelper.PollStopwatch.Stop()
        BitSequenceHelper.WaitForPendingCheck()
        LogManager.StopAllLogs()
        If GetFreezeRayStatus() Then
            Try
                ' WaitToComplete blocks until the sound ends, so it plays in full before shutdown
                ' continues.
                My.Computer.Audio.Play(My.Resources.ErrorSound, AudioPlayMode.WaitToComplete)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Tears down in order: the poll timer is disposed first so no cycle runs against objects being
    ''' released, then communication, dialogs, data sets and workspace save, then the remote
    ''' starters and file handles.
    ''' </summary>
    Public Sub DisposeResources()
        PollTimer.Dispose()
        If DisplayState.IsTooltipShown Then
            BitSequenceHelper.CloseCommunication()
        End If

        If MdiController.PropertiesForm IsNot Nothing Then
            MdiController.PropertiesForm.Visible = False
            MdiController.PropertiesForm.Pialla()
            MdiController.PropertiesForm.DisabilitaTimer()
        End If

        MdiController.LanguageDataSet.Dispose()
        MdiController.MenuDataSet.Dispose()
        DisplayWorkspaceModule.SaveWorkspace()

        ' Moves the z-order state from 3 to 4 after dropping the topmost state; other states are
        ' left alone.
        If DisplayState.ZOrder = 3 Then
            WindowMessageNotifier.SetTopMostState(0)
            DisplayState.ZOrder = 4
        End If

        MdiController.CalibrationEditor.Dispose()
        MdiController.DeviceScanner.Dispose()
        MdiController.DeviceXmlStore.Dispose()

        ' Each remote teardown step has its own Try so a failure in one still lets the others run.
        Try
            MdiController.RemoteDeviceStarter.EndRemoting()
        Catch
        End Try
        Try
            MdiController.RemoteDeviceStarter.Dispose()
        Catch
        End Try
        Try
            MdiController.RemoteDeviceStarter = Nothing
        Catch
        End Try
        Try
            MdiController.RemoteDeviceManager = Nothing
        Catch
        End Try
        Try
            MdiController.RemoteAgentStarter.EndRemoting()
        Catch
        End Try
        Try
            MdiController.RemoteAgentStarter.Dispose()
        Catch
        End Try
        Try
            MdiController.RemoteAgentStarter = Nothing
        Catch
        End Try
        Try
            MdiController.RemoteAgent = Nothing
        Catch
        End Try

        MdiController.ServerNodes(0).ECTCommObj.Dispose()
        MdiController.AboutDialog.Dispose()
        ' With no arguments, FileClose closes every file opened through the Visual Basic FileOpen
        ' function.
        FileClose()
    End Sub
    ''' <summary>
    ''' Presses arriving within 100 ms of the last accepted one are ignored entirely. Function,
    ''' Space and Insert keys act only when some window is loaded; Ctrl+Tab and Alt+D work
    ''' regardless.
    ''' </summary>
    Public Sub OnMainKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Ignored presses do not update PausedTicks: with a key accepted at 5000, one at 5050 is
        ' dropped and one at 5120 is accepted, since 5120 - 5000 = 120.
        If My.Computer.Clock.TickCount - DisplayState.PausedTicks > 100 Then
            Dim su_qualche_display As Boolean = False
            Dim j1% = 0
            For j1% = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(j1).Loaded Then
                    su_qualche_display = True
                    Exit For
                End If
            Next
            If su_qualche_display Then
                Select Case e.KeyCode
                    Case Keys.F2
                        HandleF2Key()
                    Case Keys.F3
                        LogManager.ToggleGeneralLog()
                    Case Keys.F4
                        BitSequenceHelper.RunPeriodicUpdate()
                    Case Keys.Space
                        HandleSpaceKey()
                    Case Keys.F5
                        DeviceVersionUpdater.WriteDeviceVersion()
                    Case Keys.F10
                        LogManager.RequestInstantLogText()
                    Case Keys.Insert
                        LogManager.EnableManualSingleRow()
                    Case Keys.F6
                    Case Keys.F7
                    Case Keys.F8
                    Case Keys.F9
                End Select
            End If
            If e.KeyCode = Keys.Tab Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    SelectNextTab()
                End If
            End If
            If e.KeyCode = Keys.D Then
                If My.Computer.Keyboard.AltKeyDown Then
                    ActiveTabTracker.ShowDiagnostics(sender, Nothing)
                End If
            End If
            DisplayState.PausedTicks = My.Computer.Clock.TickCount
        End If

    End Sub
    ''' <summary>
    ''' Moves to the next tab and wraps to the first when the last tab is selected; with one tab or
    ''' none it does nothing.
    ''' </summary>
    Public Sub SelectNextTab()
        SuperDebugPrint("avanza tab")
        If PageTabStrip.Tabs.Count > 1 Then
            If ActiveTabTracker.GetSelectedPageKey() = PageTabStrip.Tabs.Item(PageTabStrip.Tabs.Count - 1).Name Then
                Try
                    PageTabStrip.SelectedTab = CType(PageTabStrip.Tabs.Item(0), SuperTabItem)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

            Else
                Try
                    PageTabStrip.SelectNextTab()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Space only toggles blinking while the general log is running.
    ''' </summary>
    Public Sub HandleSpaceKey()
        If Not LogManager.GeneralLogActive Then Exit Sub
        LogManager.ToggleLogBlink()
    End Sub
    ''' <summary>
    ''' F2 commits calibration changes unless MdiController.IsStopwatchRecent reports a recent
    ''' action; ToggleCommunicationState uses the same check.
    ''' </summary>
    Public Sub HandleF2Key()
        If MdiController.IsStopwatchRecent() Then Exit Sub
        PotentiometerCalibrationModule.CommitCalibrationChanges()

    End Sub
    ''' <summary>
    ''' Only sets PrintMode; the connect or pause itself runs in the next RefreshCalibrationState,
    ''' and a connection is treated as up when IsTooltipShown is True.
    ''' </summary>
    Public Sub ToggleCommunicationState()
        If MdiController.IsStopwatchRecent() Then Exit Sub
        If Not DisplayState.IsTooltipShown Then
            DisplayState.PrintMode = DisplayState.CommunicationCommand.Query
        Else
            DisplayState.PrintMode = DisplayState.CommunicationCommand.DisconnectPause
        End If
    End Sub
    ''' <summary>
    ''' IsDialogOpen is restored to its previous value rather than False, so a dialog shown from
    ''' inside another keeps the outer one marked open; while it is set, device refreshes are
    ''' deferred.
    ''' </summary>
    Public Sub ShowMainDialog()
        Dim previousDialogState As Boolean = MdiController.IsDialogOpen
        MdiController.IsDialogOpen = True
        MdiController.AboutDialog.ShowDialog(frmMDI)
        MdiController.IsDialogOpen = previousDialogState

    End Sub
    ''' <summary>
    ''' Only Enter searches. Each press searches forward from the last match and then wraps from the
    ''' start up to that match, comparing the uppercased factory name, title and description with
    ''' Like; found is set and the window activated on a hit.
    ''' </summary>
    Public Sub SearchVariableOnEnter(ByVal searchText As String, ByVal e As KeyEventArgs, ByRef found As Boolean)
        Dim searchPattern As String
        Dim cjw As Short = -1
        found = False
        Dim previousIndex As Integer
        Dim candidates As New List(Of VallaLin.CtrlWinClass)
        ' The candidates are clones taken fresh on every call in dictionary enumeration order, so
        ' SearchIndex stays meaningful only while the cached controls do not change between
        ' presses.
        For Each cd As Dictionary(Of Integer, VallaLin.CtrlWinClass) In DisplayState.ControlCache.Values
            For Each ctw As VallaLin.CtrlWinClass In cd.Values
                candidates.Add(CType(ctw.Clone(), VallaLin.CtrlWinClass))
            Next
        Next
        Select Case e.KeyCode
            Case Keys.Enter
                previousIndex = SearchIndex
                ' The text is trimmed and uppercased to match the uppercased fields, then passed
                ' through CommonHelpers.EscapeLikePattern before use with Like.
                searchPattern = CommonHelpers.EscapeLikePattern(UCase(Trim(searchText)))
                Dim startIndex As Integer = SearchIndex + 1
                If startIndex < 0 Then startIndex = 0
                ' SearchIndex itself is the loop variable; it is restored below, so its value
                ' after the loop does not matter.
                For SearchIndex = startIndex To candidates.Count - 1
                    Dim ctw As VallaLin.CtrlWinClass = candidates.Item(SearchIndex)
                    If UCase(ctw.VarAddressAndSize.VarSource.FactoryName) Like searchPattern Then
                        cjw = SearchIndex
                        Exit For
                    End If
                    If UCase(ctw.CustomTitle) Like searchPattern Then
                        cjw = SearchIndex
                        Exit For
                    End If
                    If UCase(ctw.CustomDescription) Like searchPattern Then
                        cjw = SearchIndex
                        Exit For
                    End If
                Next
                ' The wrap pass scans 0 to previousIndex inclusive. With 5 candidates, matches at
                ' 1 and 4 and SearchIndex 2, Enter finds 4; the next Enter finds nothing after 4
                ' and wraps to find 1. Starting from -1, the wrap pass ends at once.
                If cjw = -1 Then
                    For SearchIndex = 0 To candidates.Count - 1
                        If SearchIndex > previousIndex Then Exit For
                        Dim ctw As VallaLin.CtrlWinClass = candidates.Item(SearchIndex)
                        If UCase(ctw.VarAddressAndSize.VarSource.FactoryName) Like searchPattern Then
                            cjw = SearchIndex
                            Exit For
                        End If
                        If UCase(ctw.CustomTitle) Like searchPattern Then
                            cjw = SearchIndex
                            Exit For
                        End If
                        If UCase(ctw.CustomDescription) Like searchPattern Then
                            cjw = SearchIndex
                            Exit For
                        End If
                    Next
                End If
                ' A miss leaves SearchIndex where it was, so the next press repeats the same
                ' search range.
                SearchIndex = previousIndex
                If Not cjw < 0 Then
                    For i36 As Integer = 0 To candidates.Count - 1
                        If i36 = cjw Then
                            Dim ctw As VallaLin.CtrlWinClass = candidates.Item(i36)
                            SearchIndex = cjw
                            ActivateWindow(ctw)
                            found = True
                            Exit For
                        End If
                    Next
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Hides every window, switches to the tab named by the target's Subtitle, and selects the
    ''' control only in normal communication mode; other modes stop after the tab switch.
    ''' </summary>
    Public Sub ActivateWindow(ByVal ctw As VallaLin.CtrlWinClass)
        Dim i2 As Integer
        For i% = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(i%)
        Next
        i2 = ctw.windowindex
        ' Windows with an empty Subtitle belong to no tab, so no tab is selected for them.
        If Not DisplayState.DisplayForms(i2).Subtitle = "" Then
            PageTabStrip.SelectedTab = PageTabStrip.Tabs.Item(DisplayState.DisplayForms(i2).Subtitle)
            PageTabStrip.RecalcLayout()
        End If
        Select Case DisplayState.FormStates(i2).Sottomodalita_comunicazione
            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_NORMALE
                ' RealChild decides the second SelectControl argument: True for real child
                ' windows, False otherwise.
                If DisplayState.FormStates(i2).RealChild Then
                    DisplayState.DisplayForms(i2).SelectControl(ctw, True)
                Else
                    DisplayState.DisplayForms(i2).SelectControl(ctw, False)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region
    ''' <summary>
    ''' Prompts until the user cancels, enters an empty name, or gives a valid name not already used
    ''' by a tab; invalid or duplicate names simply prompt again.
    ''' </summary>
    Public Sub OpenNewPage(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bsnej() As String = {}
        Dim cndh As Boolean
        Dim pageName As String = ""
        Do
            pageName = CommonHelpers.ShowInputBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, 6, bsnej, "", "", cndh, False)
            If pageName = "" Or cndh Then Exit Sub
            If IsValidPageName(pageName) And Not pageName = "" And Not PageTabStrip.Tabs.Contains(pageName) Then
                Dim i1 As SuperTabItem
                i1 = New SuperTabItem
                i1.Name = pageName
                i1.Text = pageName
                i1.TabFont = New System.Drawing.Font(PageTabStrip.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))
                i1.SelectedTabFont = New System.Drawing.Font(PageTabStrip.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))
                i1.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Blue
                AddHandler i1.DoubleClick, AddressOf OnTabDoubleClick
                PageTabStrip.Tabs.Add(i1)
                MdiController.RegisterPage(i1.Name)
                ' Close buttons appear only when more than one visible tab exists; the hidden tab
                ' is left out of the count.
                If CountVisibleTabs() > 1 Then
                    PageTabStrip.CloseButtonOnTabsVisible = True
                Else
                    PageTabStrip.CloseButtonOnTabsVisible = False
                End If
                PageTabStrip.SelectedTab = i1
                Exit Do
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Tab count without the hidden tab: three tabs including the hidden one give 2.
    ''' </summary>
    Public Function CountVisibleTabs() As Integer
        Dim nt As Integer = PageTabStrip.Tabs.Count
        If PageTabStrip.Tabs.Contains(GetHiddenTabName()) Then
            nt -= 1
        End If
        Return nt
    End Function
    ''' <summary>
    ''' Fixed name of the hidden tab; EnsureHiddenTab creates a tab with this name, and the tab
    ''' counts and page-visibility logic treat windows with this Subtitle specially.
    ''' </summary>
    Public Function GetHiddenTabName() As String
        Return "___hfWhT___"
    End Function
    ''' <summary>
    ''' Creates the hidden tab only if it is missing, so repeated calls add nothing and always
    ''' return the same name. Close buttons are switched off when it is added.
    ''' </summary>
    Public Function EnsureHiddenTab() As String
        If Not PageTabStrip.Tabs.Contains(GetHiddenTabName()) Then
            Dim i1 As SuperTabItem
            i1 = New SuperTabItem
            i1.Name = GetHiddenTabName()
            i1.Text = GetHiddenTabName()
            i1.TabFont = New System.Drawing.Font(PageTabStrip.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))
            i1.SelectedTabFont = New System.Drawing.Font(PageTabStrip.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))
            i1.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Blue
            i1.Visible = False
            AddHandler i1.DoubleClick, AddressOf OnTabDoubleClick
            PageTabStrip.Tabs.Add(i1)
            MdiController.RegisterPage(i1.Name)
            PageTabStrip.CloseButtonOnTabsVisible = False
        End If
        Return GetHiddenTabName()
    End Function
    Public Sub OnTabDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RenameTab(CType(sender, SuperTabItem))
    End Sub
    ''' <summary>
    ''' A rename applies only to a valid, non-empty name that no tab uses and only when not
    ''' cancelled; otherwise nothing changes and no second prompt follows. The tab's Text and Name,
    ''' its container's PageKey and the Subtitle of every loaded window on it are updated together
    ''' so they keep matching.
    ''' </summary>
    Public Sub RenameTab(ByRef tabItem As SuperTabItem)
        Dim oldName As String = tabItem.Text
        Dim tabContainer As UserControlTabContainer = CalibrationWindowLoader.FindTabByPageKey(tabItem.Name)
        Dim bsnej() As String = {}
        Dim cndh As Boolean
        Dim newName As String = CommonHelpers.ShowInputBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, 7, bsnej, tabItem.Name, "", cndh, False)
        If IsValidPageName(newName) And Not cndh And Not newName = "" And Not PageTabStrip.Tabs.Contains(newName) Then
            tabItem.Text = newName
            tabItem.Name = newName
            PageTabStrip.SelectedTab = tabItem
            tabContainer.PageKey = newName
            For j1% = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(j1).Loaded Then
                    If DisplayState.DisplayForms(j1).Subtitle = oldName Then
                        DisplayState.DisplayForms(j1).Subtitle = newName
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Pauses polling and the refresh timer, waits for pending checks, then shows the selected
    ''' page's windows and hides the others, and finally restores both previous states. The sender
    ''' is disabled meanwhile so a second selection cannot start during the switch.
    ''' </summary>
    Public Sub OnTabSelectionChanged(ByVal sender As Control, ByVal e As Object, ByVal args As DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs)
        sender.Enabled = False
        Dim wasPolling As Boolean = PollingActive : PollingActive = False
        Dim timerWasEnabled As Boolean = RefreshTimer.Enabled : RefreshTimer.Enabled = False
        GallaNor.TimeModule.msPause(10)
        BitSequenceHelper.WaitForPendingCheck()
        ' While a workspace restore is running the visibility pass is skipped, and the sender and
        ' polling state are still restored below.
        If Not DisplayWorkspaceModule.IsRestoringWorkspace Then
            RefreshPageLayout()
            ' Windows with no Subtitle and windows on the hidden tab are never hidden here; they
            ' belong to every page.
            For j1% = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(j1).Loaded Then
                    If Not DisplayState.DisplayForms(j1).Subtitle = "" And Not DisplayState.DisplayForms(j1).Subtitle = ActiveTabTracker.GetSelectedPageKey() And Not DisplayState.DisplayForms(j1).Subtitle = GetHiddenTabName() Then
                        DisplayState.DisplayForms(j1).SetPageVisible(False)
                    End If
                End If
            Next
            For j1% = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(j1).Loaded Then
                    If DisplayState.DisplayForms(j1).Subtitle = ActiveTabTracker.GetSelectedPageKey() Or DisplayState.DisplayForms(j1).Subtitle = GetHiddenTabName() Then
                        ' With RefreshCounter 1 a window is shown only if the selected page's
                        ' container has a bar for it, and a hidden bar is made visible and laid
                        ' out first; otherwise the window is simply made visible.
                        If DisplayState.RefreshCounter = 1 Then
                            Dim tabContainer As UserControlTabContainer = CalibrationWindowLoader.FindTabByPageKey(ActiveTabTracker.GetSelectedPageKey())
                            Dim bar1 As DevComponents.DotNetBar.Bar = tabContainer.GetBarFromWindowIndex(j1%)
                            If Not bar1 Is Nothing Then
                                If Not bar1.Visible Then
                                    bar1.Visible = True
                                    bar1.RecalcLayout()
                                    bar1.Refresh()
                                    DisplayState.DisplayForms(j1%).SetPageVisible(True)
                                    DisplayState.DisplayForms(j1%).SetSelected(True)
                                Else
                                    DisplayState.DisplayForms(j1%).SetPageVisible(True)
                                    DisplayState.DisplayForms(j1%).SetSelected(True)
                                End If
                            End If
                        Else
                            DisplayState.DisplayForms(j1%).SetPageVisible(True)
                        End If
                    End If
                End If
            Next
            ActiveTabTracker.RefreshActiveTab()
            CalibrationWindowLoader.UpdateBackground(My.Resources.logo_200_2015)
            DisplayWorkspaceModule.RedrawWorkspace()
            ActiveTabTracker.RefreshActiveTab()
            CalibrationWindowLoader.UpdateBackground(My.Resources.logo_200_2015)
        End If
        PollingActive = wasPolling : RefreshTimer.Enabled = timerWasEnabled
        sender.Enabled = True
    End Sub
    ''' <summary>
    ''' Sizes the selected page's tab container to fill the space under the tab strip and hides
    ''' every other container; RefreshCounter values other than 1 hide even the selected one. The
    ''' active container is then fitted inside ContentPanel.
    ''' </summary>
    Public Sub RefreshPageLayout()
        If Not PageTabStrip Is Nothing Then
            PageTabStrip.Visible = True
            PageTabStrip.Refresh()
            PageTabStrip.RecalcLayout()
            PageTabStrip.Refresh()
            If Not DisplayState.TabContainers Is Nothing Then
                Dim page_key As String = ActiveTabTracker.GetSelectedPageKey()
                For j1% = 0 To (DisplayState.TabContainers.Count - 1)
                    If DisplayState.TabContainers(j1%).PageKey = page_key Then
                        If DisplayState.RefreshCounter = 1 Then
                            Try
                                DisplayState.TabContainers(j1%).Dock = System.Windows.Forms.DockStyle.None
                                DisplayState.TabContainers(j1%).Top = PageTabStrip.Top + PageTabStrip.Height
                                ' IsTransferBusy also decides in ApplyFixedScreensLayout whether
                                ' the fixed-screens container is shown, so here it chooses whether
                                ' the container must leave room for the splitter.
                                If MdiController.IsTransferBusy Then
                                    If SideSplitter.Expanded Then
                                        If CType(SideSplitter, Splitter).Dock = DockStyle.Bottom Then
                                            DisplayState.TabContainers(j1%).Left = PageTabStrip.Left
                                            DisplayState.TabContainers(j1%).Width = PageTabStrip.Width
                                            ' For example, a tab strip at Top 30 with Height 25
                                            ' and a splitter at Top 400 gives a container height
                                            ' of 400 - 30 - 25 = 345.
                                            DisplayState.TabContainers(j1%).Height = SideSplitter.Top - PageTabStrip.Top - PageTabStrip.Height
                                        ElseIf CType(SideSplitter, Splitter).Dock = DockStyle.Right Then
                                            DisplayState.TabContainers(j1%).Left = PageTabStrip.Left
                                            Dim BottomMax As Integer
                                            If UpperStatusStrip.Visible Then
                                                BottomMax = UpperStatusStrip.Top
                                            Else
                                                BottomMax = LowerStatusStrip.Top
                                            End If
                                            DisplayState.TabContainers(j1%).Height = BottomMax - (PageTabStrip.Top + PageTabStrip.Height)
                                            ' With the splitter docked right, the width gives up
                                            ' the splitter and content panel: a 1000 px strip, a 5
                                            ' px splitter and a 300 px panel leave 695.
                                            DisplayState.TabContainers(j1%).Width = PageTabStrip.Width - SideSplitter.Width - ContentPanel.Width
                                        End If
                                    Else
                                        ' A collapsed bottom splitter puts the container at Top 0,
                                        ' overriding the Top set above, and keeps 50 px clear
                                        ' above the splitter.
                                        If CType(SideSplitter, Splitter).Dock = DockStyle.Bottom Then
                                            DisplayState.TabContainers(j1%).Width = PageTabStrip.Width
                                            DisplayState.TabContainers(j1%).Top = 0
                                            DisplayState.TabContainers(j1%).Height = SideSplitter.Top - PageTabStrip.Top - PageTabStrip.Height - 50
                                        ElseIf CType(SideSplitter, Splitter).Dock = DockStyle.Right Then
                                            DisplayState.TabContainers(j1%).Width = PageTabStrip.Width - SideSplitter.Width
                                            Dim BottomMax As Integer
                                            If UpperStatusStrip.Visible Then
                                                BottomMax = UpperStatusStrip.Top
                                            Else
                                                BottomMax = LowerStatusStrip.Top
                                            End If
                                            DisplayState.TabContainers(j1%).Height = BottomMax - (PageTabStrip.Top + PageTabStrip.Height)
                                        End If
                                    End If
                                Else
                                    DisplayState.TabContainers(j1%).Left = PageTabStrip.Left
                                    DisplayState.TabContainers(j1%).Width = PageTabStrip.Width
                                    ' The container ends at the upper status strip when that is
                                    ' visible, otherwise at the lower one.
                                    Dim BottomMax As Integer
                                    If UpperStatusStrip.Visible Then
                                        BottomMax = UpperStatusStrip.Top
                                    Else
                                        BottomMax = LowerStatusStrip.Top
                                    End If
                                    DisplayState.TabContainers(j1%).Height = BottomMax - (PageTabStrip.Top + PageTabStrip.Height)
                                End If
                                DisplayState.TabContainers(j1%).Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                                DisplayState.TabContainers(j1%).Visible = True
                                For Each item As DevComponents.DotNetBar.Bar In DisplayState.TabContainers(j1%).GetBarManager().Bars
                                    item.RecalcLayout()
                                Next
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try
                        Else
                            DisplayState.TabContainers(j1%).Visible = False
                        End If
                    Else
                        DisplayState.TabContainers(j1%).Visible = False
                    End If
                Next
            End If
        End If
        ' The active container is anchored on all sides inside ContentPanel and narrowed by the
        ' side status strip's width when that strip is visible.
        If Not DisplayState.ActiveTabContainer Is Nothing Then
            Try
                DisplayState.ActiveTabContainer.Dock = System.Windows.Forms.DockStyle.None
                If CType(SideSplitter, Splitter).Dock = DockStyle.Bottom Then
                    DisplayState.ActiveTabContainer.Top = 0
                    DisplayState.ActiveTabContainer.Left = ContentPanel.Left
                ElseIf CType(SideSplitter, Splitter).Dock = DockStyle.Right Then
                    DisplayState.ActiveTabContainer.Left = 0
                End If
                If SideStatusStrip.Visible Then
                    DisplayState.ActiveTabContainer.Width = ContentPanel.Width - SideStatusStrip.Width
                Else
                    DisplayState.ActiveTabContainer.Width = ContentPanel.Width
                End If
                DisplayState.ActiveTabContainer.Height = ContentPanel.Height
                DisplayState.ActiveTabContainer.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                DisplayState.ActiveTabContainer.Visible = True
                For Each item As DevComponents.DotNetBar.Bar In DisplayState.ActiveTabContainer.GetBarManager().Bars
                    item.RecalcLayout()
                Next
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            For Each item As DevComponents.DotNetBar.Bar In DisplayState.ActiveTabContainer.GetBarManager().Bars
                item.RecalcLayout()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Does nothing while any window is unlocked. With RefreshCounter 1 the normal page layout is
    ''' applied; otherwise every container is hidden and switched to tabbed documents.
    ''' </summary>
    Public Sub ArrangePages()
        If CalibrationWindowLoader.CountUnlockedWindows() > 0 Then Exit Sub
        If DisplayState.RefreshCounter = 1 Then
            RefreshPageLayout()
        Else
            For j1% = 0 To (DisplayState.TabContainers.Count - 1)
                DisplayState.TabContainers(j1%).Visible = False
                DisplayState.TabContainers(j1%).AttivaDocumentiTabbati()
            Next
        End If
        CalibrationWindowLoader.UpdateBackground(My.Resources.logo_200_2015)
    End Sub
#Region "Impostazioni display"

    ''' <summary>
    ''' Applies the results of the Options dialog once it closes: fixed-screens layout, window menus
    ''' and options, while restoring IsDialogOpen to its previous value.
    ''' </summary>
    Public Sub ShowOptionsDialog()
        Dim previousDialogState As Boolean = MdiController.IsDialogOpen
        MdiController.IsDialogOpen = True
        Dim optionsDialog As New Options
        optionsDialog.ShowDialog(frmMDI)
        MdiController.IsDialogOpen = previousDialogState
        ApplyFixedScreensLayout()
        MdiController.UpdateWindowMenus()
        ActiveTabTracker.ApplyOptions(False)
    End Sub
    ''' <summary>
    ''' Visibility of both the fixed-screens container and its splitter follows IsTransferBusy, and
    ''' both dock on the side given by DisplayState.ViewMode, which RefreshPageLayout reads through
    ''' the splitter's Dock.
    ''' </summary>
    Public Sub ApplyFixedScreensLayout()
        MdiController.MdiForm.FixedScreensContainer.Visible = MdiController.IsTransferBusy
        MdiController.MdiForm.FixedScreensContainer.Dock = DisplayState.ViewMode
        CType(MdiController.MdiForm.FixedScreensExpandableSplitter, Control).Visible = MdiController.IsTransferBusy
        CType(MdiController.MdiForm.FixedScreensExpandableSplitter, Splitter).Dock = DisplayState.ViewMode
    End Sub
#End Region
    ''' <summary>
    ''' Repeats counting and closing the selected page's windows until none remain, for at most 101
    ''' passes, so a window that stays loaded after CloseWindow is retried without looping forever.
    ''' </summary>
    Public Sub CloseWindowsOfCurrentPage()
        For ij% = 0 To 100
            Dim rimasti% = 0
            For j1% = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(j1).Loaded Then
                    If DisplayState.DisplayForms(j1).Subtitle = ActiveTabTracker.GetSelectedPageKey() Then
                        rimasti% += 1
                    End If
                End If
            Next
            If rimasti% = 0 Then Exit For
            For j1% = 0 To UBound(DisplayState.DisplayForms)
                If DisplayState.FormStates(j1).Loaded Then
                    If Not DisplayState.DisplayForms(j1) Is Nothing Then
                        If DisplayState.DisplayForms(j1).Subtitle = ActiveTabTracker.GetSelectedPageKey() Then
                            DisplayState.DisplayForms(j1).CloseWindow()
                        End If
                    End If
                End If
            Next
        Next
    End Sub
#Region "Gestione pagine"

    ''' <summary>
    ''' Lists the matching keys as file names without extension, one per line, in message 146;
    ''' nothing is shown when there are none, and a name that fails to parse is skipped.
    ''' </summary>
    Public Sub ShowFileNamesMessage()
        If CalibrationWindowLoader.MatchingKeys.Count > 0 Then
            Dim fileNames As String = ""
            For i1% = 0 To CalibrationWindowLoader.MatchingKeys.Count - 1
                Try
                    fileNames += System.IO.Path.GetFileNameWithoutExtension(CalibrationWindowLoader.MatchingKeys(i1%)) & vbCrLf
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next
            Dim messageArgs As String() = {fileNames}
            CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 146, messageArgs)
        End If
    End Sub
    ''' <summary>
    ''' Closes every loaded window whose Subtitle names a tab that no longer exists, with polling
    ''' paused as in OnTabSelectionChanged. Startup checks run only for windows whose closing
    ''' handler did not cancel.
    ''' </summary>
    Public Sub ClosePagesAndWindows(ByVal sender As Control, ByVal e As Object)
        sender.Enabled = False
        Dim wasPolling As Boolean = PollingActive : PollingActive = False
        Dim timerWasEnabled As Boolean = RefreshTimer.Enabled : RefreshTimer.Enabled = False
        GallaNor.TimeModule.msPause(10)
        BitSequenceHelper.WaitForPendingCheck()
        For j1% = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(j1).Loaded Then
                If Not DisplayState.DisplayForms(j1).Subtitle = "" Then
                    If Not PageTabStrip.Tabs.Contains(DisplayState.DisplayForms(j1).Subtitle) Then
                        Dim closingArgs As New System.Windows.Forms.FormClosingEventArgs(CloseReason.None, False)
                        DisplayState.DisplayForms(j1).OnFormClosing(e, closingArgs)
                        If Not closingArgs.Cancel Then
                            CalibrationWindowLoader.RunStartupChecks()
                        End If
                        DisplayState.DisplayForms(j1).CloseWindow()
                    End If
                End If
            End If
        Next
        ' Only the first container whose page key has no tab is removed on each call, and the loop
        ' stops right after RemoveAt so the shifted indices are not used.
        If DisplayState.RefreshCounter = 1 Then
            For i% = 0 To (DisplayState.TabContainers.Count - 1)
                If Not PageTabStrip.Tabs.Contains(DisplayState.TabContainers(i%).PageKey) Then
                    DisplayState.TabContainers.RemoveAt(i%)
                    Exit For
                End If
            Next
        End If
        ' Re-evaluates the close buttons, since removing a page may leave only one visible tab.
        PageTabStrip.CloseButtonOnTabsVisible = CountVisibleTabs() > 1
        PollingActive = wasPolling : RefreshTimer.Enabled = timerWasEnabled
        sender.Enabled = True
    End Sub
    ''' <summary>
    ''' Sets tooltip text on toolbar items from either library; ToolStripButton is tested before the
    ''' more general ToolStripItem and DotNetBar items use their own Tooltip property. Objects of
    ''' any other type are ignored.
    ''' </summary>
    Public Sub SetToolTipText(ByVal item As Object, ByVal text As String)
        ' Ampersands are stripped so mnemonic markers from captions do not show: "&Open" becomes
        ' "Open".
        text = Replace(text, "&", "")
        If TypeOf (item) Is System.Windows.Forms.ToolStripButton Then
            CType(item, System.Windows.Forms.ToolStripButton).ToolTipText = text
        ElseIf TypeOf (item) Is DevComponents.DotNetBar.ButtonItem Then
            CType(item, DevComponents.DotNetBar.ButtonItem).Tooltip = text
        ElseIf TypeOf (item) Is DevComponents.DotNetBar.TextBoxItem Then
            CType(item, DevComponents.DotNetBar.TextBoxItem).Tooltip = text
        ElseIf TypeOf (item) Is System.Windows.Forms.ToolStripItem Then
            CType(item, System.Windows.Forms.ToolStripItem).ToolTipText = text
        End If
    End Sub
#End Region

#Region "Avanza tab"
    Public Sub ReviewFlagState()
        If Not ActiveTabTracker.IsEmbedded Then
        End If
    End Sub
#End Region
    Public Sub OnNewPageEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenNewPage(sender, e)
    End Sub
#Region "Rooting"
    ''' <summary>
    ''' Reads shared device variables through local copies and stores the results in the Backup
    ''' fields; they become the Archived values only when OnRefreshCompleted sees a successful run.
    ''' </summary>
    Public Sub RefreshDeviceLists()
        Dim sharedVarLocations = BitSequenceHelper.PendingVarLocations
        Dim shortInfo = BitSequenceHelper.DeviceShortInfos
        Dim auxpm = BitSequenceHelper.PendingCount
        Dim totpm = BitSequenceHelper.ErrorCount
        BitSequenceHelper.ReadSharedDeviceVariables(sharedVarLocations, auxpm, shortInfo, totpm)
        BitSequenceHelper.BackupVariableLocations = sharedVarLocations
        BitSequenceHelper.BackupDeviceInfos = shortInfo
        BitSequenceHelper.BackupCount = auxpm
        BitSequenceHelper.BackupIndex = totpm
    End Sub
    ''' <summary>
    ''' IsRecordingActive stays True while the archive is replaced, which makes
    ''' RefreshCalibrationState skip its cycle. An error or cancellation leaves the previous archive
    ''' in place.
    ''' </summary>
    Public Sub OnRefreshCompleted(ByVal args As System.ComponentModel.RunWorkerCompletedEventArgs)
        MdiController.IsRecordingActive = True
        If Not args.Error Is Nothing Then
        ElseIf args.Cancelled Then
        Else
            BitSequenceHelper.CheckCommunicationStatus()
            BitSequenceHelper.ArchivedVariableLocations = BitSequenceHelper.BackupVariableLocations
            BitSequenceHelper.ArchivedDeviceInfos = BitSequenceHelper.BackupDeviceInfos
            BitSequenceHelper.ArchiveCount = BitSequenceHelper.BackupCount
            BitSequenceHelper.ArchiveIndex = BitSequenceHelper.BackupIndex
        End If
        MdiController.IsRecordingActive = False
    End Sub
#End Region
    ''' <summary>
    ''' When embedded, the progress value is not updated at all; the maximum, in contrast, goes to
    ''' the MdiForm's indicator.
    ''' </summary>
    Public Sub SetProgressValue(ByVal value As Integer)
        If Not ActiveTabTracker.IsEmbedded Then
            frmMDI.pazienza.ProgressBar.Value = value
            frmMDI.pazienza.ProgressBar.Refresh()
        End If
    End Sub
    Public Sub SetProgressMaximum(ByVal value As Integer)
        If Not ActiveTabTracker.IsEmbedded Then
            frmMDI.pazienza.ProgressBar.Maximum = value
        Else
            MdiController.MdiForm.pazienza.Maximum = value
        End If
    End Sub
    Public Function GetProgressMaximum() As Integer
        If Not ActiveTabTracker.IsEmbedded Then
            Return frmMDI.pazienza.ProgressBar.Maximum
        Else
            Return MdiController.MdiForm.pazienza.Maximum
        End If
    End Function
    ''' <summary>
    ''' Rejects Nothing, names for which Caratteri_proibiti returns True when given letters, digits,
    ''' space, hyphen and underscore, and names containing any character invalid in a file name; any
    ''' exception during the check also rejects the name.
    ''' </summary>
    Public Function IsValidPageName(ByVal pageName As String) As Boolean
        If pageName Is Nothing Then Return False
        If LandaVik.StringModule.Caratteri_proibiti(pageName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then
            Return False
        End If
        Try
            Dim sam As String = pageName
            ' Intersect treats the string as a character sequence, so "A/B" is rejected by the
            ' slash alone.
            Dim intersectCharacters = sam.Intersect(IO.Path.GetInvalidFileNameChars())
            If intersectCharacters.Any() Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
#Region "classi"
    ' RAII implementation:
    ' This allows us to call the container within a USING block.
    ' The constructor calls the process DPI API to avoid the 150% and 200% sizes.
    Public Class DpiAwareScope
        Implements IDisposable
        ''' <summary>
        ''' Set after the first effective Dispose so later calls do not switch DPI awareness again.
        ''' </summary>
        Protected disposedValue As Boolean = False
        ''' <summary>
        ''' On Windows versions with major number below 6 the constructor and Dispose change
        ''' nothing; otherwise the process is system DPI aware from construction until Dispose.
        ''' </summary>
        Public Sub New()
            If Environment.OSVersion.Version.Major < 6 Then Return
            SetProcessDpiAwareness(PROCESS_DPI_AWARENESS.PROCESS_SYSTEM_DPI_AWARE)
        End Sub
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposedValue Then Exit Sub
            If disposing Then
            End If

            ' Reverts the process to DPI unaware, undoing the constructor's change once the Using
            ' block ends.
            If Environment.OSVersion.Version.Major < 6 Then Return
            SetProcessDpiAwareness(PROCESS_DPI_AWARENESS.PROCESS_DPI_UNAWARE)

            disposedValue = True

        End Sub
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
#End Region

End Module
End Namespace
