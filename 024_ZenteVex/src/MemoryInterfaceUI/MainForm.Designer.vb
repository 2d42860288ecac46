Namespace MemoryInterfaceUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMDI
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        If e AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(e)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Public WithEvents MainTime As System.Windows.Forms.Timer
    Public WithEvents _testo_4 As System.Windows.Forms.Label
    Public WithEvents _testo_5 As System.Windows.Forms.Label
    Public WithEvents BUTTON_ONLINE As System.Windows.Forms.Label
    Public WithEvents BUTTON_OFFLINE As System.Windows.Forms.Label
    Public WithEvents BUTTON_HANDSHAKE As System.Windows.Forms.Label
    Public WithEvents _Bottoni_6 As System.Windows.Forms.Label
    Public WithEvents _Bottoni_4 As System.Windows.Forms.Label
    Public WithEvents _Bottoni_7 As System.Windows.Forms.Label
    Public WithEvents _Bottoni_8 As System.Windows.Forms.Label
    Public WithEvents _Bottoni_5 As System.Windows.Forms.Label
    Public WithEvents _Bottoni_3 As System.Windows.Forms.Label
    Public WithEvents _testo_3 As System.Windows.Forms.Label
    Public WithEvents _testo_2 As System.Windows.Forms.Label
    Public WithEvents _testo_1 As System.Windows.Forms.Label
    Public WithEvents _testo_0 As System.Windows.Forms.Label
    Public WithEvents Contenitore As System.Windows.Forms.Panel
    'Nicht mit dem Code-Editor bearbeiten.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMDI))
        Me.StatusBar = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel5 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel7 = New System.Windows.Forms.ToolStripStatusLabel
        Me.Contenitore = New System.Windows.Forms.Panel
        Me._testo_4 = New System.Windows.Forms.Label
        Me._testo_5 = New System.Windows.Forms.Label
        Me.BUTTON_ONLINE = New System.Windows.Forms.Label
        Me.BUTTON_OFFLINE = New System.Windows.Forms.Label
        Me.BUTTON_HANDSHAKE = New System.Windows.Forms.Label
        Me._Bottoni_6 = New System.Windows.Forms.Label
        Me._Bottoni_4 = New System.Windows.Forms.Label
        Me._Bottoni_7 = New System.Windows.Forms.Label
        Me._Bottoni_8 = New System.Windows.Forms.Label
        Me._Bottoni_5 = New System.Windows.Forms.Label
        Me._Bottoni_3 = New System.Windows.Forms.Label
        Me._testo_3 = New System.Windows.Forms.Label
        Me._testo_2 = New System.Windows.Forms.Label
        Me._testo_1 = New System.Windows.Forms.Label
        Me._testo_0 = New System.Windows.Forms.Label
        Me.MainTime = New System.Windows.Forms.Timer(Me.components)
        Me.MainPanel = New System.Windows.Forms.GroupBox
        Me.selectedControlLayout = New System.Windows.Forms.TableLayoutPanel
        Me.Title = New System.Windows.Forms.Label
        Me.MyFileSystemWatcher = New System.IO.FileSystemWatcher
        Me.mainLayout = New System.Windows.Forms.TableLayoutPanel
        Me.MainToolStripDev = New DevComponents.DotNetBar.Bar
        Me.trasrecmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.programmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.ToolStripSeparator1 = New DevComponents.DotNetBar.LabelItem
        Me.transmitmainmapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.receivemainmapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.setupmapseparator2 = New DevComponents.DotNetBar.LabelItem
        Me.transmitsetupmapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.receivesetupmapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.NKFTSeparator2 = New DevComponents.DotNetBar.LabelItem
        Me.newkernelfilesflashingmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.memoryuploadseparator2 = New DevComponents.DotNetBar.LabelItem
        Me.memoryuploadmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.hdrmainmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.HDRCRPmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.learnmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.transmitlearnmapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.receivelearnmapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.ToolStripSeparator2 = New DevComponents.DotNetBar.LabelItem
        Me.learnfunctionsmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.custommenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.transmitcustommapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.receivecustommapmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.diagnosemenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.resetdiagnosticdatamenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.outputdiagnosemenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.resetcountersmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.customtoolsmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.Line = New DevComponents.DotNetBar.ButtonItem
        Me.Ekey = New DevComponents.DotNetBar.ButtonItem
        Me.settingsmenu = New DevComponents.DotNetBar.ButtonItem
        Me.aboutmenu2 = New DevComponents.DotNetBar.ButtonItem
        Me.separator1 = New DevComponents.DotNetBar.Separator
        Me.separator2 = New DevComponents.DotNetBar.Separator
        Me.separator3 = New DevComponents.DotNetBar.Separator
        Me.separator4 = New DevComponents.DotNetBar.Separator
        Me.separator5 = New DevComponents.DotNetBar.Separator
        Me.ToolStripSeparator4 = New DevComponents.DotNetBar.LabelItem
        Me.trasrecmenuSubMenu = New DevComponents.DotNetBar.ButtonItem
        Me.ProgrammenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.mainmapseparatorToolStripSeparator = New DevComponents.DotNetBar.LabelItem
        Me.transmitmainmapmenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.receivemainmapmenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.setupmapseparatorToolStripSeparator = New DevComponents.DotNetBar.LabelItem
        Me.transmitsetupmapmenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.receivesetupmapmenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.NKFTSeparatorToolStripSeparator = New DevComponents.DotNetBar.LabelItem
        Me.newkernelfilesflashingmenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.memoryuploadseparatorToolStripSeparator = New DevComponents.DotNetBar.LabelItem
        Me.memoryuploadmenuToolStripMenuItem = New DevComponents.DotNetBar.ButtonItem
        Me.StatusBar.SuspendLayout()
        Me.Contenitore.SuspendLayout()
        Me.selectedControlLayout.SuspendLayout()
        CType(Me.MyFileSystemWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mainLayout.SuspendLayout()
        CType(Me.MainToolStripDev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusBar
        '
        Me.StatusBar.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4, Me.ToolStripStatusLabel5, Me.ToolStripStatusLabel6, Me.ToolStripStatusLabel7})
        Me.StatusBar.Location = New System.Drawing.Point(0, 614)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Padding = New System.Windows.Forms.Padding(1, 0, 11, 0)
        Me.StatusBar.Size = New System.Drawing.Size(778, 22)
        Me.StatusBar.TabIndex = 1
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel1.Visible = False
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel2.Visible = False
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel3.Visible = False
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel4.Visible = False
        '
        'ToolStripStatusLabel5
        '
        Me.ToolStripStatusLabel5.Name = "ToolStripStatusLabel5"
        Me.ToolStripStatusLabel5.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel5.Visible = False
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel6.Visible = False
        '
        'ToolStripStatusLabel7
        '
        Me.ToolStripStatusLabel7.Name = "ToolStripStatusLabel7"
        Me.ToolStripStatusLabel7.Size = New System.Drawing.Size(0, 15)
        Me.ToolStripStatusLabel7.Visible = False
        '
        'Contenitore
        '
        Me.Contenitore.BackColor = System.Drawing.SystemColors.Control
        Me.Contenitore.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Contenitore.Controls.Add(Me._testo_4)
        Me.Contenitore.Controls.Add(Me._testo_5)
        Me.Contenitore.Controls.Add(Me.BUTTON_ONLINE)
        Me.Contenitore.Controls.Add(Me.BUTTON_OFFLINE)
        Me.Contenitore.Controls.Add(Me.BUTTON_HANDSHAKE)
        Me.Contenitore.Controls.Add(Me._Bottoni_6)
        Me.Contenitore.Controls.Add(Me._Bottoni_4)
        Me.Contenitore.Controls.Add(Me._Bottoni_7)
        Me.Contenitore.Controls.Add(Me._Bottoni_8)
        Me.Contenitore.Controls.Add(Me._Bottoni_5)
        Me.Contenitore.Controls.Add(Me._Bottoni_3)
        Me.Contenitore.Controls.Add(Me._testo_3)
        Me.Contenitore.Controls.Add(Me._testo_2)
        Me.Contenitore.Controls.Add(Me._testo_1)
        Me.Contenitore.Controls.Add(Me._testo_0)
        Me.Contenitore.Cursor = System.Windows.Forms.Cursors.Default
        Me.Contenitore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Contenitore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Contenitore.Location = New System.Drawing.Point(0, 636)
        Me.Contenitore.Margin = New System.Windows.Forms.Padding(2)
        Me.Contenitore.Name = "Contenitore"
        Me.Contenitore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Contenitore.Size = New System.Drawing.Size(778, 108)
        Me.Contenitore.TabIndex = 0
        Me.Contenitore.TabStop = True
        Me.Contenitore.Visible = False
        '
        '_testo_4
        '
        Me._testo_4.BackColor = System.Drawing.SystemColors.HighlightText
        Me._testo_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._testo_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._testo_4.Location = New System.Drawing.Point(317, 38)
        Me._testo_4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._testo_4.Name = "_testo_4"
        Me._testo_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._testo_4.Size = New System.Drawing.Size(58, 14)
        Me._testo_4.TabIndex = 17
        Me._testo_4.Tag = "STATUSBAR_APPID"
        Me._testo_4.Text = "sbec-testo(4)"
        Me._testo_4.Visible = False
        '
        '_testo_5
        '
        Me._testo_5.BackColor = System.Drawing.SystemColors.HighlightText
        Me._testo_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._testo_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._testo_5.Location = New System.Drawing.Point(323, 51)
        Me._testo_5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._testo_5.Name = "_testo_5"
        Me._testo_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._testo_5.Size = New System.Drawing.Size(58, 14)
        Me._testo_5.TabIndex = 16
        Me._testo_5.Tag = "STATUSBAR_KERID"
        Me._testo_5.Text = "sbec-testo(5)"
        Me._testo_5.Visible = False
        '
        'BUTTON_ONLINE
        '
        Me.BUTTON_ONLINE.BackColor = System.Drawing.SystemColors.HighlightText
        Me.BUTTON_ONLINE.Cursor = System.Windows.Forms.Cursors.Default
        Me.BUTTON_ONLINE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BUTTON_ONLINE.Location = New System.Drawing.Point(125, 45)
        Me.BUTTON_ONLINE.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BUTTON_ONLINE.Name = "BUTTON_ONLINE"
        Me.BUTTON_ONLINE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BUTTON_ONLINE.Size = New System.Drawing.Size(58, 14)
        Me.BUTTON_ONLINE.TabIndex = 14
        Me.BUTTON_ONLINE.Tag = "BUTTON_ONLINE"
        Me.BUTTON_ONLINE.Text = "butt(0)online"
        Me.BUTTON_ONLINE.Visible = False
        '
        'BUTTON_OFFLINE
        '
        Me.BUTTON_OFFLINE.BackColor = System.Drawing.SystemColors.HighlightText
        Me.BUTTON_OFFLINE.Cursor = System.Windows.Forms.Cursors.Default
        Me.BUTTON_OFFLINE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BUTTON_OFFLINE.Location = New System.Drawing.Point(141, 70)
        Me.BUTTON_OFFLINE.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BUTTON_OFFLINE.Name = "BUTTON_OFFLINE"
        Me.BUTTON_OFFLINE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BUTTON_OFFLINE.Size = New System.Drawing.Size(58, 14)
        Me.BUTTON_OFFLINE.TabIndex = 13
        Me.BUTTON_OFFLINE.Tag = "BUTTON_OFFLINE"
        Me.BUTTON_OFFLINE.Text = "butt(2)offline"
        Me.BUTTON_OFFLINE.Visible = False
        '
        'BUTTON_HANDSHAKE
        '
        Me.BUTTON_HANDSHAKE.BackColor = System.Drawing.SystemColors.HighlightText
        Me.BUTTON_HANDSHAKE.Cursor = System.Windows.Forms.Cursors.Default
        Me.BUTTON_HANDSHAKE.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BUTTON_HANDSHAKE.Location = New System.Drawing.Point(131, 58)
        Me.BUTTON_HANDSHAKE.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BUTTON_HANDSHAKE.Name = "BUTTON_HANDSHAKE"
        Me.BUTTON_HANDSHAKE.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BUTTON_HANDSHAKE.Size = New System.Drawing.Size(58, 14)
        Me.BUTTON_HANDSHAKE.TabIndex = 12
        Me.BUTTON_HANDSHAKE.Tag = "BUTTON_HANDSHAKE"
        Me.BUTTON_HANDSHAKE.Text = "butt(1)ready"
        Me.BUTTON_HANDSHAKE.Visible = False
        '
        '_Bottoni_6
        '
        Me._Bottoni_6.BackColor = System.Drawing.SystemColors.HighlightText
        Me._Bottoni_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._Bottoni_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Bottoni_6.Location = New System.Drawing.Point(227, 64)
        Me._Bottoni_6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._Bottoni_6.Name = "_Bottoni_6"
        Me._Bottoni_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Bottoni_6.Size = New System.Drawing.Size(58, 14)
        Me._Bottoni_6.TabIndex = 11
        Me._Bottoni_6.Tag = "BUTTON_F5"
        Me._Bottoni_6.Text = "butt(6)learn"
        Me._Bottoni_6.Visible = False
        '
        '_Bottoni_4
        '
        Me._Bottoni_4.BackColor = System.Drawing.SystemColors.HighlightText
        Me._Bottoni_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._Bottoni_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Bottoni_4.Location = New System.Drawing.Point(227, 38)
        Me._Bottoni_4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._Bottoni_4.Name = "_Bottoni_4"
        Me._Bottoni_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Bottoni_4.Size = New System.Drawing.Size(58, 14)
        Me._Bottoni_4.TabIndex = 10
        Me._Bottoni_4.Tag = "BUTTON_F3"
        Me._Bottoni_4.Text = "butt(4)f3"
        Me._Bottoni_4.Visible = False
        '
        '_Bottoni_7
        '
        Me._Bottoni_7.BackColor = System.Drawing.SystemColors.HighlightText
        Me._Bottoni_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._Bottoni_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Bottoni_7.Location = New System.Drawing.Point(227, 77)
        Me._Bottoni_7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._Bottoni_7.Name = "_Bottoni_7"
        Me._Bottoni_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Bottoni_7.Size = New System.Drawing.Size(58, 14)
        Me._Bottoni_7.TabIndex = 9
        Me._Bottoni_7.Tag = "BUTTON_ERRORS"
        Me._Bottoni_7.Text = "butt(7)err"
        Me._Bottoni_7.Visible = False
        '
        '_Bottoni_8
        '
        Me._Bottoni_8.BackColor = System.Drawing.SystemColors.HighlightText
        Me._Bottoni_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._Bottoni_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Bottoni_8.Location = New System.Drawing.Point(227, 90)
        Me._Bottoni_8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._Bottoni_8.Name = "_Bottoni_8"
        Me._Bottoni_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Bottoni_8.Size = New System.Drawing.Size(58, 14)
        Me._Bottoni_8.TabIndex = 8
        Me._Bottoni_8.Tag = "BUTTON_ENGINE"
        Me._Bottoni_8.Text = "butt(8)Engine"
        Me._Bottoni_8.Visible = False
        '
        '_Bottoni_5
        '
        Me._Bottoni_5.BackColor = System.Drawing.SystemColors.HighlightText
        Me._Bottoni_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._Bottoni_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Bottoni_5.Location = New System.Drawing.Point(227, 51)
        Me._Bottoni_5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._Bottoni_5.Name = "_Bottoni_5"
        Me._Bottoni_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Bottoni_5.Size = New System.Drawing.Size(58, 14)
        Me._Bottoni_5.TabIndex = 7
        Me._Bottoni_5.Tag = "BUTTON_F4"
        Me._Bottoni_5.Text = "butt(5)f4"
        Me._Bottoni_5.Visible = False
        '
        '_Bottoni_3
        '
        Me._Bottoni_3.BackColor = System.Drawing.SystemColors.HighlightText
        Me._Bottoni_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Bottoni_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Bottoni_3.Location = New System.Drawing.Point(227, 26)
        Me._Bottoni_3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._Bottoni_3.Name = "_Bottoni_3"
        Me._Bottoni_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Bottoni_3.Size = New System.Drawing.Size(58, 14)
        Me._Bottoni_3.TabIndex = 6
        Me._Bottoni_3.Tag = "BUTTON_F2"
        Me._Bottoni_3.Text = "butt(3)f2"
        Me._Bottoni_3.Visible = False
        '
        '_testo_3
        '
        Me._testo_3.BackColor = System.Drawing.SystemColors.HighlightText
        Me._testo_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._testo_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._testo_3.Location = New System.Drawing.Point(307, 26)
        Me._testo_3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._testo_3.Name = "_testo_3"
        Me._testo_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._testo_3.Size = New System.Drawing.Size(58, 14)
        Me._testo_3.TabIndex = 5
        Me._testo_3.Tag = "STATUSBAR_COMPARE_OFF"
        Me._testo_3.Text = "sbec-testo(3)"
        Me._testo_3.Visible = False
        '
        '_testo_2
        '
        Me._testo_2.BackColor = System.Drawing.SystemColors.HighlightText
        Me._testo_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._testo_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._testo_2.Location = New System.Drawing.Point(294, 13)
        Me._testo_2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._testo_2.Name = "_testo_2"
        Me._testo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._testo_2.Size = New System.Drawing.Size(58, 14)
        Me._testo_2.TabIndex = 4
        Me._testo_2.Tag = "STATUSBAR_COMPARE_BYTE"
        Me._testo_2.Text = "sbec-testo(2)"
        Me._testo_2.Visible = False
        '
        '_testo_1
        '
        Me._testo_1.BackColor = System.Drawing.SystemColors.HighlightText
        Me._testo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._testo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._testo_1.Location = New System.Drawing.Point(282, 0)
        Me._testo_1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._testo_1.Name = "_testo_1"
        Me._testo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._testo_1.Size = New System.Drawing.Size(58, 14)
        Me._testo_1.TabIndex = 3
        Me._testo_1.Tag = "STATUSBAR_COMPARE_VAL"
        Me._testo_1.Text = "sbec-testo(1)"
        Me._testo_1.Visible = False
        '
        '_testo_0
        '
        Me._testo_0.BackColor = System.Drawing.SystemColors.HighlightText
        Me._testo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._testo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._testo_0.Location = New System.Drawing.Point(214, 3)
        Me._testo_0.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me._testo_0.Name = "_testo_0"
        Me._testo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._testo_0.Size = New System.Drawing.Size(58, 14)
        Me._testo_0.TabIndex = 2
        Me._testo_0.Tag = "STATUSBAR_USER"
        Me._testo_0.Text = "sbu-testo(0)"
        Me._testo_0.Visible = False
        '
        'MainTime
        '
        Me.MainTime.Interval = 350
        '
        'MainPanel
        '
        Me.MainPanel.BackColor = System.Drawing.SystemColors.Control
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainPanel.Location = New System.Drawing.Point(0, 35)
        Me.MainPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Padding = New System.Windows.Forms.Padding(0)
        Me.MainPanel.Size = New System.Drawing.Size(774, 540)
        Me.MainPanel.TabIndex = 60
        Me.MainPanel.TabStop = False
        '
        'selectedControlLayout
        '
        Me.selectedControlLayout.ColumnCount = 1
        Me.selectedControlLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.selectedControlLayout.Controls.Add(Me.MainPanel, 0, 1)
        Me.selectedControlLayout.Controls.Add(Me.Title, 0, 0)
        Me.selectedControlLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.selectedControlLayout.Location = New System.Drawing.Point(2, 37)
        Me.selectedControlLayout.Margin = New System.Windows.Forms.Padding(2)
        Me.selectedControlLayout.Name = "selectedControlLayout"
        Me.selectedControlLayout.RowCount = 2
        Me.selectedControlLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.selectedControlLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.selectedControlLayout.Size = New System.Drawing.Size(774, 575)
        Me.selectedControlLayout.TabIndex = 62
        '
        'Title
        '
        Me.Title.AutoSize = True
        Me.Title.BackColor = System.Drawing.Color.White
        Me.Title.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Title.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Title.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Title.Location = New System.Drawing.Point(0, 0)
        Me.Title.Margin = New System.Windows.Forms.Padding(0)
        Me.Title.Name = "Title"
        Me.Title.Size = New System.Drawing.Size(774, 35)
        Me.Title.TabIndex = 61
        Me.Title.Text = "..."
        Me.Title.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyFileSystemWatcher
        '
        Me.MyFileSystemWatcher.EnableRaisingEvents = True
        Me.MyFileSystemWatcher.SynchronizingObject = Me
        '
        'mainLayout
        '
        Me.mainLayout.BackColor = System.Drawing.Color.White
        Me.mainLayout.ColumnCount = 1
        Me.mainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainLayout.Controls.Add(Me.selectedControlLayout, 0, 1)
        Me.mainLayout.Controls.Add(Me.MainToolStripDev, 0, 0)
        Me.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainLayout.Location = New System.Drawing.Point(0, 0)
        Me.mainLayout.Name = "mainLayout"
        Me.mainLayout.RowCount = 2
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainLayout.Size = New System.Drawing.Size(778, 614)
        Me.mainLayout.TabIndex = 64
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
        Me.MainToolStripDev.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None
        Me.MainToolStripDev.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MainToolStripDev.IsMaximized = False
        Me.MainToolStripDev.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.trasrecmenu2, Me.hdrmainmenu2, Me.learnmenu2, Me.custommenu2, Me.diagnosemenu2, Me.customtoolsmenu2, Me.Line, Me.Ekey, Me.settingsmenu, Me.aboutmenu2})
        Me.MainToolStripDev.ItemSpacing = 5
        Me.MainToolStripDev.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStripDev.Margin = New System.Windows.Forms.Padding(0)
        Me.MainToolStripDev.MinimumSize = New System.Drawing.Size(0, 30)
        Me.MainToolStripDev.Name = "MainToolStripDev"
        Me.MainToolStripDev.Size = New System.Drawing.Size(778, 32)
        Me.MainToolStripDev.Stretch = True
        Me.MainToolStripDev.TabIndex = 1
        Me.MainToolStripDev.TabStop = False
        '
        'trasrecmenu2
        '
        Me.trasrecmenu2.AutoExpandOnClick = True
        Me.trasrecmenu2.Name = "trasrecmenu2"
        Me.trasrecmenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.programmenu2, Me.ToolStripSeparator1, Me.transmitmainmapmenu2, Me.receivemainmapmenu2, Me.setupmapseparator2, Me.transmitsetupmapmenu2, Me.receivesetupmapmenu2, Me.NKFTSeparator2, Me.newkernelfilesflashingmenu2, Me.memoryuploadseparator2, Me.memoryuploadmenu2})
        Me.trasrecmenu2.Tag = "trasrecmenu"
        Me.trasrecmenu2.Text = "trasrecmenu"
        '
        'programmenu2
        '
        Me.programmenu2.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.programmenu2.Name = "programmenu2"
        Me.programmenu2.Tag = "programmenu"
        Me.programmenu2.Text = "programmenu"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'transmitmainmapmenu2
        '
        Me.transmitmainmapmenu2.Name = "transmitmainmapmenu2"
        Me.transmitmainmapmenu2.Tag = "transmitmainmapmenu"
        Me.transmitmainmapmenu2.Text = "transmitmainmapmenu"
        '
        'receivemainmapmenu2
        '
        Me.receivemainmapmenu2.Name = "receivemainmapmenu2"
        Me.receivemainmapmenu2.Tag = "receivemainmapmenu"
        Me.receivemainmapmenu2.Text = "receivemainmapmenu"
        '
        'setupmapseparator2
        '
        Me.setupmapseparator2.BackColor = System.Drawing.SystemColors.Control
        Me.setupmapseparator2.Name = "setupmapseparator2"
        '
        'transmitsetupmapmenu2
        '
        Me.transmitsetupmapmenu2.Name = "transmitsetupmapmenu2"
        Me.transmitsetupmapmenu2.Tag = "transmitsetupmapmenu"
        Me.transmitsetupmapmenu2.Text = "transmitsetupmapmenu"
        '
        'receivesetupmapmenu2
        '
        Me.receivesetupmapmenu2.Name = "receivesetupmapmenu2"
        Me.receivesetupmapmenu2.Tag = "receivesetupmapmenu"
        Me.receivesetupmapmenu2.Text = "receivesetupmapmenu"
        '
        'NKFTSeparator2
        '
        Me.NKFTSeparator2.BackColor = System.Drawing.SystemColors.Control
        Me.NKFTSeparator2.Name = "NKFTSeparator2"
        '
        'newkernelfilesflashingmenu2
        '
        Me.newkernelfilesflashingmenu2.Name = "newkernelfilesflashingmenu2"
        Me.newkernelfilesflashingmenu2.Tag = "newkernelfilesflashingmenu"
        Me.newkernelfilesflashingmenu2.Text = "newkernelfilesflashingmenu"
        '
        'memoryuploadseparator2
        '
        Me.memoryuploadseparator2.BackColor = System.Drawing.SystemColors.Control
        Me.memoryuploadseparator2.Name = "memoryuploadseparator2"
        '
        'memoryuploadmenu2
        '
        Me.memoryuploadmenu2.Name = "memoryuploadmenu2"
        Me.memoryuploadmenu2.Tag = "memoryuploadmenu"
        Me.memoryuploadmenu2.Text = "memoryuploadmenu"
        '
        'hdrmainmenu2
        '
        Me.hdrmainmenu2.AutoExpandOnClick = True
        Me.hdrmainmenu2.Name = "hdrmainmenu2"
        Me.hdrmainmenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.HDRCRPmenu2})
        Me.hdrmainmenu2.Tag = "hdrmainmenu"
        Me.hdrmainmenu2.Text = "hdrmainmenu"
        '
        'HDRCRPmenu2
        '
        Me.HDRCRPmenu2.Name = "HDRCRPmenu2"
        Me.HDRCRPmenu2.Tag = "HDRCRPmenu"
        Me.HDRCRPmenu2.Text = "HDRCRPmenu"
        '
        'learnmenu2
        '
        Me.learnmenu2.AutoExpandOnClick = True
        Me.learnmenu2.Name = "learnmenu2"
        Me.learnmenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.transmitlearnmapmenu2, Me.receivelearnmapmenu2, Me.ToolStripSeparator2, Me.learnfunctionsmenu2})
        Me.learnmenu2.Tag = "learnmenu"
        Me.learnmenu2.Text = "learnmenu"
        '
        'transmitlearnmapmenu2
        '
        Me.transmitlearnmapmenu2.Name = "transmitlearnmapmenu2"
        Me.transmitlearnmapmenu2.Tag = "transmitlearnmapmenu"
        Me.transmitlearnmapmenu2.Text = "transmitlearnmapmenu"
        '
        'receivelearnmapmenu2
        '
        Me.receivelearnmapmenu2.Name = "receivelearnmapmenu2"
        Me.receivelearnmapmenu2.Tag = "receivelearnmapmenu"
        Me.receivelearnmapmenu2.Text = "receivelearnmapmenu"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'learnfunctionsmenu2
        '
        Me.learnfunctionsmenu2.Name = "learnfunctionsmenu2"
        Me.learnfunctionsmenu2.Tag = "learnfunctionsmenu"
        Me.learnfunctionsmenu2.Text = "learnfunctionsmenu"
        '
        'custommenu2
        '
        Me.custommenu2.AutoExpandOnClick = True
        Me.custommenu2.Name = "custommenu2"
        Me.custommenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.transmitcustommapmenu2, Me.receivecustommapmenu2})
        Me.custommenu2.Tag = "custommenu"
        Me.custommenu2.Text = "custommenu"
        Me.custommenu2.Visible = False
        '
        'transmitcustommapmenu2
        '
        Me.transmitcustommapmenu2.Name = "transmitcustommapmenu2"
        Me.transmitcustommapmenu2.Tag = "transmitcustommapmenu"
        Me.transmitcustommapmenu2.Text = "transmitcustommapmenu"
        '
        'receivecustommapmenu2
        '
        Me.receivecustommapmenu2.Name = "receivecustommapmenu2"
        Me.receivecustommapmenu2.Tag = "receivecustommapmenu"
        Me.receivecustommapmenu2.Text = "receivecustommapmenu"
        '
        'diagnosemenu2
        '
        Me.diagnosemenu2.AutoExpandOnClick = True
        Me.diagnosemenu2.Name = "diagnosemenu2"
        Me.diagnosemenu2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.resetdiagnosticdatamenu2, Me.outputdiagnosemenu2, Me.resetcountersmenu2})
        Me.diagnosemenu2.Tag = "diagnosemenu"
        Me.diagnosemenu2.Text = "diagnosemenu"
        '
        'resetdiagnosticdatamenu2
        '
        Me.resetdiagnosticdatamenu2.Name = "resetdiagnosticdatamenu2"
        Me.resetdiagnosticdatamenu2.Tag = "resetdiagnosticdatamenu"
        Me.resetdiagnosticdatamenu2.Text = "resetdiagnosticdatamenu"
        '
        'outputdiagnosemenu2
        '
        Me.outputdiagnosemenu2.Name = "outputdiagnosemenu2"
        Me.outputdiagnosemenu2.Tag = "outputdiagnosemenu"
        Me.outputdiagnosemenu2.Text = "outputdiagnosemenu"
        '
        'resetcountersmenu2
        '
        Me.resetcountersmenu2.Name = "resetcountersmenu2"
        Me.resetcountersmenu2.Tag = "resetcountersmenu"
        Me.resetcountersmenu2.Text = "resetcountersmenu"
        '
        'customtoolsmenu2
        '
        Me.customtoolsmenu2.Name = "customtoolsmenu2"
        Me.customtoolsmenu2.Tag = "customtoolsmenu"
        Me.customtoolsmenu2.Text = "customtoolsmenu"
        Me.customtoolsmenu2.Visible = False
        '
        'Line
        '
        Me.Line.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.Line.Image = Global.My.Resources.Resources._16c_semafororosso16x16
        Me.Line.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.Line.Name = "Line"
        '
        'Ekey
        '
        Me.Ekey.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.Ekey.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.Ekey.Name = "Ekey"
        '
        'settingsmenu
        '
        Me.settingsmenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.settingsmenu.Image = Global.My.Resources.Resources.gear_16
        Me.settingsmenu.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.settingsmenu.Name = "settingsmenu"
        Me.settingsmenu.Tag = "settingsmenu"
        '
        'aboutmenu2
        '
        Me.aboutmenu2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.aboutmenu2.Image = Global.My.Resources.Resources.info
        Me.aboutmenu2.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.aboutmenu2.Name = "aboutmenu2"
        Me.aboutmenu2.Tag = "aboutmenu"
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
        '
        'separator3
        '
        Me.separator3.FixedSize = New System.Drawing.Size(3, 16)
        Me.separator3.Name = "separator3"
        '
        'separator4
        '
        Me.separator4.FixedSize = New System.Drawing.Size(3, 16)
        Me.separator4.Name = "separator4"
        '
        'separator5
        '
        Me.separator5.FixedSize = New System.Drawing.Size(3, 16)
        Me.separator5.Name = "separator5"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'trasrecmenuSubMenu
        '
        Me.trasrecmenuSubMenu.Name = "trasrecmenuSubMenu"
        Me.trasrecmenuSubMenu.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ProgrammenuToolStripMenuItem, Me.mainmapseparatorToolStripSeparator, Me.transmitmainmapmenuToolStripMenuItem, Me.receivemainmapmenuToolStripMenuItem, Me.setupmapseparatorToolStripSeparator, Me.transmitsetupmapmenuToolStripMenuItem, Me.receivesetupmapmenuToolStripMenuItem, Me.NKFTSeparatorToolStripSeparator, Me.newkernelfilesflashingmenuToolStripMenuItem, Me.memoryuploadseparatorToolStripSeparator, Me.memoryuploadmenuToolStripMenuItem})
        Me.trasrecmenuSubMenu.Tag = ""
        Me.trasrecmenuSubMenu.Text = "trasrecmenuSubMenu"
        '
        'ProgrammenuToolStripMenuItem
        '
        Me.ProgrammenuToolStripMenuItem.Name = "ProgrammenuToolStripMenuItem"
        Me.ProgrammenuToolStripMenuItem.Tag = "programmenu"
        Me.ProgrammenuToolStripMenuItem.Text = "programmenu"
        '
        'mainmapseparatorToolStripSeparator
        '
        Me.mainmapseparatorToolStripSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.mainmapseparatorToolStripSeparator.Name = "mainmapseparatorToolStripSeparator"
        '
        'transmitmainmapmenuToolStripMenuItem
        '
        Me.transmitmainmapmenuToolStripMenuItem.Name = "transmitmainmapmenuToolStripMenuItem"
        Me.transmitmainmapmenuToolStripMenuItem.Tag = "transmitmainmapmenu"
        Me.transmitmainmapmenuToolStripMenuItem.Text = "transmitmainmapmenu"
        '
        'receivemainmapmenuToolStripMenuItem
        '
        Me.receivemainmapmenuToolStripMenuItem.Name = "receivemainmapmenuToolStripMenuItem"
        Me.receivemainmapmenuToolStripMenuItem.Tag = "receivemainmapmenu"
        Me.receivemainmapmenuToolStripMenuItem.Text = "receivemainmapmenu"
        '
        'setupmapseparatorToolStripSeparator
        '
        Me.setupmapseparatorToolStripSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.setupmapseparatorToolStripSeparator.Name = "setupmapseparatorToolStripSeparator"
        '
        'transmitsetupmapmenuToolStripMenuItem
        '
        Me.transmitsetupmapmenuToolStripMenuItem.Name = "transmitsetupmapmenuToolStripMenuItem"
        Me.transmitsetupmapmenuToolStripMenuItem.Tag = "transmitsetupmapmenu"
        Me.transmitsetupmapmenuToolStripMenuItem.Text = "transmitsetupmapmenu"
        '
        'receivesetupmapmenuToolStripMenuItem
        '
        Me.receivesetupmapmenuToolStripMenuItem.Name = "receivesetupmapmenuToolStripMenuItem"
        Me.receivesetupmapmenuToolStripMenuItem.Tag = "receivesetupmapmenu"
        Me.receivesetupmapmenuToolStripMenuItem.Text = "receivesetupmapmenu"
        '
        'NKFTSeparatorToolStripSeparator
        '
        Me.NKFTSeparatorToolStripSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.NKFTSeparatorToolStripSeparator.Name = "NKFTSeparatorToolStripSeparator"
        '
        'newkernelfilesflashingmenuToolStripMenuItem
        '
        Me.newkernelfilesflashingmenuToolStripMenuItem.Name = "newkernelfilesflashingmenuToolStripMenuItem"
        Me.newkernelfilesflashingmenuToolStripMenuItem.Tag = "newkernelfilesflashingmenu"
        Me.newkernelfilesflashingmenuToolStripMenuItem.Text = "newkernelfilesflashingmenu"
        '
        'memoryuploadseparatorToolStripSeparator
        '
        Me.memoryuploadseparatorToolStripSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.memoryuploadseparatorToolStripSeparator.Name = "memoryuploadseparatorToolStripSeparator"
        '
        'memoryuploadmenuToolStripMenuItem
        '
        Me.memoryuploadmenuToolStripMenuItem.Name = "memoryuploadmenuToolStripMenuItem"
        Me.memoryuploadmenuToolStripMenuItem.Tag = "memoryuploadmenu"
        Me.memoryuploadmenuToolStripMenuItem.Text = "memoryuploadmenu"
        '
        'frmMDI
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(778, 744)
        Me.Controls.Add(Me.mainLayout)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.Contenitore)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Enabled = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(11, 30)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MinimumSize = New System.Drawing.Size(800, 800)
        Me.Name = "frmMDI"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRISATIX Memory Interface"
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.Contenitore.ResumeLayout(False)
        Me.selectedControlLayout.ResumeLayout(False)
        Me.selectedControlLayout.PerformLayout()
        CType(Me.MyFileSystemWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mainLayout.ResumeLayout(False)
        CType(Me.MainToolStripDev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel5 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel7 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MainPanel As System.Windows.Forms.GroupBox
    Friend WithEvents selectedControlLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Title As System.Windows.Forms.Label
    Public WithEvents MyFileSystemWatcher As System.IO.FileSystemWatcher
    Friend WithEvents mainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents trasrecmenuSubMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ProgrammenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mainmapseparatorToolStripSeparator As DevComponents.DotNetBar.LabelItem
    Friend WithEvents transmitmainmapmenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents receivemainmapmenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents setupmapseparatorToolStripSeparator As DevComponents.DotNetBar.LabelItem
    Friend WithEvents transmitsetupmapmenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents receivesetupmapmenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents NKFTSeparatorToolStripSeparator As DevComponents.DotNetBar.LabelItem
    Friend WithEvents newkernelfilesflashingmenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents memoryuploadseparatorToolStripSeparator As DevComponents.DotNetBar.LabelItem
    Friend WithEvents memoryuploadmenuToolStripMenuItem As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolStripSeparator1 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents transmitmainmapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents receivemainmapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents setupmapseparator2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents transmitsetupmapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents receivesetupmapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents NKFTSeparator2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents newkernelfilesflashingmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents memoryuploadseparator2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents memoryuploadmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents learnmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents transmitlearnmapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents receivelearnmapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolStripSeparator2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents learnfunctionsmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents hdrmainmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents HDRCRPmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents diagnosemenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents resetdiagnosticdatamenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents outputdiagnosemenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents customtoolsmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents resetcountersmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Line As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolStripSeparator4 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents settingsmenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents aboutmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Ekey As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents custommenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents transmitcustommapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents receivecustommapmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents MainToolStripDev As DevComponents.DotNetBar.Bar
    Friend WithEvents trasrecmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents programmenu2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents separator1 As DevComponents.DotNetBar.Separator
    Friend WithEvents separator2 As DevComponents.DotNetBar.Separator
    Friend WithEvents separator3 As DevComponents.DotNetBar.Separator
    Friend WithEvents separator4 As DevComponents.DotNetBar.Separator
    Friend WithEvents separator5 As DevComponents.DotNetBar.Separator

End Class
End Namespace
