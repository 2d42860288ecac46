Namespace App.MenuModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MainTime = New System.Windows.Forms.Timer(Me.components)
        Me.EndTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me._StatusBar_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Progresso = New System.Windows.Forms.ToolStripProgressBar()
        Me.ChartingToolIsRunningIcon = New System.Windows.Forms.ToolStripStatusLabel()
        Me.separator1 = New DevComponents.DotNetBar.Separator()
        Me.separator2 = New DevComponents.DotNetBar.Separator()
        Me.FiledialogFont = New System.Windows.Forms.FontDialog()
        Me.FiledialogSave = New System.Windows.Forms.SaveFileDialog()
        Me.FiledialogOpen = New System.Windows.Forms.OpenFileDialog()
        Me.CalibSplitter = New System.Windows.Forms.SplitContainer()
        Me.CalibTab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ContainerSContainer = New System.Windows.Forms.TableLayoutPanel()
        Me.Start1 = New DalmeTra.Start()
        Me.SuperMainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainToolStripDev = New DevComponents.DotNetBar.Bar()
        Me.mapmanagermenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.Newmapenginemenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.newmapsetupmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.newmaplearnmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.newmapcustommenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.DeletemapSeparator2 = New DevComponents.DotNetBar.LabelItem()
        Me.deletemapmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.viewmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.view_controlcontainter = New DevComponents.DotNetBar.ComboBoxItem()
        Me.ToolStripSeparator2 = New DevComponents.DotNetBar.LabelItem()
        Me.alternatetreearrayviewmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ToolStripSeparator1 = New DevComponents.DotNetBar.LabelItem()
        Me.viewoptionsmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.Compare2 = New DevComponents.DotNetBar.ButtonItem()
        Me.Line = New DevComponents.DotNetBar.ButtonItem()
        Me.settingsmenu = New DevComponents.DotNetBar.ButtonItem()
        Me.aboutmenu2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ToolStripSeparator4 = New DevComponents.DotNetBar.LabelItem()
        Me.StatusBar.SuspendLayout()
        CType(Me.CalibSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CalibSplitter.SuspendLayout()
        Me.CalibTab.SuspendLayout()
        Me.ContainerSContainer.SuspendLayout()
        Me.SuperMainLayout.SuspendLayout()
        CType(Me.MainToolStripDev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainTime
        '
        Me.MainTime.Interval = 60
        '
        'EndTimer
        '
        Me.EndTimer.Interval = 250
        '
        'StatusBar
        '
        Me.StatusBar.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._StatusBar_Panel1, Me._StatusBar_Panel2, Me._StatusBar_Panel3, Me._StatusBar_Panel4, Me._StatusBar_Panel5, Me._StatusBar_Panel6, Me.Progresso, Me.ChartingToolIsRunningIcon})
        Me.StatusBar.Location = New System.Drawing.Point(0, 589)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(784, 22)
        Me.StatusBar.TabIndex = 0
        '
        '_StatusBar_Panel1
        '
        Me._StatusBar_Panel1.Name = "_StatusBar_Panel1"
        Me._StatusBar_Panel1.Size = New System.Drawing.Size(0, 24)
        Me._StatusBar_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel1.Visible = False
        '
        '_StatusBar_Panel2
        '
        Me._StatusBar_Panel2.Name = "_StatusBar_Panel2"
        Me._StatusBar_Panel2.Size = New System.Drawing.Size(0, 24)
        Me._StatusBar_Panel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel2.Visible = False
        '
        '_StatusBar_Panel3
        '
        Me._StatusBar_Panel3.Name = "_StatusBar_Panel3"
        Me._StatusBar_Panel3.Size = New System.Drawing.Size(0, 24)
        Me._StatusBar_Panel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel3.Visible = False
        '
        '_StatusBar_Panel4
        '
        Me._StatusBar_Panel4.Name = "_StatusBar_Panel4"
        Me._StatusBar_Panel4.Size = New System.Drawing.Size(0, 24)
        Me._StatusBar_Panel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel4.Visible = False
        '
        '_StatusBar_Panel5
        '
        Me._StatusBar_Panel5.Name = "_StatusBar_Panel5"
        Me._StatusBar_Panel5.Size = New System.Drawing.Size(0, 24)
        Me._StatusBar_Panel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel5.Visible = False
        '
        '_StatusBar_Panel6
        '
        Me._StatusBar_Panel6.Name = "_StatusBar_Panel6"
        Me._StatusBar_Panel6.Size = New System.Drawing.Size(0, 24)
        Me._StatusBar_Panel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel6.Visible = False
        '
        'Progresso
        '
        Me.Progresso.Name = "Progresso"
        Me.Progresso.Size = New System.Drawing.Size(100, 23)
        Me.Progresso.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Progresso.Visible = False
        '
        'ChartingToolIsRunningIcon
        '
        Me.ChartingToolIsRunningIcon.Image = My.Resources.chart3b
        Me.ChartingToolIsRunningIcon.Name = "ChartingToolIsRunningIcon"
        Me.ChartingToolIsRunningIcon.Size = New System.Drawing.Size(24, 24)
        Me.ChartingToolIsRunningIcon.Visible = False
        '
        'separator1
        '
        Me.separator1.FixedSize = New System.Drawing.Size(3, 16)
        Me.separator1.Name = "separator1"
        '
        'separator2
        '
        Me.separator2.FixedSize = New System.Drawing.Size(3, 16)
        Me.separator2.Name = "separator2"
        Me.separator2.Visible = False
        '
        'CalibSplitter
        '
        Me.CalibSplitter.BackColor = System.Drawing.Color.Transparent
        Me.CalibSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibSplitter.Location = New System.Drawing.Point(3, 185)
        Me.CalibSplitter.Name = "CalibSplitter"
        Me.CalibSplitter.Panel2Collapsed = True
        Me.CalibSplitter.Size = New System.Drawing.Size(772, 176)
        Me.CalibSplitter.SplitterDistance = 214
        Me.CalibSplitter.TabIndex = 72
        '
        'CalibTab
        '
        Me.CalibTab.Controls.Add(Me.TabPage1)
        Me.CalibTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibTab.Location = New System.Drawing.Point(0, 0)
        Me.CalibTab.Margin = New System.Windows.Forms.Padding(0)
        Me.CalibTab.Name = "CalibTab"
        Me.CalibTab.SelectedIndex = 0
        Me.CalibTab.Size = New System.Drawing.Size(778, 182)
        Me.CalibTab.TabIndex = 73
        Me.CalibTab.Visible = False
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(770, 149)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ContainerSContainer
        '
        Me.ContainerSContainer.ColumnCount = 1
        Me.ContainerSContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContainerSContainer.Controls.Add(Me.CalibTab, 0, 0)
        Me.ContainerSContainer.Controls.Add(Me.CalibSplitter, 0, 1)
        Me.ContainerSContainer.Controls.Add(Me.Start1, 0, 2)
        Me.ContainerSContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContainerSContainer.Location = New System.Drawing.Point(3, 38)
        Me.ContainerSContainer.Name = "ContainerSContainer"
        Me.ContainerSContainer.RowCount = 3
        Me.ContainerSContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ContainerSContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ContainerSContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ContainerSContainer.Size = New System.Drawing.Size(778, 548)
        Me.ContainerSContainer.TabIndex = 74
        '
        'Start1
        '
        Me.Start1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Start1.Location = New System.Drawing.Point(4, 369)
        Me.Start1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Start1.Name = "Start1"
        Me.Start1.Size = New System.Drawing.Size(770, 174)
        Me.Start1.TabIndex = 74
        '
        'SuperMainLayout
        '
        Me.SuperMainLayout.ColumnCount = 1
        Me.SuperMainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SuperMainLayout.Controls.Add(Me.ContainerSContainer, 0, 1)
        Me.SuperMainLayout.Controls.Add(Me.MainToolStripDev, 0, 0)
        Me.SuperMainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperMainLayout.Location = New System.Drawing.Point(0, 0)
        Me.SuperMainLayout.Name = "SuperMainLayout"
        Me.SuperMainLayout.RowCount = 2
        Me.SuperMainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.SuperMainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SuperMainLayout.Size = New System.Drawing.Size(784, 589)
        Me.SuperMainLayout.TabIndex = 98
        '
        'MainToolStripDev
        '
        Me.MainToolStripDev.BackColor = System.Drawing.Color.White
        Me.MainToolStripDev.CanAutoHide = False
        Me.MainToolStripDev.CanDockBottom = False
        Me.MainToolStripDev.CanDockLeft = False
        Me.MainToolStripDev.CanDockRight = False
        Me.MainToolStripDev.CanDockTab = False
        Me.MainToolStripDev.CanDockTop = False
        Me.MainToolStripDev.CanMaximizeFloating = False
        Me.MainToolStripDev.CanMove = False
        Me.MainToolStripDev.CanReorderTabs = False
        Me.MainToolStripDev.CanUndock = False
        Me.MainToolStripDev.ColorScheme.BarBackground = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.BarCaptionInactiveBackground = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.ItemExpandedBackground = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.MenuSide = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.MenuSide2 = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.MenuUnusedBackground = System.Drawing.Color.White
        Me.MainToolStripDev.ColorScheme.MenuUnusedSide = System.Drawing.Color.White
        Me.MainToolStripDev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainToolStripDev.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.MainToolStripDev.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.Always
        Me.MainToolStripDev.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MainToolStripDev.IsMaximized = False
        Me.MainToolStripDev.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.mapmanagermenu2, Me.viewmenu2, Me.Compare2, Me.Line, Me.settingsmenu, Me.aboutmenu2})
        Me.MainToolStripDev.ItemSpacing = 5
        Me.MainToolStripDev.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStripDev.Margin = New System.Windows.Forms.Padding(0)
        Me.MainToolStripDev.MinimumSize = New System.Drawing.Size(0, 30)
        Me.MainToolStripDev.Name = "MainToolStripDev"
        Me.MainToolStripDev.Size = New System.Drawing.Size(784, 32)
        Me.MainToolStripDev.Stretch = True
        Me.MainToolStripDev.TabIndex = 1
        Me.MainToolStripDev.TabStop = False
        '
        'mapmanagermenu2
        '
        Me.mapmanagermenu2.AutoExpandOnClick = True
        Me.mapmanagermenu2.Name = "mapmanagermenu2"
        Me.mapmanagermenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Newmapenginemenu2, Me.newmapsetupmenu2, Me.newmaplearnmenu2, Me.newmapcustommenu2, Me.DeletemapSeparator2, Me.deletemapmenu2})
        Me.mapmanagermenu2.Tag = "mapmanagermenu"
        Me.mapmanagermenu2.Text = "mapmanagermenu"
        '
        'Newmapenginemenu2
        '
        Me.Newmapenginemenu2.Name = "Newmapenginemenu2"
        Me.Newmapenginemenu2.Tag = "Newmapenginemenu"
        Me.Newmapenginemenu2.Text = "Newmapenginemenu"
        '
        'newmapsetupmenu2
        '
        Me.newmapsetupmenu2.Name = "newmapsetupmenu2"
        Me.newmapsetupmenu2.Tag = "newmapsetupmenu"
        Me.newmapsetupmenu2.Text = "newmapsetupmenu"
        '
        'newmaplearnmenu2
        '
        Me.newmaplearnmenu2.Name = "newmaplearnmenu2"
        Me.newmaplearnmenu2.Tag = "newmaplearnmenu"
        Me.newmaplearnmenu2.Text = "newmaplearnmenu"
        '
        'newmapcustommenu2
        '
        Me.newmapcustommenu2.Name = "newmapcustommenu2"
        Me.newmapcustommenu2.Tag = "newmapcustommenu"
        Me.newmapcustommenu2.Text = "newmapcustommenu"
        '
        'DeletemapSeparator2
        '
        Me.DeletemapSeparator2.BackColor = System.Drawing.SystemColors.Control
        Me.DeletemapSeparator2.Name = "DeletemapSeparator2"
        '
        'deletemapmenu2
        '
        Me.deletemapmenu2.Name = "deletemapmenu2"
        Me.deletemapmenu2.Tag = "deletemapmenu"
        Me.deletemapmenu2.Text = "deletemapmenu"
        '
        'viewmenu2
        '
        Me.viewmenu2.AutoExpandOnClick = True
        Me.viewmenu2.Name = "viewmenu2"
        Me.viewmenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.view_controlcontainter, Me.ToolStripSeparator2, Me.alternatetreearrayviewmenu2, Me.ToolStripSeparator1, Me.viewoptionsmenu2})
        Me.viewmenu2.Tag = "viewmenu"
        Me.viewmenu2.Text = "viewmenu"
        '
        'view_controlcontainter
        '
        Me.view_controlcontainter.DropDownHeight = 106
        Me.view_controlcontainter.ItemHeight = 21
        Me.view_controlcontainter.Name = "view_controlcontainter"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'alternatetreearrayviewmenu2
        '
        Me.alternatetreearrayviewmenu2.AutoCheckOnClick = True
        Me.alternatetreearrayviewmenu2.Name = "alternatetreearrayviewmenu2"
        Me.alternatetreearrayviewmenu2.Tag = "alternatetreearrayviewmenu"
        Me.alternatetreearrayviewmenu2.Text = "alternatetreearrayviewmenu"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'viewoptionsmenu2
        '
        Me.viewoptionsmenu2.Name = "viewoptionsmenu2"
        Me.viewoptionsmenu2.Tag = "viewoptionsmenu"
        Me.viewoptionsmenu2.Text = "viewoptionsmenu"
        '
        'Compare2
        '
        Me.Compare2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.Compare2.Name = "Compare2"
        Me.Compare2.Text = "Compare off"
        Me.Compare2.Visible = False
        '
        'Line
        '
        Me.Line.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.Line.Image = My.Resources.I16c_semafororosso16x16
        Me.Line.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.Line.Name = "Line"
        Me.Line.Visible = False
        '
        'settingsmenu
        '
        Me.settingsmenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.settingsmenu.Image = My.Resources.gear_16
        Me.settingsmenu.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.settingsmenu.Name = "settingsmenu"
        Me.settingsmenu.Tag = "settingsmenu"
        '
        'aboutmenu2
        '
        Me.aboutmenu2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.aboutmenu2.Image = My.Resources.info
        Me.aboutmenu2.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.aboutmenu2.Name = "aboutmenu2"
        Me.aboutmenu2.Tag = "aboutmenu"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(784, 611)
        Me.Controls.Add(Me.SuperMainLayout)
        Me.Controls.Add(Me.StatusBar)
        Me.Enabled = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(11, 37)
        Me.MinimumSize = New System.Drawing.Size(450, 450)
        Me.Name = "FrmMDI"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ECT Calibration Editor"
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        CType(Me.CalibSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CalibSplitter.ResumeLayout(False)
        Me.CalibTab.ResumeLayout(False)
        Me.ContainerSContainer.ResumeLayout(False)
        Me.SuperMainLayout.ResumeLayout(False)
        CType(Me.MainToolStripDev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents MainTime As System.Windows.Forms.Timer
    Public WithEvents EndTimer As System.Windows.Forms.Timer
    Public WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Public WithEvents FiledialogFont As System.Windows.Forms.FontDialog
    Public WithEvents FiledialogSave As System.Windows.Forms.SaveFileDialog
    Public WithEvents FiledialogOpen As System.Windows.Forms.OpenFileDialog
    Private WithEvents _StatusBar_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel2 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel3 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel4 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel5 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CalibSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents Progresso As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents CalibTab As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ContainerSContainer As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Start1 As DalmeTra.Start
    Friend WithEvents SuperMainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainToolStripDev As DevComponents.DotNetBar.Bar
    Friend WithEvents mapmanagermenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Newmapenginemenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents newmapsetupmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents newmaplearnmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents DeletemapSeparator2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents deletemapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents viewmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolStripSeparator2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents alternatetreearrayviewmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Line As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolStripSeparator4 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents settingsmenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents aboutmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolStripSeparator1 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents viewoptionsmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Compare2 As DevComponents.DotNetBar.ButtonItem
    Public WithEvents view_controlcontainter As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents newmapcustommenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ChartingToolIsRunningIcon As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents separator1 As DevComponents.DotNetBar.Separator
    Friend WithEvents separator2 As DevComponents.DotNetBar.Separator
End Class
End Namespace
