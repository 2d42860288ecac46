Namespace MainMenu
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainMenuForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainMenuForm))
        Me.MenuToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerVerificaServer = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog2 = New System.Windows.Forms.SaveFileDialog()
        Me.FontPicker = New System.Windows.Forms.FontDialog()
        Me.ColorPicker = New System.Windows.Forms.ColorDialog()
        Me.PrintSetup = New System.Windows.Forms.PrintDialog()
        Me.MainTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainToolBar = New System.Windows.Forms.MenuStrip()
        Me.Manufacturer = New System.Windows.Forms.ToolStripMenuItem()
        Me.lineT = New System.Windows.Forms.ToolStripMenuItem()
        Me.deviceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.profilefunctions = New System.Windows.Forms.ToolStripMenuItem()
        Me.profileT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProfileListSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.displayT = New System.Windows.Forms.ToolStripMenuItem()
        Me.CalibrationsBeingEdited = New System.Windows.Forms.ToolStripMenuItem()
        Me.mapeditorT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ASAP3T = New System.Windows.Forms.ToolStripMenuItem()
        Me.meminterfaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.alignmentT = New System.Windows.Forms.ToolStripMenuItem()
        Me.alignVertical = New System.Windows.Forms.ToolStripMenuItem()
        Me.alignHorizontal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ECTChartingToolT = New System.Windows.Forms.ToolStripMenuItem()
        Me.EvteLioT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ECU_LoggerT = New System.Windows.Forms.ToolStripMenuItem()
        Me.WorkSpaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadWorkspaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveWorkspaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteWorkspaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContinuousLogSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ELVENOLoggerModeT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsT = New System.Windows.Forms.ToolStripMenuItem()
        Me.languageT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Language_0_t = New System.Windows.Forms.ToolStripMenuItem()
        Me.Language_1_T = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsT = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.websiteT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Efiwikidoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChangeLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReportIssue = New System.Windows.Forms.ToolStripMenuItem()
        Me.collectinfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenELVENOInfoFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckForUpdates = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DisclaimerT = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Notifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoAlignLabel = New System.Windows.Forms.Label()
        Me.MenuStripEnd = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItemExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemIconize = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainMenuPaneL = New DevComponents.DotNetBar.PanelEx()
        Me.MainToolBar.SuspendLayout()
        Me.MenuStripEnd.SuspendLayout()
        Me.MenuLayout.SuspendLayout()
        Me.MainMenuPaneL.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimerVerificaServer
        '
        Me.TimerVerificaServer.Interval = 3000
        '
        'MainTimer
        '
        Me.MainTimer.Interval = 200
        '
        'MainToolBar
        '
        Me.MainToolBar.BackColor = System.Drawing.Color.AliceBlue
        Me.MainToolBar.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainToolBar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MainToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Manufacturer, Me.lineT, Me.deviceT, Me.profilefunctions, Me.displayT, Me.CalibrationsBeingEdited, Me.mapeditorT, Me.ASAP3T, Me.meminterfaceT, Me.alignmentT, Me.ECTChartingToolT, Me.EvteLioT, Me.ECU_LoggerT, Me.WorkSpaceT, Me.ToolsT, Me.HelpMenu, Me.Notifica})
        Me.MainToolBar.Location = New System.Drawing.Point(2, 2)
        Me.MainToolBar.Name = "MainToolBar"
        Me.MainToolBar.ShowItemToolTips = True
        Me.MainToolBar.Size = New System.Drawing.Size(1008, 29)
        Me.MainToolBar.TabIndex = 50
        Me.MainToolBar.Text = "MainMenuStrip"
        '
        'Manufacturer
        '
        Me.Manufacturer.Image = My.Resources.newlogo_parziale_16
        Me.Manufacturer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Manufacturer.Name = "Manufacturer"
        Me.Manufacturer.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.Manufacturer.Size = New System.Drawing.Size(49, 25)
        '
        'lineT
        '
        Me.lineT.Name = "lineT"
        Me.lineT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.lineT.Size = New System.Drawing.Size(12, 25)
        Me.lineT.Visible = False
        '
        'deviceT
        '
        Me.deviceT.AutoToolTip = True
        Me.deviceT.Image = My.Resources.Device
        Me.deviceT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.deviceT.Name = "deviceT"
        Me.deviceT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.deviceT.Size = New System.Drawing.Size(34, 25)
        '
        'profilefunctions
        '
        Me.profilefunctions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.profileT, Me.ProfileListSeparator})
        Me.profilefunctions.Image = My.Resources.wlm
        Me.profilefunctions.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.profilefunctions.ImageTransparentColor = System.Drawing.Color.White
        Me.profilefunctions.Name = "profilefunctions"
        Me.profilefunctions.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.profilefunctions.Size = New System.Drawing.Size(34, 25)
        '
        'profileT
        '
        Me.profileT.Name = "profileT"
        Me.profileT.Size = New System.Drawing.Size(81, 22)
        Me.profileT.Text = "p"
        '
        'ProfileListSeparator
        '
        Me.ProfileListSeparator.Name = "ProfileListSeparator"
        Me.ProfileListSeparator.Size = New System.Drawing.Size(78, 6)
        '
        'displayT
        '
        Me.displayT.AutoToolTip = True
        Me.displayT.Image = My.Resources.mycomputer_1504_32
        Me.displayT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.displayT.ImageTransparentColor = System.Drawing.Color.White
        Me.displayT.Name = "displayT"
        Me.displayT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.displayT.Size = New System.Drawing.Size(34, 25)
        '
        'CalibrationsBeingEdited
        '
        Me.CalibrationsBeingEdited.BackColor = System.Drawing.Color.Gold
        Me.CalibrationsBeingEdited.Name = "CalibrationsBeingEdited"
        Me.CalibrationsBeingEdited.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.CalibrationsBeingEdited.Size = New System.Drawing.Size(40, 25)
        Me.CalibrationsBeingEdited.Text = "CBE"
        Me.CalibrationsBeingEdited.Visible = False
        '
        'mapeditorT
        '
        Me.mapeditorT.AutoToolTip = True
        Me.mapeditorT.Image = My.Resources._3dgr
        Me.mapeditorT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mapeditorT.ImageTransparentColor = System.Drawing.Color.White
        Me.mapeditorT.Name = "mapeditorT"
        Me.mapeditorT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.mapeditorT.Size = New System.Drawing.Size(34, 25)
        '
        'ASAP3T
        '
        Me.ASAP3T.Image = My.Resources.asap3
        Me.ASAP3T.Name = "ASAP3T"
        Me.ASAP3T.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.ASAP3T.Size = New System.Drawing.Size(78, 25)
        Me.ASAP3T.Text = "ASAP3"
        Me.ASAP3T.Visible = False
        '
        'meminterfaceT
        '
        Me.meminterfaceT.AutoToolTip = True
        Me.meminterfaceT.Image = My.Resources.quick_restart_1542_128
        Me.meminterfaceT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.meminterfaceT.Name = "meminterfaceT"
        Me.meminterfaceT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.meminterfaceT.Size = New System.Drawing.Size(34, 25)
        '
        'alignmentT
        '
        Me.alignmentT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.alignVertical, Me.alignHorizontal})
        Me.alignmentT.Image = My.Resources.arrange
        Me.alignmentT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.alignmentT.Name = "alignmentT"
        Me.alignmentT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.alignmentT.Size = New System.Drawing.Size(28, 25)
        '
        'alignVertical
        '
        Me.alignVertical.Name = "alignVertical"
        Me.alignVertical.Size = New System.Drawing.Size(80, 22)
        Me.alignVertical.Text = "a"
        '
        'alignHorizontal
        '
        Me.alignHorizontal.Name = "alignHorizontal"
        Me.alignHorizontal.Size = New System.Drawing.Size(80, 22)
        Me.alignHorizontal.Text = "a"
        Me.alignHorizontal.Visible = False
        '
        'ECTChartingToolT
        '
        Me.ECTChartingToolT.AutoToolTip = True
        Me.ECTChartingToolT.Image = My.Resources.Chart3b
        Me.ECTChartingToolT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ECTChartingToolT.Name = "ECTChartingToolT"
        Me.ECTChartingToolT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.ECTChartingToolT.Size = New System.Drawing.Size(34, 25)
        '
        'EvteLioT
        '
        Me.EvteLioT.Image = My.Resources.wave
        Me.EvteLioT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EvteLioT.Name = "EvteLioT"
        Me.EvteLioT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.EvteLioT.Size = New System.Drawing.Size(34, 25)
        '
        'ECU_LoggerT
        '
        Me.ECU_LoggerT.Image = My.Resources.cameraLog_16
        Me.ECU_LoggerT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ECU_LoggerT.Name = "ECU_LoggerT"
        Me.ECU_LoggerT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.ECU_LoggerT.Size = New System.Drawing.Size(97, 25)
        Me.ECU_LoggerT.Text = "ECU Logger"
        Me.ECU_LoggerT.ToolTipText = "ECU Logger"
        Me.ECU_LoggerT.Visible = False
        '
        'WorkSpaceT
        '
        Me.WorkSpaceT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadWorkspaceT, Me.SaveWorkspaceT, Me.DeleteWorkspaceT, Me.ContinuousLogSeparator, Me.ELVENOLoggerModeT})
        Me.WorkSpaceT.Image = My.Resources.workspace
        Me.WorkSpaceT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.WorkSpaceT.Name = "WorkSpaceT"
        Me.WorkSpaceT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.WorkSpaceT.Size = New System.Drawing.Size(34, 25)
        '
        'LoadWorkspaceT
        '
        Me.LoadWorkspaceT.Name = "LoadWorkspaceT"
        Me.LoadWorkspaceT.Size = New System.Drawing.Size(274, 22)
        Me.LoadWorkspaceT.Text = "load workspace"
        '
        'SaveWorkspaceT
        '
        Me.SaveWorkspaceT.Name = "SaveWorkspaceT"
        Me.SaveWorkspaceT.Size = New System.Drawing.Size(274, 22)
        Me.SaveWorkspaceT.Text = "save workspace"
        '
        'DeleteWorkspaceT
        '
        Me.DeleteWorkspaceT.Name = "DeleteWorkspaceT"
        Me.DeleteWorkspaceT.Size = New System.Drawing.Size(274, 22)
        Me.DeleteWorkspaceT.Text = "delete workspace"
        '
        'ContinuousLogSeparator
        '
        Me.ContinuousLogSeparator.Name = "ContinuousLogSeparator"
        Me.ContinuousLogSeparator.Size = New System.Drawing.Size(271, 6)
        Me.ContinuousLogSeparator.Visible = False
        '
        'ELVENOLoggerModeT
        '
        Me.ELVENOLoggerModeT.Name = "ELVENOLoggerModeT"
        Me.ELVENOLoggerModeT.Size = New System.Drawing.Size(274, 22)
        Me.ELVENOLoggerModeT.Text = "ELVENO Logger - Continuous mode enable"
        Me.ELVENOLoggerModeT.Visible = False
        '
        'ToolsT
        '
        Me.ToolsT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.languageT, Me.OptionsT})
        Me.ToolsT.Image = My.Resources.gear_22
        Me.ToolsT.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolsT.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolsT.Name = "ToolsT"
        Me.ToolsT.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.ToolsT.Size = New System.Drawing.Size(82, 25)
        Me.ToolsT.Text = "settings"
        '
        'languageT
        '
        Me.languageT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Language_0_t, Me.Language_1_T})
        Me.languageT.Image = My.Resources.translate
        Me.languageT.Name = "languageT"
        Me.languageT.Size = New System.Drawing.Size(89, 30)
        Me.languageT.Text = "l"
        Me.languageT.Visible = False
        '
        'Language_0_t
        '
        Me.Language_0_t.Name = "Language_0_t"
        Me.Language_0_t.Size = New System.Drawing.Size(80, 22)
        Me.Language_0_t.Text = "0"
        '
        'Language_1_T
        '
        Me.Language_1_T.Name = "Language_1_T"
        Me.Language_1_T.Size = New System.Drawing.Size(80, 22)
        Me.Language_1_T.Text = "1"
        '
        'OptionsT
        '
        Me.OptionsT.Name = "OptionsT"
        Me.OptionsT.Size = New System.Drawing.Size(89, 30)
        Me.OptionsT.Text = "o"
        Me.OptionsT.Visible = False
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.websiteT, Me.Efiwikidoc, Me.ChangeLog, Me.ToolStripSeparator4, Me.ReportIssue, Me.collectinfo, Me.ToolStripSeparator3, Me.CheckForUpdates, Me.ToolStripSeparator2, Me.DisclaimerT, Me.AboutT})
        Me.HelpMenu.Image = My.Resources.Blue_question_mark_22
        Me.HelpMenu.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.HelpMenu.Name = "info"
        Me.HelpMenu.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.HelpMenu.Size = New System.Drawing.Size(34, 25)
        '
        'websiteT
        '
        Me.websiteT.Name = "websiteT"
        Me.websiteT.Size = New System.Drawing.Size(143, 30)
        Me.websiteT.Text = "e"
        '
        'Efiwikidoc
        '
        Me.Efiwikidoc.Name = "Efiwikidoc"
        Me.Efiwikidoc.Size = New System.Drawing.Size(143, 30)
        Me.Efiwikidoc.Text = "Efiwikidoc"
        '
        'ChangeLog
        '
        Me.ChangeLog.Image = My.Resources.changelog
        Me.ChangeLog.Name = "ChangeLog"
        Me.ChangeLog.Size = New System.Drawing.Size(143, 30)
        Me.ChangeLog.Text = "ChangeLog"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(140, 6)
        '
        'ReportIssue
        '
        Me.ReportIssue.Name = "ReportIssue"
        Me.ReportIssue.Size = New System.Drawing.Size(143, 30)
        Me.ReportIssue.Text = "ReportIssue"
        '
        'collectinfo
        '
        Me.collectinfo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenELVENOInfoFile})
        Me.collectinfo.Name = "collectinfo"
        Me.collectinfo.Size = New System.Drawing.Size(143, 30)
        Me.collectinfo.Text = "CollectInfo"
        Me.collectinfo.Visible = False
        '
        'OpenELVENOInfoFile
        '
        Me.OpenELVENOInfoFile.Name = "OpenELVENOInfoFile"
        Me.OpenELVENOInfoFile.Size = New System.Drawing.Size(157, 22)
        Me.OpenELVENOInfoFile.Text = "OpenELVENOInfoFile"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(140, 6)
        '
        'CheckForUpdates
        '
        Me.CheckForUpdates.Name = "CheckForUpdates"
        Me.CheckForUpdates.Size = New System.Drawing.Size(143, 30)
        Me.CheckForUpdates.Text = "c"
        Me.CheckForUpdates.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(140, 6)
        Me.ToolStripSeparator2.Visible = False
        '
        'DisclaimerT
        '
        Me.DisclaimerT.Name = "DisclaimerT"
        Me.DisclaimerT.Size = New System.Drawing.Size(143, 30)
        Me.DisclaimerT.Text = "d"
        '
        'AboutT
        '
        Me.AboutT.Name = "AboutT"
        Me.AboutT.Size = New System.Drawing.Size(143, 30)
        Me.AboutT.Text = "a"
        '
        'Notifica
        '
        Me.Notifica.AutoSize = False
        Me.Notifica.BackColor = System.Drawing.Color.FromArgb(255, 255, 128)
        Me.Notifica.Name = "Notifica"
        Me.Notifica.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.Notifica.Size = New System.Drawing.Size(150, 23)
        Me.Notifica.Visible = False
        '
        'AutoAlignLabel
        '
        Me.AutoAlignLabel.AutoSize = True
        Me.AutoAlignLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AutoAlignLabel.Location = New System.Drawing.Point(544, 124)
        Me.AutoAlignLabel.Name = "AutoAlignLabel"
        Me.AutoAlignLabel.Size = New System.Drawing.Size(22, 15)
        Me.AutoAlignLabel.TabIndex = 51
        Me.AutoAlignLabel.Text = "AL"
        Me.AutoAlignLabel.Visible = False
        '
        'MenuStripEnd
        '
        Me.MenuStripEnd.BackColor = System.Drawing.Color.AliceBlue
        Me.MenuStripEnd.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStripEnd.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemExit, Me.ToolStripMenuItemIconize})
        Me.MenuStripEnd.Location = New System.Drawing.Point(1010, 2)
        Me.MenuStripEnd.Name = "MenuStripEnd"
        Me.MenuStripEnd.Padding = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.MenuStripEnd.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MenuStripEnd.Size = New System.Drawing.Size(1, 29)
        Me.MenuStripEnd.TabIndex = 54
        Me.MenuStripEnd.Visible = False
        '
        'ToolStripMenuItemExit
        '
        Me.ToolStripMenuItemExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripMenuItemExit.Image = My.Resources.uscita
        Me.ToolStripMenuItemExit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItemExit.Name = "ToolStripMenuItemExit"
        Me.ToolStripMenuItemExit.Overflow = System.Windows.Forms.ToolStripItemOverflow.AsNeeded
        Me.ToolStripMenuItemExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ToolStripMenuItemExit.Size = New System.Drawing.Size(33, 25)
        '
        'ToolStripMenuItemIconize
        '
        Me.ToolStripMenuItemIconize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripMenuItemIconize.Image = My.Resources.Minimize_Box_Blue
        Me.ToolStripMenuItemIconize.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItemIconize.Name = "ToolStripMenuItemIconize"
        Me.ToolStripMenuItemIconize.Padding = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.ToolStripMenuItemIconize.Size = New System.Drawing.Size(30, 25)
        Me.ToolStripMenuItemIconize.Text = "ToolStripMenuItem1"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'MenuLayout
        '
        Me.MenuLayout.ColumnCount = 4
        Me.MenuLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.MenuLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MenuLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 1.0!))
        Me.MenuLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.MenuLayout.Controls.Add(Me.MainToolBar, 1, 1)
        Me.MenuLayout.Controls.Add(Me.MenuStripEnd, 2, 1)
        Me.MenuLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MenuLayout.Location = New System.Drawing.Point(0, 0)
        Me.MenuLayout.Name = "MenuLayout"
        Me.MenuLayout.RowCount = 3
        Me.MenuLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.MenuLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MenuLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.MenuLayout.Size = New System.Drawing.Size(1013, 33)
        Me.MenuLayout.TabIndex = 55
        '
        'MainMenuPaneL
        '
        Me.MainMenuPaneL.CanvasColor = System.Drawing.SystemColors.Control
        Me.MainMenuPaneL.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.MainMenuPaneL.Controls.Add(Me.MenuLayout)
        Me.MainMenuPaneL.DisabledBackColor = System.Drawing.Color.Empty
        Me.MainMenuPaneL.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainMenuPaneL.Location = New System.Drawing.Point(0, 0)
        Me.MainMenuPaneL.Name = "MainMenuPaneL"
        Me.MainMenuPaneL.Size = New System.Drawing.Size(1013, 33)
        Me.MainMenuPaneL.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.MainMenuPaneL.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.MainMenuPaneL.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.MainMenuPaneL.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.MainMenuPaneL.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.MainMenuPaneL.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.MainMenuPaneL.Style.GradientAngle = 90
        Me.MainMenuPaneL.TabIndex = 56
        '
        'MainMenuForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1013, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainMenuPaneL)
        Me.Controls.Add(Me.AutoAlignLabel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Enabled = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainToolBar
        Me.MaximizeBox = False
        Me.Name = "MainMenuForm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ECT Main Menu"
        Me.TopMost = True
        Me.MainToolBar.ResumeLayout(False)
        Me.MainToolBar.PerformLayout()
        Me.MenuStripEnd.ResumeLayout(False)
        Me.MenuStripEnd.PerformLayout()
        Me.MenuLayout.ResumeLayout(False)
        Me.MenuLayout.PerformLayout()
        Me.MainMenuPaneL.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public MenuToolTip As System.Windows.Forms.ToolTip
    Public WithEvents TimerVerificaServer As System.Windows.Forms.Timer
    Public OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Public SaveFileDialog2 As System.Windows.Forms.SaveFileDialog
    Public FontPicker As System.Windows.Forms.FontDialog
    Public ColorPicker As System.Windows.Forms.ColorDialog
    Public PrintSetup As System.Windows.Forms.PrintDialog
    Public WithEvents MainTimer As System.Windows.Forms.Timer
    Friend WithEvents MainToolBar As System.Windows.Forms.MenuStrip
    Friend WithEvents Manufacturer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lineT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents deviceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents profilefunctions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents profileT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents displayT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mapeditorT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents meminterfaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents alignmentT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents alignVertical As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents alignHorizontal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents websiteT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoAlignLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileListSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WorkSpaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadWorkspaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveWorkspaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents languageT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Language_0_t As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Language_1_T As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteWorkspaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ECTChartingToolT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStripEnd As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuItemIconize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Efiwikidoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportIssue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Notifica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DisclaimerT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CalibrationsBeingEdited As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContinuousLogSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ELVENOLoggerModeT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents collectinfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenELVENOInfoFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ECU_LoggerT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ASAP3T As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainMenuPaneL As DevComponents.DotNetBar.PanelEx
    Friend WithEvents EvteLioT As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
