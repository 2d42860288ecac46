' Main window of the memory interface. It sends menu and toolbar clicks to MenuController, using
' the clicked item's Tag as the menu key. It recomputes the DPI-derived sizes in DeviceSetupModule
' on load and on every paint. Closing passes through safe-mode and open-page checks before the
' timer stops, and once the form has closed the transfer files are cleared. A file system watcher
' is wired on load but left disabled, and the CRP output switch toggles a 0/1 flag, saves it to
' the device settings and mirrors it into the settings page when that page is current.
Imports GallaNor
Imports TorriRix
Imports AppSession
Imports Constants
Imports DeviceGridHelpers
Imports EcuInterfaceControl
Imports MainMenuMessaging
Imports MemoryInterfaceIO
Imports MenuNavigation

Namespace MemoryInterfaceUI
Partial Friend Class frmMDI

    Private lastWindowState As FormWindowState

    ''' <summary>
    ''' Occurs when the form's WindowState property value has changed.
    ''' </summary>
    ''' <remarks>This handles Maximize, Minimize and Normal states.</remarks>
    Public Shadows Event WindowStateChanged As EventHandler
    ''' <summary>
    ''' Gets or sets a <see cref="System.Windows.Forms.FormWindowState">form window state</see> value indicates the window state of the form.
    ''' </summary>
    Public Shadows Property WindowState() As FormWindowState
        Get
            Return MyBase.WindowState
        End Get
        Set(ByVal value As FormWindowState)
            ' The event fires only when the state changes through this shadowing property;
            ' assignments made through a Form-typed reference or MyBase go straight to the base
            ' property and raise nothing.
            If (WindowState <> value) Then
                MyBase.WindowState = value
                OnWindowStateChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Raises the <see cref="WindowStateChanged" /> event.
    ''' </summary>
    ''' <param name="e">An <see cref="EventArgs" /> that contains the event data.</param>
    ''' <remarks>Inheriting classes must call this method when overriding. This will ensure that the event is fired properly. You can omit this if you want to prevent the event from being fired.</remarks>
    Protected Overridable Sub OnWindowStateChanged(ByVal e As EventArgs)
        RaiseEvent WindowStateChanged(Me, e)
    End Sub
    Private Sub MainTime_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MainTime.Tick
        MainFormHelper.OnTimerTick()
    End Sub

    Private Sub frmMDI_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' Each activation of this form raises every other open form above it.
        BringOnTopAllMDIForms()
    End Sub

    Private Sub frmMDI_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        UpdateDpiScaling()

        ' The call answers True when the main menu module is not running, so the protocol version
        ' becomes 1 only when that module is running.
        If ProcessAndWindowModule.MainManuModuleIsNOTRunning() = False Then
            MainMenuMessenger.ProtocolVersion = 1
        End If

        If DeviceSetupModule.IsRunning = True Then
            Me.Text = Me.Text & " - Beta version"
        End If


        ' Raising stays off here, so the handlers added below see EnableRaisingEvents as False and
        ' do nothing until other code switches the watcher on.
        MyFileSystemWatcher.EnableRaisingEvents = False
        MyFileSystemWatcher.NotifyFilter = IO.NotifyFilters.FileName Or IO.NotifyFilters.DirectoryName Or IO.NotifyFilters.LastWrite
        MyFileSystemWatcher.Filter = "*.*"
        ' Changed is also bound to OnFileCreated through Handles, so one change runs both
        ' handlers.
        AddHandler MyFileSystemWatcher.Changed, AddressOf OnFileChanged
        AddHandler MyFileSystemWatcher.Created, AddressOf OnFileChanged
        AddHandler MyFileSystemWatcher.Deleted, AddressOf OnFileChanged
        AddHandler MyFileSystemWatcher.Renamed, AddressOf OnFileRenamed

        Me.Icon = My.Resources.Resources.lightningico
    End Sub
    Private Shared Sub OnFileChanged(ByVal e As Object, ByVal m As System.IO.FileSystemEventArgs)
        ' The handler is Shared, so it reads the watcher through the default instance
        ' My.Forms.frmMDI rather than through Me.
        If My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents Then MainMenuMessenger.IsHidden = True
    End Sub
    Private Shared Sub OnFileRenamed(ByVal e As Object, ByVal m As System.IO.RenamedEventArgs)
        If My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents Then MainMenuMessenger.IsHidden = True
    End Sub

    Private Sub frmMDI_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim oldclose As Boolean
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        oldclose = eventArgs.Cancel

        ' Safe mode always cancels the close and skips the page checks, the timer stop and the
        ' restore of Cancel below.
        If DeviceSetupModule.IsSafeMode Then
            eventArgs.Cancel = True
            Exit Sub
        Else
            DeviceSetupModule.IsCompact = True
            ' Open pages get a chance to block the close; if Cancel is True afterwards the method
            ' leaves at once with MainTime still enabled.
            MenuController.CloseOpenPages(eventArgs.Cancel)
            If eventArgs.Cancel Then Exit Sub
        End If

        ' The timer is stopped only once no page has blocked the close.
        MainTime.Enabled = False


        If DeviceSetupModule.IsConfirmed Then
            DeviceSetupModule.IsConfirmed = False
        End If
        ' Outside safe mode, when no open page asked to cancel, Cancel ends up as it was on
        ' entry.
        eventArgs.Cancel = oldclose
    End Sub

    Private Sub frmMDI_SizeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        ' Resize fires for any size change, not only state changes, and the state is passed as its
        ' integer enum value.
        MainMenuMessenger.NotifyMainMenuWindowState(CInt(Me.WindowState))
    End Sub
    Private Sub frmMDI_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This runs after the close can no longer be cancelled, so transfer files are cleared only
        ' when the form really closes.
        WorkspaceTransfer.ClearTransferFiles()
    End Sub

    Private Sub ctl_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Same Tag-based routing as RunMenuCommand, but DirectCast throws for any sender that is
        ' not a ToolStripMenuItem.
        MenuController.OpenMenu(CStr(DirectCast(eventSender, ToolStripMenuItem).Tag))
    End Sub


    Private Sub MI_learnfunctions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        MenuController.OpenMenu(CStr(DirectCast(eventSender, ToolStripMenuItem).Tag))
    End Sub

    ''' <summary>
    ''' Mostra una finestra in primo piano.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BringOnTopAllMDIForms()
        For Each frm As Form In My.Application.OpenForms
            ' Names are compared upper-cased, so a form named frmMDI in any casing is skipped;
            ' every other form is raised in OpenForms order, and the last one raised ends on top.
            If frm.Name.ToUpper() <> "frmMDI".ToUpper() Then
                frm.BringToFront()
            End If
        Next
    End Sub


    Private Sub frmMDI_ResizeEnd(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.ResizeEnd
        ' After each finished resize or move, reads the CurrentPage setting for the current remote
        ' and alter device from the devices XML and passes that page name to ExportPage.
        WorkspaceTransfer.ExportPage(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", False))
    End Sub


    Private Sub InitLanguageTOOLS(ByVal sender As Object, ByVal e As EventArgs) Handles customtoolsmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub CRPenableMAIN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Ekey.Click

        ' Any value other than 0 turns the flag off, so after this it is always 0 or 1.
        If (DeviceSetupModule.CrpOutputEnabled = 0) Then
            DeviceSetupModule.CrpOutputEnabled = 1
        Else
            DeviceSetupModule.CrpOutputEnabled = 0
        End If

        ' Saved as the string "0" or "1" under CRPOutput/Enabled.
        DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "CRPOutput", "Enabled", CStr(DeviceSetupModule.CrpOutputEnabled), False, False)

        Dim ActualPage As String = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryInterface", "CurrentPage", False)
        ' The checkbox is synced only when the stored current page is the settings page and the
        ' panel holds at least one control.
        If ActualPage = "settingsmenu" Then
            If MainPanel.Controls.Count > 0 Then
                ' The settings page is taken to be the last control on MainPanel; DirectCast
                ' throws InvalidCastException if that control is not an FrmSetCom.
                Dim setComForm As ZenteVex.FrmSetCom = DirectCast(MainPanel.Controls(MainPanel.Controls.Count - 1), ZenteVex.FrmSetCom)
                setComForm._CRPenable_0.Checked = (DeviceSetupModule.CrpOutputEnabled = 1)
            End If
        End If

    End Sub

    Private Sub InitLanguageDIAGNOSERESET_DATA(ByVal sender As Object, ByVal e As EventArgs) Handles resetdiagnosticdatamenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageDIAGNOSEOUTPUT(ByVal sender As Object, ByVal e As EventArgs) Handles outputdiagnosemenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageDIAGNOSERESET_COUNTER(ByVal sender As Object, ByVal e As EventArgs) Handles resetcountersmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageCUSTOM_MAP_transmit(ByVal sender As Object, ByVal e As EventArgs) Handles transmitcustommapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageCUSTOM_MAP_receive(ByVal sender As Object, ByVal e As EventArgs) Handles receivecustommapmenu2.Click
        RunMenuCommand(sender)
    End Sub

    Private Sub InitLanguageABOUT(ByVal sender As Object, ByVal e As EventArgs) Handles aboutmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageSetting(ByVal sender As Object, ByVal e As EventArgs) Handles settingsmenu.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageLearnmap(ByVal sender As Object, ByVal e As EventArgs) Handles transmitlearnmapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageLearnmaprec(ByVal sender As Object, ByVal e As EventArgs) Handles receivelearnmapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageLearnfunc(ByVal sender As Object, ByVal e As EventArgs) Handles learnfunctionsmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguagehdr(ByVal sender As Object, ByVal e As EventArgs) Handles HDRCRPmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageTrasrecSubMenu(ByVal sender As Object, ByVal e As EventArgs) Handles trasrecmenuSubMenu.Click
        RunMenuCommand(sender)
    End Sub

    Public Sub RunMenuCommand(ByVal sender As Object)

        ' Checks compare exact types, so a subclass of these item types or any other sender type
        ' opens nothing, and a Nothing sender throws at GetType.
        If GetType(ToolStripMenuItem) Is sender.GetType Then
            MenuController.OpenMenu(CStr(CType(sender, ToolStripMenuItem).Tag))
        ElseIf GetType(ToolStripButton) Is sender.GetType Then
            MenuController.OpenMenu(CStr(CType(sender, ToolStripButton).Tag))
        ElseIf GetType(DevComponents.DotNetBar.ButtonItem) Is sender.GetType Then
            MenuController.OpenMenu(CStr(CType(sender, DevComponents.DotNetBar.ButtonItem).Tag))
        End If
    End Sub


    Private Sub InitLanguageprogrammain(ByVal sender As Object, ByVal e As EventArgs) Handles programmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageTRANSMITMAPmain(ByVal sender As Object, ByVal e As EventArgs) Handles transmitmainmapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageRECEIVEMAPmain(ByVal sender As Object, ByVal e As EventArgs) Handles receivemainmapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageTRANSMITMAPSETUPmain(ByVal sender As Object, ByVal e As EventArgs) Handles transmitsetupmapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageRECEIVEMAPSETUPmain(ByVal sender As Object, ByVal e As EventArgs) Handles receivesetupmapmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageNEWKERNELFILEFLASHINGmain(ByVal sender As Object, ByVal e As EventArgs) Handles newkernelfilesflashingmenu2.Click
        RunMenuCommand(sender)
    End Sub
    Private Sub InitLanguageMEMUPLOADmain(ByVal sender As Object, ByVal e As EventArgs) Handles memoryuploadmenu2.Click
        RunMenuCommand(sender)
    End Sub

    Private Sub Line_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Line.Click
        Dim tmp As Integer = 0
        ' tmp is a local holder set to 0 for the call, and it is not read afterwards.
        Call MainFormHelper.OnUserActivity(tmp)

    End Sub

    Private Sub frmMDI_Paint(ByVal eventSender As Object, ByVal eventArgs As PaintEventArgs) Handles Me.Paint
        ' Recomputes all scaled sizes on every repaint, so a DPI change takes effect the next time
        ' the form paints.
        UpdateDpiScaling()
    End Sub

    Public Sub UpdateDpiScaling()
        DeviceGridUtilities.ScaleFactor = TorriRix.ScreenInfo.GetScreenBasedMultiplier(Me)

        Dim g As System.Drawing.Graphics = Me.CreateGraphics
        ' Ratio to the 96 DPI baseline: 144 DPI gives 1.5, while 96 DPI gives 1.
        DeviceSetupModule.ScaleFactor = g.DpiX / 96
        g.Dispose()
        ' These three sizes are taken before the clamp below, so they use the full ratio. At 1.5
        ' they come to 24, 27 and 30.
        DeviceSetupModule.ScaledSize16 = CInt(16 * DeviceSetupModule.ScaleFactor)
        DeviceSetupModule.RowHeight = CInt(18 * DeviceSetupModule.ScaleFactor)
        DeviceSetupModule.ScaledSize20 = CInt(20 * DeviceSetupModule.ScaleFactor)
        ' Only the factor itself is capped; the toolbar loop below and any later reader of
        ' ScaleFactor see at most 1.3.
        If DeviceSetupModule.ScaleFactor > 1.3 Then DeviceSetupModule.ScaleFactor = 1.3

        For Each item As DevComponents.DotNetBar.BaseItem In MainToolStripDev.Items
            If item.GetType Is GetType(DevComponents.DotNetBar.ButtonItem) Then
                ' Only entries whose type is exactly ButtonItem get a square image size: at 144
                ' DPI the capped 1.3 gives CInt(20.8) = 21 pixels, and at 96 DPI the size stays
                ' 16.
                CType(item, DevComponents.DotNetBar.ButtonItem).ImageFixedSize = New System.Drawing.Size(CInt(16 * DeviceSetupModule.ScaleFactor), CInt(16 * DeviceSetupModule.ScaleFactor))
            End If

        Next
    End Sub

    ''' <summary>
    ''' Bound to Changed through Handles next to OnFileChanged, but it returns at once, so only
    ''' OnFileChanged acts on a change.
    ''' </summary>
    Private Sub OnFileCreated(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles MyFileSystemWatcher.Changed
        Return
    End Sub

End Class
End Namespace
