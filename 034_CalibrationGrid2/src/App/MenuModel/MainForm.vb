' Main window of the calibration program. It scales itself to the screen and shows up to two
' calibration editor panels, either side by side in a split container or as tab pages. Menu and
' toolbar commands are passed to shared modules such as CalibrationWindowManager,
' CalibrationGridModule and ComparisonModule. Loading sets the form disabled, resets the layout
' mode to 0, fills the view selector and reapplies the saved view. Closing first lets each loaded
' non-reference calibration cancel the close, then shuts down editors, communication and remoting
' hosts and saves the layout mode. Modal dialogs opened from the menus set
' CalibrationHelpers.IsFileDialogOpen to True while shown and then put back its earlier value.
Imports DevComponents.DotNetBar
Imports DalmeTra
Imports GallaNor
Imports LandaVik
Imports TorriRix
Imports App.Data
Imports App.State
Imports App.Security
Imports App.Messages
Imports App.Menus
Imports App.MenuLocalization
Imports CalibrationMessaging
Imports BpGridLayout
Imports Calibration.Conversion
Imports CalibrationGrid2
Imports CalibrationEditor
Imports CalibrationEditorCore
Imports DeviceHelpers
Imports ReportServices

Namespace App.MenuModel
''' <summary>
''' Finestra principale
''' </summary>
''' <remarks></remarks>
Partial Friend Class MainForm
    Inherits Form

#Region "Radial Menu"

    ''' <summary>
    ''' Compare2_Click builds this menu anew on each use, and OnRadialMenuClosed disposes it and
    ''' sets it to Nothing, so it is Nothing whenever no compare menu is open.
    ''' </summary>
    Dim RadialMenu1 As DevComponents.DotNetBar.RadialMenuContainer

#End Region

    ''' <summary>
    ''' Holds a single image loaded in FrmMDI_Load. It becomes CalibTab's ImageList, so tab pages
    ''' can refer to that image as index 0.
    ''' </summary>
    Public ExmarkImages As ImageList
    Dim fwResizeMeFirst As Integer
    Dim fhResizeMeFirst As Integer
    ''' <summary>
    ''' Created in FrmMDI_Load and disposed at the start of FrmMDI_FormClosed, so it lives exactly
    ''' as long as the open form.
    ''' </summary>
    Dim _WindowMessaging As ClsWindowMessaging

    ''' <summary>
    ''' The designer size is multiplied by the scale factors before ApplyScaling runs. For example,
    ''' 800x600 with ScaleX 1.25 and ScaleY 1.5 becomes 1000x900.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Icon = My.Resources._3dgraph_test
        Dim formSize As Size = Size
        Size = New Size(CInt(formSize.Width * ApplicationState.ScaleX), CInt(formSize.Height * ApplicationState.ScaleY))
        ApplyScaling()
    End Sub

#Region "Form Resizing"

    Public Sub ApplyScaling()

        GeneralUtilities.ResizeMeWithScaleFactorLarge()

        ' The top row is 25 pixels at scale 1 and grows with ScaleY, for example to 37.5 at a
        ' scale of 1.5.
        SuperMainLayout.RowStyles(0).Height = (25 * ApplicationState.ScaleY)

        'toolbar icon sizes by scale factor
        Dim s = ApplicationState.ScaleY
        ' The scale used for toolbar icons is capped at 1.3. A 16 px icon therefore grows to at
        ' most 16*1.3 = 20.8, which the Size conversion rounds to 21, however large ScaleY is.
        If s > 1.3 Then
            s = 1.3
        End If
        Me.Line.ImageFixedSize = New Size(16 * s, 16 * s)
        Me.settingsmenu.ImageFixedSize = New Size(16 * s, 16 * s)
        Me.aboutmenu2.ImageFixedSize = New Size(16 * s, 16 * s)
        Me.Compare2.ImageFixedSize = New Size(16 * s, 16 * s)

    End Sub

#End Region

#Region "Window State"

    Private _previousWindowState As FormWindowState
    ''' <summary>
    ''' Shadows the base property so that assignments made through this class raise
    ''' WindowStateChanged. Assigning the current value returns early and raises nothing. Changes
    ''' made directly through MyBase or by the user do not pass through this setter.
    ''' </summary>
    Public Shadows Property WindowState() As FormWindowState
        Get
            Return MyBase.WindowState
        End Get
        Set(ByVal value As FormWindowState)
            If MyBase.WindowState = value Then
                Return
            End If
            MyBase.WindowState = value
            OnWindowStateChanged(EventArgs.Empty)
        End Set
    End Property

    Public Event WindowStateChanged As EventHandler

    Protected Overridable Sub OnWindowStateChanged(ByVal e As EventArgs)
        RaiseEvent WindowStateChanged(Me, e)
    End Sub

