' Acts as the main MDI window of the program. During construction it hands its tab strip, timer,
' panels and status strips to MainModule and registers itself with MdiController. At Load it
' records the screen and scale factor, registers window messages, starts the start-up timer and
' gives CalibrationWindowLoader the MDI client area. Resize, ResizeEnd, Paint and Shown keep
' DisplayState.CurrentScreen and ScaleFactor current, and re-layout happens only after
' DisplayState.FormInitializationCompleted is set. Most tool strip and menu handlers first hide
' every window indexed by DisplayState.FormStates and then call into MainModule, LogManager,
' BitSequenceHelper or the alarm manager, while public properties let other code change selected
' commands without touching the designer fields.
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports ZenmeRix
Imports CalibrationNotifications
Imports DisplayWorkspace
Imports DisplayLogging
Imports DeviceCommunication
Imports EngineOnOff
Imports BitSequenceConversion
Imports Dialogs

Namespace MelriZa
Partial Public Class frmMDI
    ''' <summary>
    ''' Last window state seen by the Resize handler. Because it starts as Normal, a Resize while
    ''' the window is still Normal does nothing, and only a real change of state passes the check.
    ''' </summary>
    Private prevWindowState As FormWindowState = FormWindowState.Normal

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The icon is assigned again at the end of Load.
        Me.Icon = My.Resources.display1

        ' Must come after InitializeComponent, because the controls handed to MainModule do not
        ' exist before it runs.
        ' With MainModule (a module cannot be a With target)
            MainModule.PageTabStrip = Me.PagesTabStrip
            ' The Tick handler of this same timer restores a minimized window and closes the form,
            ' so enabling it through MainModule.RefreshTimer ends this window on its next tick.
            MainModule.RefreshTimer = Me.EndTimer
            MainModule.ContentPanel = Me.FixedScreensContainer
            MainModule.SideSplitter = Me.FixedScreensExpandableSplitter
            MainModule.SideStatusStrip = Me.LogFixedAreaStatusStrip
            MainModule.UpperStatusStrip = Me.LogStatusStrip
            MainModule.LowerStatusStrip = Me.MainStatusStrip
        ' End With

        ' The form registers itself with MdiController before Load, which reads
        ' MdiController.MdiForm.
        ' With MdiController (a module cannot be a With target)
            MdiController.ActiveChildForm = Me
        ' End With

        ' The program's texts (messages, input boxes) in the suite's language, the registry's
        ' "Default Language"; a later change arrives as WM_ECTDN_LANGUAGE.
        Dim language As Integer
        BRISATIXBaseClassLibrary.EvneZa.GetCurrentLanguageIndexCode(language)
        MdiController.ChangeLanguage(language)

    End Sub

    Private Sub frmMDI_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' Screen and scale factor are recorded before any sizing code runs. The same pair is read
        ' again on ResizeEnd, Paint and Shown, so moving the window to another monitor is picked
        ' up.
        DisplayState.CurrentScreen = Screen.FromControl(MdiController.MdiForm)
        DisplayState.ScaleFactor = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

        ' Window messages are registered before the start-up timer begins, which happens on the
        ' next line.
        MainModule.RegisterWindowMessages()
        ' The start-up timer waits for the first Shown (IsLoggingEnabled) and then starts polling.
        MainModule.StartStartupTimer()

        ' When the form is an MDI container, WinForms places the MDI client area in Me.Controls as
        ' an MdiClient. The loop keeps only the first one it finds, and if there is none,
        ' ActiveContainer is left unchanged.
        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is MdiClient Then
                CalibrationWindowLoader.ActiveContainer = ctrl
                Exit For
            End If
        Next

        ' This runs after ActiveContainer has been assigned by the loop above.
        CalibrationWindowLoader.UpdateBackground(My.Resources.logo_200_2015)
        Me.Icon = My.Resources.display1

    End Sub

    ''' <summary>
    ''' Despite its name, this handler is attached to Resize, so it runs on every size change. The
    ''' state comparison narrows it to state transitions. Dragging a border keeps WindowState at
    ''' Normal and does nothing, while maximizing turns Normal into Maximized and triggers the
    ''' notification and re-layout.
    ''' </summary>
    Private Sub frmMDI_ResizeEnd(ByVal b As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'ridimensiono il form solo se occorre 
        If Me.WindowState <> prevWindowState Then
            prevWindowState = Me.WindowState

            ' The state is sent as its enum value: Normal is 0, Minimized is 1 and Maximized is 2.
            WindowMessageNotifier.NotifyMainMenuWindowState(CInt(Me.WindowState))

            ' Before initialization completes, the new state is still stored and notified, but no
            ' sizing or page layout is applied.
            If DisplayState.FormInitializationCompleted Then
                DisplayWorkspaceModule.ApplyAllFormSizing()
                MainModule.RefreshPageLayout()
            End If
        End If

    End Sub

    ''' <summary>
    ''' ResizeEnd is raised when the user finishes moving or resizing the window. The screen and
    ''' scale factor are read again first, so sizing uses the monitor the window ended on.
    ''' </summary>
    Private Sub frmMDI_ResizeEnd1(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        DisplayState.CurrentScreen = Screen.FromControl(MdiController.MdiForm)
        DisplayState.ScaleFactor = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

        If DisplayState.FormInitializationCompleted Then
            DisplayWorkspaceModule.ApplyAllFormSizing()
            MainModule.RefreshPageLayout()
        End If

    End Sub

    Private Sub frmMDI_KeyDown(ByVal b As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Forwards the sender and key arguments unchanged to MainModule.
        MainModule.OnMainKeyDown(b, e)

    End Sub

    Private Sub frmMDI_Paint(ByVal b As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' The Graphics object is created from this form only on the first paint and is then kept
        ' in MdiController.DrawingSurface for reuse.
        If MdiController.DrawingSurface Is Nothing Then
            MdiController.DrawingSurface = Me.CreateGraphics
        End If

        DisplayState.CurrentScreen = Screen.FromControl(MdiController.MdiForm)
        DisplayState.ScaleFactor = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

    End Sub

    Private Sub frmMDI_Shown(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Shown is raised once, after the first display, so the screen recorded here is the one
        ' the window actually opened on.
        DisplayState.CurrentScreen = Screen.FromControl(MdiController.MdiForm)
        DisplayState.ScaleFactor = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

        MdiController.IsLoggingEnabled = True
        ' The window and its tool bar stay disabled until the start completes (CompleteStartup),
        ' from here: under Mono a window shown disabled stays disabled for input when it is enabled.
        Me.Enabled = False
        MainToolStrip.Enabled = False

    End Sub

    Private Sub frmMDI_FormClosing(ByVal b As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' Closing continues to FormClosed only if e.Cancel is False after this handler returns.
        MainModule.CloseAllWindows(b, e.Cancel)

    End Sub

    Private Sub frmMDI_FormClosed(ByVal b As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

        ' Runs after the form has closed, when no further close can be cancelled.
        MainModule.DisposeResources()
    End Sub

    ''' <summary>
    ''' Passes keys to the active child window before normal command-key processing. The base call
    ''' at the end always runs, so a key handled by the child is still processed by the form as
    ''' usual.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' The key code is taken from WParam, which carries only the virtual key and no modifiers.
        ' Ctrl and Shift are therefore read from the keyboard state below, while Alt is never
        ' added.
        Dim key As Keys = CType(msg.WParam.ToInt32(), Keys)

        ' A value of -1 means there is no active window, and in that case nothing is forwarded.
        Dim i As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        If i > -1 Then
            Select Case DisplayState.DisplayForms(i).GetChildKind()
                Case CalibrationWindowLoader.WindowResult.MdiListItem
                    ' For example, Ctrl+C gives Keys.C from WParam, and the Ctrl check turns it
                    ' into Keys.C Or Keys.Control before it is handed to HandleKeyDown.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        key = key Or Keys.Control
                    End If
                    If My.Computer.Keyboard.ShiftKeyDown Then
                        key = key Or Keys.Shift
                    End If
                    Dim k As New KeyEventArgs(key)
                    DisplayState.DisplayForms(i).HandleKeyDown(Me, k)
            End Select
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    Private Sub CloseCommand_Click(ByVal b As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal b As Object, ByVal e As System.EventArgs)

        ' Does the same work as CommunicationLine_Click but does not hide the windows first.
        MainModule.ToggleCommunicationState()

        ' The CommunicationLine command stays disabled until some code sets
        ' CommunicationLineEnabled back to True.
        CommunicationLineEnabled = False

    End Sub

    Private Sub ToolStripButton2_Click(ByVal b As Object, ByVal e As System.EventArgs)

        ' Does the same work as PotCommand_Click but without hiding the windows.
        BitSequenceHelper.RunPeriodicUpdate()

    End Sub

    Private Sub ToolStripButton3_Click(ByVal b As Object, ByVal e As System.EventArgs)

        ' Does the same work as StoreCommand_Click but without hiding the windows.
        MainModule.HandleF2Key()
    End Sub

    Private Sub ToolStripButton4_Click(ByVal b As Object, ByVal e As System.EventArgs)

        LogManager.ToggleGeneralLog()
    End Sub

    Private Sub ToolStripButton5_Click(ByVal b As Object, ByVal e As System.EventArgs)
        LogManager.ToggleManualLog()
    End Sub

    Private Sub CheckLearn_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles CheckLearn.Click
        DeviceVersionUpdater.WriteDeviceVersion()
    End Sub

    Private Sub Engine_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles Engine.Click
        EngineOnOffHelper.SendEngineOnOffCommand()
    End Sub

    Private Sub CascadeToolButton_Click(ByVal b As Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub HorizontalToolButton_Click(ByVal b As Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub VerticalToolButton_Click(ByVal b As Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub OptionsToolButton_Click(ByVal b As Object, ByVal e As System.EventArgs)
        MainModule.ShowOptionsDialog()
    End Sub

    Private Sub AboutToolButton_Click(ByVal b As Object, ByVal e As System.EventArgs)
        MainModule.ShowMainDialog()
    End Sub

    Private Sub DisplayListToolButton_Click(ByVal b As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub EndTimer_Tick(ByVal b As Object, ByVal e As System.EventArgs) Handles EndTimer.Tick
        ' The timer is disabled first so the close sequence runs only once, even if closing takes
        ' longer than the timer interval.
        EndTimer.Enabled = False
        ' A minimized window is brought back to Normal before Close is called.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        Me.Close()
    End Sub

    Private Sub DataListBackgroundReader_DoWork(ByVal b As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles DataListBackgroundReader.DoWork
        ' A BackgroundWorker runs DoWork on a thread-pool thread, so RefreshDeviceLists runs
        ' outside the UI thread and must not touch controls directly.
        MainModule.RefreshDeviceLists()
    End Sub

    Private Sub DataListBackgroundReader_RunWorkerCompleted(ByVal b As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles DataListBackgroundReader.RunWorkerCompleted
        ' RunWorkerCompleted is raised on the thread that started the worker, and the result or
        ' any error from DoWork arrives in e.
        MainModule.OnRefreshCompleted(e)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal b As Object, ByVal e As System.EventArgs)
        LogManager.RequestInstantLogText()
    End Sub

    Private Sub ToolStripButton12_Click(ByVal b As Object, ByVal e As System.EventArgs)
        LogManager.RequestInstantLogExcel()
    End Sub

    Private Sub ToolStripButton10_Click(ByVal b As Object, ByVal e As System.EventArgs)
        ' Does the same work as CloseAllToolStripMenuItem_Click.
        MainModule.CloseWindowsOfCurrentPage()
    End Sub

    Private Sub SBL_IDWARNING_DoubleClick(ByVal b As Object, ByVal e As System.EventArgs) Handles SBL_IDWARNING.DoubleClick
        MainModule.ShowFileNamesMessage()
    End Sub

    Private Sub SBL_LogManRec_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles SBL_LogManRec.Click
        LogManager.EnableManualSingleRow()
    End Sub

    Private Sub PagesTabStrip_ItemClick(ByVal b As Object, ByVal e As System.EventArgs) Handles PagesTabStrip.ItemClick

    End Sub

    Private Sub PagesTabStrip_ItemRemoved(ByVal b As Object, ByVal e As DevComponents.DotNetBar.ItemRemovedEventArgs) Handles PagesTabStrip.ItemRemoved
        ' The sender, which is the tab strip, is passed on together with this form.
        MainModule.ClosePagesAndWindows(Me, b)
    End Sub

    Private Sub PagesTabStrip_SelectedTabChanged(ByVal b As Object, ByVal e As DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs) Handles PagesTabStrip.SelectedTabChanged
        MainModule.OnTabSelectionChanged(Me, b, e)
    End Sub

    Private Sub LogFixedAreaCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles LogFixedAreaCommand.Click
        LogManager.ToggleFixedAreaLog()
    End Sub

    Private Sub frmMDI_ResizeBegin(ByVal s As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ToolStripButton11_Click(ByVal b As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Testoricerca_KeyDown(ByVal b As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Testoricerca.KeyDown
        ' i starts as False, and the search box takes focus again only if the call has set it to
        ' True.
        Dim i As Boolean = False
        MainModule.SearchVariableOnEnter(Testoricerca.Text, e, i)
        If i Then
            Testoricerca.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Each property here reads or writes the tool strip control directly and keeps no copy of its
    ''' own, so a value set through a property and a value set on the control itself are always the
    ''' same.
    ''' </summary>
    Public Property CommunicationLineEnabled As Boolean
        Get
            Return CommunicationLine.Enabled
        End Get
        Set(value As Boolean)
            CommunicationLine.Enabled = value
        End Set
    End Property

    Public Property CommunicationLineVisible As Boolean
        Get
            Return CommunicationLine.Visible
        End Get
        Set(value As Boolean)
            CommunicationLine.Visible = value
        End Set
    End Property

    Public Property LogF3CommandVisible As Boolean
        Get
            Return LogF3Command.Visible
        End Get
        Set(value As Boolean)
            LogF3Command.Visible = value
        End Set
    End Property

    Public Property LogF3CommandText As String
        Get
            Return LogF3Command.Text
        End Get
        Set(value As String)
            LogF3Command.Text = value
        End Set
    End Property

    Public Property LogF3CommandImage As Image
        Get
            Return LogF3Command.Image
        End Get
        Set(value As Image)
            LogF3Command.Image = value
        End Set
    End Property

    Public Property LogManMainCommandVisible As Boolean
        Get
            Return LogManMainCommand.Visible
        End Get
        Set(value As Boolean)
            LogManMainCommand.Visible = value
        End Set
    End Property

    Public Property LogManMainCommandText As String
        Get
            Return LogManMainCommand.Text
        End Get
        Set(value As String)
            LogManMainCommand.Text = value
        End Set
    End Property

    Public Property LogManMainCommandImage As Image
        Get
            Return LogManMainCommand.Image
        End Get
        Set(value As Image)
            LogManMainCommand.Image = value
        End Set
    End Property

    Public Property WriteReadablePageCommandVisible As Boolean
        Get
            Return WriteReadablePageCommand.Visible
        End Get
        Set(value As Boolean)
            WriteReadablePageCommand.Visible = value
        End Set
    End Property

    Public Property WriteReadableXLSPageCommandVisible As Boolean
        Get
            Return WriteReadableXLSPageCommand.Visible
        End Get
        Set(value As Boolean)
            WriteReadableXLSPageCommand.Visible = value
        End Set
    End Property

    Public Property PotCommandVisible As Boolean
        Get
            Return PotCommand.Visible
        End Get
        Set(value As Boolean)
            PotCommand.Visible = value
        End Set
    End Property

    Public Property PotCommandText As String
        Get
            Return PotCommand.Text
        End Get
        Set(value As String)
            PotCommand.Text = value
        End Set
    End Property

    Public Property PotCommandImage As Image
        Get
            Return PotCommand.Image
        End Get
        Set(value As Image)
            PotCommand.Image = value
        End Set
    End Property

    Public Property StoreCommandVisible As Boolean
        Get
            Return StoreCommand.Visible
        End Get
        Set(value As Boolean)
            StoreCommand.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Reports and sets only whether StoreCommand is enabled, independent of StoreCommandVisible.
    ''' </summary>
    Public Property StoreCommandEnabled As Boolean
        Get
            Return StoreCommand.Enabled
        End Get
        Set(value As Boolean)
            StoreCommand.Enabled = value
        End Set
    End Property

    Private Sub ToolStripButton6_Click(ByVal b As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ToolStripButton7_Click(ByVal b As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub DisplayList_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles DisplayList.Click
        ' Hides every window from index 0 to FormStates.Length - 1, and does nothing when the
        ' array is empty. The same loop opens most of the command handlers below, before they do
        ' their own work.
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
    End Sub

    Private Sub DisplayList_MouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DisplayList.MouseDown
        ' The sender and mouse arguments are passed on unchanged.
        CalibrationOptions.ActiveTabTracker.HandleMouseDown(b, e)
    End Sub

    Private Sub CascadeToolStripMenuItem_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles CascadeToolStripMenuItem.Click
        ' The layout menu items do the same as the Cascade, Horizontal and Vertical tool buttons,
        ' without hiding any windows.
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub HorizontalToolStripMenuItem_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles HorizontalToolStripMenuItem.Click
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub VerticalToolStripMenuItem_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles VerticalToolStripMenuItem.Click
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
        MainModule.CloseWindowsOfCurrentPage()
    End Sub

    Private Sub CommunicationLine_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles CommunicationLine.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        ' Communication is toggled after the windows are hidden, and then the command itself is
        ' disabled.
        MainModule.ToggleCommunicationState()
        CommunicationLineEnabled = False
    End Sub

    Private Sub LogF3Command_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles LogF3Command.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        ' Does the same work as ToolStripButton4_Click, with the windows hidden first.
        LogManager.ToggleGeneralLog()
    End Sub

    Private Sub LogManMainCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles LogManMainCommand.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        LogManager.ToggleManualLog()
    End Sub

    Private Sub WriteReadablePageCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles WriteReadablePageCommand.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        ' Only the output format differs from WriteReadableXLSPageCommand_Click: text here, Excel
        ' there.
        LogManager.RequestInstantLogText()
    End Sub

    Private Sub WriteReadableXLSPageCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles WriteReadableXLSPageCommand.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        LogManager.RequestInstantLogExcel()
    End Sub

    Private Sub StoreCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles StoreCommand.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        MainModule.HandleF2Key()
    End Sub

    Private Sub PotCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles PotCommand.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        ' Does the same work as ToolStripButton2_Click, with the windows hidden first.
        BitSequenceHelper.RunPeriodicUpdate()
    End Sub

    Private Sub SettingsMenu2_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles SettingsMenu2.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        MainModule.ShowOptionsDialog()
    End Sub

    Private Sub AboutM_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles AboutM.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        MainModule.ShowMainDialog()
    End Sub

    Private Sub AlarmCommand_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles AlarmCommand.Click
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
        ' The alarm command has an effect only while DisplayState.IsTooltipShown is True. If the
        ' alarm check is running, it is stopped and the plain image is restored. If not, the
        ' FrmAlarm dialog must return OK before StartAlarmMode is called.
        If DisplayState.IsTooltipShown Then
            If MdiController.AlarmManager.AlarmCheckIsRunning Then
                MdiController.AlarmManager.StopAlarmMode()
                MdiController.MdiForm.AlarmCommand.Image = My.Resources.blue_light
            Else
                Dim o As New FrmAlarm()
                Dim s As DialogResult = o.ShowDialog()
                If s = DialogResult.OK Then
                    MdiController.AlarmManager.StartAlarmMode()
                    ' AlarmCheckIsRunning is read again after StartAlarmMode, because starting may
                    ' not succeed. The highlighted image is set only when the check is actually
                    ' running, and otherwise the data-set message box is shown.
                    If MdiController.AlarmManager.AlarmCheckIsRunning Then
                        MdiController.MdiForm.AlarmCommand.Image = My.Resources.blue_light_hi
                    Else
                        CommonHelpers.ShowDataSetMessageBox(Me, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.OkOnly, 600, New String() {})
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub debugbutton_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles debugbutton.Click
        ' Opens Options modally without hiding any windows, unlike SettingsMenu2_Click, which
        ' hides them before its dialog.
        Dim i As New Options()
        i.ShowDialog()
    End Sub

    Private Sub WindowListMenu_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles WindowListMenu.Click
        ' Only hides the windows and calls nothing else.
        For j As Integer = 0 To DisplayState.FormStates.Length - 1
            CalibrationWindowLoader.HideWindow(j)
        Next
    End Sub

    Private Sub Immaginericerca2_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles Immaginericerca2.Click

    End Sub

    Private Sub Testoricerca_Enter(ByVal b As Object, ByVal e As System.EventArgs) Handles Testoricerca.Enter

    End Sub

    Private Sub frmMDI_Activated(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub

End Class
End Namespace