#End Region

    ''' <summary>
    ''' Does nothing while the form is disabled, so the close waits for a tick after the form is
    ''' enabled. The timer is switched off before Close so that later ticks cannot close again. A
    ''' minimized window is restored first.
    ''' </summary>
    Private Sub EndTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EndTimer.Tick
        If Not Me.Enabled Then Exit Sub

        EndTimer.Enabled = False

        If Me.WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        Close()
    End Sub

    ''' <summary>
    ''' IsWaiting is set to True only for the length of RunPeriodicUpdate. FrmMDI_Closing stops
    ''' MainTime and then calls WaitWhileBusy before shutdown goes on.
    ''' </summary>
    Private Sub MainTime_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MainTime.Tick
        CalibrationSession.IsWaiting = True
        CalibrationSession.RunPeriodicUpdate()
        CalibrationSession.IsWaiting = False
    End Sub

    Private Sub FrmMDI_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load

        ' The form stays disabled after loading. EndTimer_Tick skips its work while Enabled is
        ' False.
        Me.Enabled = False

        ApplicationState.ScreenScaleFactor = ScreenInfo.GetScreenBasedMultiplier(Me)

        'preset the layout mode
        CalibrationWindowManager.LayoutMode = 0

        ' The starting layout is that of mode 0 with no calibration windows: tab control and
        ' splitter hidden, row 1 at 100, rows 0 and 2 at 0. RestoreViewMode below then reapplies
        ' the saved mode.
        CalibTab.Visible = False
        CalibSplitter.Visible = False
        ContainerSContainer.RowStyles(0).Height = 0
        ContainerSContainer.RowStyles(1).Height = 100
        Start1.Visible = False
        ContainerSContainer.RowStyles(2).Height = 0

        AlternateTreeArrayViewMenu2.Checked = False

        ' ExmarkImages ends up holding exactly one image.
        ExmarkImages = New ImageList()
        ExmarkImages.Images.Clear()

        ExmarkImages.Images.Add(My.Resources.Exmark)

        CalibTab.ImageList = ExmarkImages

        CommonModuleAC.Register_WM_ECTDN_x()

        _WindowMessaging = New ClsWindowMessaging

        ' The title gets a beta suffix only when ApplicationState.ShowGrid is set.
        If ApplicationState.ShowGrid Then
            Text = Text & " - Beta version"
        End If

        CalibrationSession.LoadCalibrationEditor()

        ' When MainManuModuleIsNOTRunning returns False, CalibrationCounterTwo is set to 1.
        ' FrmMDI_FormClosed later compares this counter with 3.
        If LandaVik.ProcessAndWindowModule.MainManuModuleIsNOTRunning() = False Then
            CalibrationBridge.CalibrationCounterTwo = 1
        End If

        ' The selector is rebuilt with index 0 as the splitter view and index 1 as the tab view,
        ' with "&" mnemonic markers removed. This order must match the Select Case in
        ' View_controlcontainter_changed and RestoreViewMode.
        view_controlcontainter.Items.Clear()
        view_controlcontainter.Items.Add(Replace(EvneZa.GetMenuItem(StartupModule.SettingsDataSet, "frmMainMenu", ApplicationState.LanguageCode, "view_controlcontainter_splitter", "", Nothing, False), "&", ""))
        view_controlcontainter.Items.Add(Replace(EvneZa.GetMenuItem(StartupModule.SettingsDataSet, "frmMainMenu", ApplicationState.LanguageCode, "view_controlcontainter_tab", "", Nothing, False), "&", ""))

        RestoreViewMode()

    End Sub

    Private Sub Frmmain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Cancel starts from the incoming eventArgs.Cancel and is written back at the end. While
    ''' StartupModule.IsLoaded is set, the close is always cancelled.
    ''' </summary>
    Private Sub FrmMDI_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim intIndex As Integer
        Dim f As Integer

        If StartupModule.IsLoaded Then
            Cancel = True
        Else
            ' Reference calibrations and unloaded forms are skipped. The loop stops at the first
            ' calibration after whose SetSpin_Pronta call Cancel is True, and RefreshLoadedForms
            ' runs whether or not the close was cancelled.
            For f = 0 To UBound(ApplicationState.Calibrations)
                If ApplicationState.Calibrations(f).ReferenceCalibrationType = False Then
                    If ApplicationState.Calibrations(f).FormLoaded Then
                        CalibrationCommands.SetSpin_Pronta(f, Cancel, True)
                        If Cancel Then
                            Exit For
                        End If
                    End If
                End If
            Next f
            CalibrationCommands.RefreshLoadedForms()
        End If

        ' Shutdown runs only when nothing cancelled the close. Each existing editor closes its
        ' window communication, MainTime is stopped so no further periodic update starts, and
        ' WaitWhileBusy runs before the form goes away.
        If Cancel = False Then
            For intIndex = 0 To UBound(ApplicationState.Calibrations)
                ' CalibrationEditors is indexed with the bound of Calibrations, so it must be at
                ' least as long. Empty slots are Nothing and are skipped.
                If Not ApplicationState.CalibrationEditors(intIndex) Is Nothing Then 'ricerca frame calib master in area shadow
                    ApplicationState.CalibrationEditors(intIndex).ChiusuraComunicazioneFinestra()
                End If
            Next
            MainTime.Enabled = False
            CalibrationSession.WaitWhileBusy()
        End If

        eventArgs.Cancel = Cancel

    End Sub

    ''' <summary>
    ''' Teardown after the form has closed. Communication is closed only when online and only for
    ''' loaded calibrations whose TabelType is 1. Then workspace files are cleared, the layout mode
    ''' is saved, and the shared data sets and remoting hosts are released.
    ''' </summary>
    Private Sub FrmMDI_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        _WindowMessaging.Dispose()

        Dim f As Integer
        If CalibrationSession.IsOnline Then
            For f = 0 To CShort(UBound(ApplicationState.Calibrations))
                If ApplicationState.Calibrations(f).FormLoaded Then
                    If ApplicationState.Calibrations(f).BasicCalibrationInfo.TabelType = 1 Then
                        ApplicationState.Calibrations(f).CloseCommunication()
                    End If
                End If
            Next
        End If

        WorkspaceState.ClearWorkspaceFiles()

        ' Moving the counter from 3 to 4 makes NotifyMainMenu(0) fire only once for that state.
        If CalibrationBridge.CalibrationCounterTwo = 3 Then
            CalibrationBridge.NotifyMainMenu(0)
            CalibrationBridge.CalibrationCounterTwo = 4
        End If

        ' The current layout mode is saved as "0" or "1" under EditorChildContainer/Type.
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement,
                                                    StartupModule.AlterDeviceMode,
                                                    DeviceUtilities.VersionPath,
                                                    "EditorChildContainer",
                                                    "Type",
                                                    CStr(CalibrationWindowManager.LayoutMode),
                                                    False, False)

        ' These calls have no Try, so an exception here stops the rest of the teardown. The host
        ' calls below each have their own Try, so one failure does not skip the following steps.
        StartupModule.SettingsDataSet.Dispose()
        StartupModule.ResourceDataSet.Dispose()
        StartupModule.DeviceXmlStore.Dispose()
        StartupModule.DeviceScanner.Dispose()
        StartupModule.ActiveCalibrationModifier.Dispose()
        StartupModule.ChartValueGetSetHost.EndRemoting()
        StartupModule.ChartValueGetSetHost.Dispose()
        StartupModule.ChartValueGetSetHost = Nothing

        Try
            StartupModule.DeviceManagementHost.EndRemoting()
        Catch
        End Try
        Try
            StartupModule.DeviceManagementHost.Dispose()
        Catch
        End Try
        Try
            StartupModule.DeviceManagementHost = Nothing
        Catch
        End Try
        Try
            StartupModule.DeviceManagement = Nothing
        Catch
        End Try
        Try
            StartupModule.Remotable32AgentHost.EndRemoting()
        Catch
        End Try
        Try
            StartupModule.Remotable32AgentHost.Dispose()
        Catch
        End Try
        Try
            StartupModule.Remotable32AgentHost = Nothing
        Catch
        End Try
        Try
            StartupModule.Remotable32Agent = Nothing
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every Resize and passes the window state as its integer value (Normal 0, Minimized
    ''' 1, Maximized 2).
    ''' </summary>
    Private Sub FrmMDI_ResizeBegin(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        CalibrationBridge.NotifyMainMenuWindowState(CInt(Me.WindowState))
    End Sub

    ''' <summary>
    ''' At the end of a user resize, the window is rescaled and the workspace exported. Any open
    ''' CalibrationCategoryChoiceMenu is closed and ActiveWindowIndex is reset to -1.
    ''' </summary>
    Private Sub FrmMDI_ResizeEnd(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.ResizeEnd
        Dim childForm As System.Windows.Forms.Form
        ApplyScaling()
        WorkspaceState.ExportWorkspace()
        For Each childForm In My.Application.OpenForms
            If childForm.Name = "CalibrationCategoryChoiceMenu" Then 'se il menu filtro è aperto al resize della finestra principale, lo resetto
                CalibrationWindowManager.ActiveWindowIndex = -1
                childForm.Close()
            End If
        Next
        ApplyScaling()
    End Sub

    Private Sub FrmMDI_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles MyBase.KeyDown

    End Sub

#Region "Impostazioni Menu: Visualizza"
    Private Sub viewoptionsmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewoptionsmenu2.Click
        ' Holds the earlier IsFileDialogOpen value so it can be restored after the modal customize
        ' dialog closes.
        Dim BaseKeyPRssed As Boolean
        'disabilita la sensibilità ai tasti premuti
        BaseKeyPRssed = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True

        My.Forms.FrmCustomizeView.ShowDialog(Me)

        CalibrationHelpers.IsFileDialogOpen = BaseKeyPRssed

        'ricalcola le zoom ottimali
        Dim i As Integer
        ' Slots 0 to 3 are fixed here, so Calibrations and CalibrationEditors must each have at
        ' least four entries. After the view options change, each loaded calibration's tree is
        ' resized again.
        For i = 0 To 3
            If ApplicationState.Calibrations(i).CalibrazioneCaricata Then
                ApplicationState.CalibrationEditors(i).AutoResizeTree(False)
            End If
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Moves the single control of tab page 0 into Panel1 and that of tab page 1 into Panel2. Both
    ''' panels start collapsed, so a panel with no calibration stays hidden. Row 1 then takes the
    ''' full height, the reverse of ShowCalibrationMode.
    ''' </summary>
    Public Sub ArrangeCalibrationPanels()
        CalibTab.Visible = False
        CalibSplitter.Panel1Collapsed = True
        CalibSplitter.Panel2Collapsed = True
        If CalibrationWindowManager.CountNonReferenceWindows() > 0 Then
            Dim i As Integer
            For i = 0 To CalibTab.TabPages.Count - 1
                If i = 0 Then
                    CalibTab.TabPages(i).Controls(0).Parent = CalibSplitter.Panel1
                    CalibSplitter.Panel1Collapsed = False
                Else
                    CalibTab.TabPages(i).Controls(0).Parent = CalibSplitter.Panel2
                    CalibSplitter.Panel2Collapsed = False
                    ' The splitter is placed at the middle plus half its own width. For example,
                    ' width 1000 and SplitterWidth 4 give 500 + 2 = 502.
                    CalibSplitter.SplitterDistance = CalibSplitter.Width / 2 + CalibSplitter.SplitterWidth / 2
                End If
            Next

            CalibSplitter.Visible = True
        Else
            CalibSplitter.Visible = False

        End If

        ContainerSContainer.RowStyles(0).Height = 0
        ContainerSContainer.RowStyles(1).Height = 100
        Start1.Visible = False
        ContainerSContainer.RowStyles(2).Height = 0

        If CalibrationWindowManager.CountNonReferenceWindows() = 0 Then
            ' With no non-reference windows open, the panel layout is handed to
            ' StartupModule.ApplyPanelLayout.
            StartupModule.ApplyPanelLayout()
        End If

    End Sub

    ''' <summary>
    ''' Reverse of ArrangeCalibrationPanels: the controls in the splitter panels move back into tab
    ''' pages, each titled from the CalibC window index. With one window, a leftover second page is
    ''' removed; with two, a second page is added if missing. Counts other than 0, 1 or 2 leave the
    ''' tabs as they are but still switch the rows.
    ''' </summary>
    Public Sub ShowCalibrationMode()

        CalibSplitter.Visible = False

        Select Case CalibrationWindowManager.CountNonReferenceWindows()
            Case 0
                CalibTab.Visible = False
            Case 1
                If CalibTab.TabPages.Count = 2 Then
                    CalibTab.TabPages.RemoveAt(1)
                End If

                ' Expects Panel1 to hold a CalibC control as its first child, as placed there by
                ' ArrangeCalibrationPanels.
                CalibSplitter.Panel1.Controls(0).Parent = CalibTab.TabPages(0)
                CalibTab.TabPages(0).Text = CalibrationGridModule.BuildCalibrationTabTitle(CType(CalibTab.TabPages(0).Controls(0), CalibC).myWindowIndex)

                CalibTab.Visible = True
            Case 2
                If CalibTab.TabPages.Count < 2 Then
                    CalibTab.TabPages.Add(New TabPage)
                End If

                CalibSplitter.Panel1.Controls(0).Parent = CalibTab.TabPages(0)
                CalibTab.TabPages(0).Text = CalibrationGridModule.BuildCalibrationTabTitle(CType(CalibTab.TabPages(0).Controls(0), CalibC).myWindowIndex)

                CalibSplitter.Panel2.Controls(0).Parent = CalibTab.TabPages(1)
                CalibTab.TabPages(1).Text = CalibrationGridModule.BuildCalibrationTabTitle(CType(CalibTab.TabPages(1).Controls(0), CalibC).myWindowIndex)

                CalibTab.SelectedTab = CalibTab.TabPages(0)

                CalibTab.Visible = True
        End Select

        ' Row 0, which holds the tab view, takes the full height and row 1 is emptied.
        ContainerSContainer.RowStyles(0).Height = 100
        ContainerSContainer.RowStyles(1).Height = 0
        Start1.Visible = False
        ContainerSContainer.RowStyles(2).Height = 0

        If CalibrationWindowManager.CountNonReferenceWindows() = 0 Then
            StartupModule.ApplyPanelLayout()
        End If

    End Sub

    ''' <summary>
    ''' The checked state maps to PendingCount 1 or 0 and is saved under
    ''' EditorAlwaysAlternateTreeArray/Enabled. Then each loaded calibration's array view is
    ''' reapplied using its own vector flag.
    ''' </summary>
    Private Sub alternatetreearrayviewmenu2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlternateTreeArrayViewMenu2.CheckedChanged
        If AlternateTreeArrayViewMenu2.Checked Then
            CalibrationWindowManager.PendingCount = 1
        Else
            CalibrationWindowManager.PendingCount = 0
        End If

        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement,
                                                    StartupModule.AlterDeviceMode,
                                                    DeviceUtilities.VersionPath,
                                                    "EditorAlwaysAlternateTreeArray",
                                                    "Enabled",
                                                    CStr(CalibrationWindowManager.PendingCount),
                                                    False, False)

        Dim f As Short
        For f = 0 To UBound(ApplicationState.Calibrations)
            If ApplicationState.Calibrations(f).FormLoaded Then
                CalibrationGridModule.SetArrayCalibrationView(f, CalibrationGridModule.IsVectorFlagSet(f))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks the first of slots 0 to 3 that is non-reference, loaded, of TabelType 0 or 1, and has
    ''' a finestra_confronto of at least 0. For example, if slot 0 is a reference and slot 1 has
    ''' finestra_confronto 2, the target is 1 and the compare window is 2. With no match, nothing
    ''' happens.
    ''' </summary>
    Private Sub Compare2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Compare2.Click
        Dim i As Integer
        Dim TargetFinestra As Integer = -1
        Dim CompareFinestra As Integer
        For i = 0 To 3
            If Not ApplicationState.Calibrations(i).ReferenceCalibrationType Then
                If ApplicationState.Calibrations(i).CalibrazioneCaricata Then
                    If ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                        If Not ApplicationState.Calibrations(i).finestra_confronto < 0 Then
                            TargetFinestra = i
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        If TargetFinestra = -1 Then Exit Sub
        CompareFinestra = ApplicationState.Calibrations(TargetFinestra).finestra_confronto

        ' The form stays disabled while the radial menu is open. OnRadialMenuClosed enables it
        ' again.
        Me.Enabled = False

        Me.RadialMenu1 = New DevComponents.DotNetBar.RadialMenuContainer
        Me.RadialMenu1.Font = New Font(Me.Font.FontFamily, 7)

        Dim _str As String = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_OFF", Nothing)
        ' Each item's Tag is the mode number that RadialMenu1_Click passes on. The Off item uses
        ' 0.
        Me.RadialOff = CreateRadialMenuItem(_str, My.Resources.bilancia_no_48, 0)
        AddHandler RadialOff.Click, AddressOf RadialMenu1_Click
        Me.RadialMenu1.SubItems.Add(RadialOff)


        ' When both windows are ElfOriented, the factory-name items (tags 4 and 3) are enabled.
        ' The display-ID items (6 and 5) are enabled only when object identifiers are unique in
        ' both windows.
        If ComparisonModule.IsElfOriented(TargetFinestra) And ComparisonModule.IsElfOriented(CompareFinestra) Then

            ' Blank items with no image and no handler act as spacers between groups on the ring.
            Me.RadialMenu1.SubItems.Add(CreateRadialMenuItem("", Nothing, 0))


            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_VAL", Nothing)
            Me.RadialFact2 = CreateRadialMenuItem(_str, My.Resources.bilancia_factory_ing_48, 4)
            AddHandler RadialFact2.Click, AddressOf RadialMenu1_Click
            Me.RadialMenu1.SubItems.Add(RadialFact2)

            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_BB", Nothing)
            Me.RadialFact1 = CreateRadialMenuItem(_str, My.Resources.bilancia_factory_01_48, 3)
            AddHandler RadialFact1.Click, AddressOf RadialMenu1_Click
            Me.RadialMenu1.SubItems.Add(RadialFact1)

            Me.RadialMenu1.SubItems.Add(CreateRadialMenuItem("", Nothing, 0))

            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_VAL", Nothing)
            If ComparisonModule.AreObjectIdentifiersUnique(TargetFinestra) And ComparisonModule.AreObjectIdentifiersUnique(CompareFinestra) Then
                Me.RadialDisp2 = CreateRadialMenuItem(_str, My.Resources.bilancia_display_ing_48, 6)
                AddHandler RadialDisp2.Click, AddressOf RadialMenu1_Click
            Else
                Me.RadialDisp2 = CreateRadialMenuItem(_str, My.Resources.bilancia_display_ing_48_gray, 6)
                Me.RadialDisp2.Enabled = False
                ' A HashSet lists a device key only once, even when both windows belong to the
                ' same device.
                Dim devices As New HashSet(Of String)
                If Not ComparisonModule.AreObjectIdentifiersUnique(TargetFinestra) Then
                    devices.Add(ApplicationState.Calibrations(TargetFinestra).Device_della_calibrazione_DeviceKey)
                End If
                If Not ComparisonModule.AreObjectIdentifiersUnique(CompareFinestra) Then
                    devices.Add(ApplicationState.Calibrations(CompareFinestra).Device_della_calibrazione_DeviceKey)
                End If
                Me.RadialDisp2.Tooltip &= Environment.NewLine & MenuTextHelper.GetMenuItemText("frmMDI", "DUPLICATED_DISPLAY_IDS", New String() {String.Join(", ", devices.ToArray())})
            End If
            Me.RadialMenu1.SubItems.Add(Me.RadialDisp2)

            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_BB", Nothing)
            Me.RadialDisp1 = CreateRadialMenuItem(_str, My.Resources.bilancia_display_01_48, 5)
            If ComparisonModule.AreObjectIdentifiersUnique(TargetFinestra) And ComparisonModule.AreObjectIdentifiersUnique(CompareFinestra) Then
                AddHandler RadialDisp1.Click, AddressOf RadialMenu1_Click
            Else
                Me.RadialDisp1.Enabled = False
            End If
            Me.RadialMenu1.SubItems.Add(Me.RadialDisp1)

        Else
            ' When either window is not ElfOriented, both factory items are disabled and their
            ' tooltips name the devices at fault. The order items are offered instead: tag 2 only
            ' when CompareCalibrations is True, and tag 1 always.
            Me.RadialMenu1.SubItems.Add(CreateRadialMenuItem("", Nothing, 0))

            Dim devices As New HashSet(Of String)
            If Not ComparisonModule.IsElfOriented(TargetFinestra) Then
                devices.Add(ApplicationState.Calibrations(TargetFinestra).Device_della_calibrazione_DeviceKey)
            End If
            If Not ComparisonModule.IsElfOriented(CompareFinestra) Then
                devices.Add(ApplicationState.Calibrations(CompareFinestra).Device_della_calibrazione_DeviceKey)
            End If

            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_VAL", Nothing)
            Me.RadialFact2 = CreateRadialMenuItem(_str, My.Resources.bilancia_factory_ing_48_gray, 4)
            Me.RadialFact2.Tooltip &= Environment.NewLine & MenuTextHelper.GetMenuItemText("frmMDI", "DEVICES_ARE_NOT_ELF_ORIENTED", New String() {String.Join(", ", devices.ToArray())})
            Me.RadialFact2.Enabled = False
            Me.RadialMenu1.SubItems.Add(Me.RadialFact2)

            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_BB", Nothing)
            Me.RadialFact1 = CreateRadialMenuItem(_str, My.Resources.bilancia_factory_01_48_gray, 3)
            Me.RadialFact1.Tooltip &= Environment.NewLine & MenuTextHelper.GetMenuItemText("frmMDI", "DEVICES_ARE_NOT_ELF_ORIENTED", New String() {String.Join(", ", devices.ToArray())})
            Me.RadialFact1.Enabled = False
            Me.RadialMenu1.SubItems.Add(Me.RadialFact1)


            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_TS_VAL", Nothing)
            If ComparisonModule.CompareCalibrations(TargetFinestra, CompareFinestra) Then
                Me.RadialOrder2 = CreateRadialMenuItem(_str, My.Resources.bilancia_index_48, 2)
                AddHandler RadialOrder2.Click, AddressOf RadialMenu1_Click
            Else
                Me.RadialOrder2 = CreateRadialMenuItem(_str, My.Resources.bilancia_index_48_gray, 2)
                Me.RadialOrder2.Tooltip &= Environment.NewLine & MenuTextHelper.GetMenuItemText("frmMDI", "DESCRIPTORS_HAVE_DIFFERENT_CONTENTS", Nothing)
                Me.RadialOrder2.Enabled = False
            End If
            Me.RadialMenu1.SubItems.Add(Me.RadialOrder2)

            _str = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_TS_BB", Nothing)
            Me.RadialOrder1 = CreateRadialMenuItem(_str, My.Resources.bilancia_order_48, 1)
            AddHandler RadialOrder1.Click, AddressOf RadialMenu1_Click
            Me.RadialMenu1.SubItems.Add(Me.RadialOrder1)
        End If
        Me.RadialMenu1.SubItems.Add(CreateRadialMenuItem("", Nothing, 0))

        ' Fixed 260 diameter. The menu opens at the current mouse position.
        Me.RadialMenu1.Diameter = 260

        Me.RadialMenu1.MenuLocation = MousePosition

        Me.RadialMenu1.Expanded = True

        ' Registered after expansion. When the menu closes, the handler detaches everything and
        ' disposes the menu.
        AddHandler RadialMenu1.Closed, AddressOf OnRadialMenuClosed

    End Sub

    ''' <summary>
    ''' These fields keep the items of the last menu built so OnRadialMenuClosed can detach their
    ''' Click handlers. Items from an earlier menu may remain, and removing a handler that is not
    ''' attached has no effect.
    ''' </summary>
    Dim RadialOff As BaseItem
    Dim RadialFact2 As BaseItem
    Dim RadialFact1 As BaseItem
    Dim RadialDisp2 As BaseItem
    Dim RadialDisp1 As BaseItem
    Dim RadialOrder2 As BaseItem
    Dim RadialOrder1 As BaseItem

    ''' <summary>
    ''' Detaches every item handler and the Closed handler before disposing, so nothing keeps
    ''' calling into the disposed menu. It then enables the form again.
    ''' </summary>
    Public Sub OnRadialMenuClosed(ByVal sender As Object, ByVal e As EventArgs)

        If Not IsNothing(RadialOff) Then RemoveHandler RadialOff.Click, AddressOf RadialMenu1_Click
        If Not IsNothing(RadialFact2) Then RemoveHandler RadialFact2.Click, AddressOf RadialMenu1_Click
        If Not IsNothing(RadialFact1) Then RemoveHandler RadialFact1.Click, AddressOf RadialMenu1_Click
        If Not IsNothing(RadialDisp2) Then RemoveHandler RadialDisp2.Click, AddressOf RadialMenu1_Click
        If Not IsNothing(RadialDisp1) Then RemoveHandler RadialDisp1.Click, AddressOf RadialMenu1_Click
        If Not IsNothing(RadialOrder2) Then RemoveHandler RadialOrder2.Click, AddressOf RadialMenu1_Click
        If Not IsNothing(RadialOrder1) Then RemoveHandler RadialOrder1.Click, AddressOf RadialMenu1_Click


        RemoveHandler RadialMenu1.Closed, AddressOf OnRadialMenuClosed
        RadialMenu1.Dispose()
        RadialMenu1 = Nothing
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' The sender's Tag holds the Integer set by CreateRadialMenuItem: 0 for off, 1 to 6 for the
    ''' compare modes. Spacers never get this handler.
    ''' </summary>
    Sub RadialMenu1_Click(sender As System.Object, e As EventArgs)
        ComparisonModule.CycleCompareMode(CType(DirectCast(sender, BaseItem).Tag, Integer))
    End Sub

    ''' <summary>
    ''' Returns a RadialMenuItem typed as BaseItem. The tooltip text doubles as the item's label.
    ''' </summary>
    Private Function CreateRadialMenuItem(ByVal TooltipText As String, img As Image, Tag As Integer) As DevComponents.DotNetBar.BaseItem

        Dim item As New DevComponents.DotNetBar.RadialMenuItem
        item.Tooltip = TooltipText
        item.Image = img
        item.Tag = Tag

        Return item
    End Function

    Private Sub Line_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Line.Click
        ' Mode 1 is passed to CalibrationHelpers.HandleMenuCommand.
        Dim LineMode As Integer = 1
        CalibrationHelpers.HandleMenuCommand(LineMode)
    End Sub

    Private Sub Minimizza_CommandClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        WindowState = FormWindowState.Minimized
    End Sub

    Private Sub Chiudi_CommandClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Toggles only between Normal and Maximized. A minimized window is left as it is.
    ''' </summary>
    Private Sub FileRestore_CommandClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If Me.WindowState = FormWindowState.Normal Then
            Me.WindowState = FormWindowState.Maximized
        ElseIf Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' Index 0 selects the splitter view and index 1 the tab view. Panels are rearranged only when
    ''' the mode actually changes, and LayoutMode is updated after the rearrangement.
    ''' </summary>
    Private Sub View_controlcontainter_changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles view_controlcontainter.SelectedIndexChanged

        Select Case view_controlcontainter.SelectedIndex
            Case 0
                If CalibrationWindowManager.LayoutMode <> 0 Then
                    ArrangeCalibrationPanels()
                    CalibrationWindowManager.LayoutMode = 0
                End If
            Case 1  'visualizza a tab
                If CalibrationWindowManager.LayoutMode <> 1 Then
                    ShowCalibrationMode()
                    CalibrationWindowManager.LayoutMode = 1
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Applies the row heights for the saved LayoutMode with both panel containers hidden, and sets
    ''' the selector text to the matching item. Mode 1 shows row 0; any other value falls back to
    ''' the splitter layout in row 1.
    ''' </summary>
    Public Sub RestoreViewMode()

        Dim VDType = CalibrationWindowManager.LayoutMode
        Select Case VDType
            Case 1
                CalibTab.Visible = False
                CalibSplitter.Visible = False
                ContainerSContainer.RowStyles(0).Height = 100
                ContainerSContainer.RowStyles(1).Height = 0
                Start1.Visible = False
                ContainerSContainer.RowStyles(2).Height = 0

                view_controlcontainter.Text = view_controlcontainter.Items(1).ToString
            Case Else
                CalibTab.Visible = False
                CalibSplitter.Visible = False
                ContainerSContainer.RowStyles(0).Height = 0
                ContainerSContainer.RowStyles(1).Height = 100
                Start1.Visible = False
                ContainerSContainer.RowStyles(2).Height = 0

                view_controlcontainter.Text = view_controlcontainter.Items(0).ToString
        End Select

        ContainerSContainer.Refresh()

    End Sub

    Private Sub newmapcustommenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newmapcustommenu2.Click
        ' Reference calibrations are refreshed before a window slot is requested. A ResPos of -1
        ' means no slot was opened, and then no dialog is shown.
        CalibrationGridModule.RefreshReferenceCalibrations()

        Dim ResPos As Integer = CalibrationWindowManager.OpenCalibrationWindow(400604, LorneNex.SoftwareCategory.Custom, False) 'verify the program availibility in ini and xml!
        If ResPos > -1 Then
            ' The Opener dialog is modal over this form and is disposed as soon as it closes.
            Dim NEWFRM2 As New DalmeTra.Opener(ResPos)
            NEWFRM2.ShowDialog(Me)
            NEWFRM2.Dispose()

        End If
    End Sub

    Private Sub Newmapenginemenu2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Newmapenginemenu2.Click
        CalibrationGridModule.RefreshReferenceCalibrations()

        Dim ResPos As Integer = CalibrationWindowManager.OpenCalibrationWindow(400601, LorneNex.SoftwareCategory.Edit, False) 'verify the program availibility in ini and xml!
        If ResPos > -1 Then
            Dim NEWFRM2 As New DalmeTra.Opener(ResPos)
            NEWFRM2.ShowDialog(Me)
            NEWFRM2.Dispose()

        End If
    End Sub

    Private Sub newmapsetupmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newmapsetupmenu2.Click
        CalibrationGridModule.RefreshReferenceCalibrations()

        Dim ResPos As Integer = CalibrationWindowManager.OpenCalibrationWindow(400602, LorneNex.SoftwareCategory.Setup, False) 'verify the program availibility in ini and xml!
        If ResPos > -1 Then
            Dim NEWFRM2 As New DalmeTra.Opener(ResPos)
            NEWFRM2.ShowDialog(Me)
            NEWFRM2.Dispose()

        End If
    End Sub


    Private Sub newmaplearnmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newmaplearnmenu2.Click
        CalibrationGridModule.RefreshReferenceCalibrations()

        Dim ResPos As Integer = CalibrationWindowManager.OpenCalibrationWindow(400603, LorneNex.SoftwareCategory.Learning, False) 'verify the program availibility in ini and xml!
        If ResPos > -1 Then
            Dim NEWFRM2 As New DalmeTra.Opener(ResPos)
            NEWFRM2.ShowDialog(Me)
            NEWFRM2.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' The delete-map menu item opens the calibration file dialog owned by this form.
    ''' </summary>
    Private Sub deletemapmenucheck_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles deletemapmenu2.Click
        CalibrationHelpers.OpenCalibrationFileDialog(Me)
    End Sub

    Private Sub aboutmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aboutmenu2.Click

        ' Marks a dialog as open while the about box is modal, then restores the earlier flag.
        Dim c As Boolean = CalibrationHelpers.IsFileDialogOpen
        CalibrationHelpers.IsFileDialogOpen = True
        StartupModule.AboutDialog.ShowDialog(Me)
        CalibrationHelpers.IsFileDialogOpen = c

    End Sub
    ''' <summary>
    ''' The Options dialog is shown with no owner and disposed afterwards. The main menu state is
    ''' updated after it closes, since the language may have changed.
    ''' </summary>
    Private Sub settingsmenucheck_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles settingsmenu.Click
        Dim keyb As Boolean = CalibrationHelpers.IsFileDialogOpen

        CalibrationHelpers.IsFileDialogOpen = True
        Dim OptFrm As New DalmeTra.Options
        OptFrm.ShowDialog()
        OptFrm.Dispose()

        CalibrationHelpers.IsFileDialogOpen = keyb

        'Update language
        MenuLocalizer.UpdateMainMenuState()

    End Sub

End Class
End Namespace
