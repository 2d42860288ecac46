Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDiagSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle49 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle50 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle51 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle52 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Info = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.SO = New System.Windows.Forms.GroupBox()
        Me.GoCommand = New System.Windows.Forms.Button()
        Me.Device = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DActionsGrid = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.INJ = New System.Windows.Forms.Button()
        Me.IGN = New System.Windows.Forms.Button()
        Me.MFIO = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportSpace = New System.Windows.Forms.GroupBox()
        Me.Semaforo = New System.Windows.Forms.PictureBox()
        Me.Titolo = New System.Windows.Forms.Label()
        Me.ReportGrid = New System.Windows.Forms.DataGridView()
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me._Testo_104 = New System.Windows.Forms.Label()
        Me._Textmsg_0 = New System.Windows.Forms.Label()
        Me._Testo_103 = New System.Windows.Forms.Label()
        Me._Textmsg_5 = New System.Windows.Forms.Label()
        Me._Textmsg_6 = New System.Windows.Forms.Label()
        Me._Testo_102 = New System.Windows.Forms.Label()
        Me._Textmsg_1 = New System.Windows.Forms.Label()
        Me._Testo_101 = New System.Windows.Forms.Label()
        Me._Textmsg_4 = New System.Windows.Forms.Label()
        Me._Testo_100 = New System.Windows.Forms.Label()
        Me._Textmsg_2 = New System.Windows.Forms.Label()
        Me._Textmsg_3 = New System.Windows.Forms.Label()
        Me.Info.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SO.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DActionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.ReportSpace.SuspendLayout()
        CType(Me.Semaforo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Info
        '
        Me.Info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.Info.Location = New System.Drawing.Point(0, 593)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.Info.ShowItemToolTips = True
        Me.Info.Size = New System.Drawing.Size(836, 22)
        Me.Info.SizingGrip = False
        Me.Info.TabIndex = 30
        Me.Info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListaDevice)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(836, 593)
        Me.SplitContainer1.SplitterDistance = 119
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 31
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle49.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle49
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle50.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle50.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle50.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle50.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle50.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle50.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle50
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle51.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle51.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle51.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle51.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle51.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle51.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle51
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDevice.ImageList = Nothing
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaDevice.MultiSelect = False
        Me.ListaDevice.Name = "ListaDevice"
        DataGridViewCellStyle52.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle52.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle52.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle52.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle52.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle52.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle52.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle52
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.RowHeadersWidth = 62
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(834, 117)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 8
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer2.Size = New System.Drawing.Size(836, 468)
        Me.SplitContainer2.SplitterDistance = 197
        Me.SplitContainer2.SplitterWidth = 6
        Me.SplitContainer2.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 230.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SO, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(834, 195)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'SO
        '
        Me.SO.BackColor = System.Drawing.SystemColors.Control
        Me.SO.Controls.Add(Me.GoCommand)
        Me.SO.Controls.Add(Me.Device)
        Me.SO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SO.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SO.Location = New System.Drawing.Point(608, 51)
        Me.SO.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SO.Name = "SO"
        Me.SO.Padding = New System.Windows.Forms.Padding(0)
        Me.SO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SO.Size = New System.Drawing.Size(222, 139)
        Me.SO.TabIndex = 20
        Me.SO.TabStop = False
        Me.SO.Tag = "FRAME0"
        Me.SO.Text = "SO"
        '
        'GoCommand
        '
        Me.GoCommand.BackColor = System.Drawing.SystemColors.Control
        Me.GoCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.GoCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GoCommand.Location = New System.Drawing.Point(6, 92)
        Me.GoCommand.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GoCommand.Name = "GoCommand"
        Me.GoCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GoCommand.Size = New System.Drawing.Size(146, 38)
        Me.GoCommand.TabIndex = 7
        Me.GoCommand.Tag = "CMD1"
        Me.GoCommand.Text = "go"
        Me.GoCommand.UseVisualStyleBackColor = False
        '
        'Device
        '
        Me.Device.BackColor = System.Drawing.SystemColors.Window
        Me.Device.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Device.Cursor = System.Windows.Forms.Cursors.Default
        Me.Device.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Device.Location = New System.Drawing.Point(6, 49)
        Me.Device.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Device.Name = "Device"
        Me.Device.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Device.Size = New System.Drawing.Size(144, 37)
        Me.Device.TabIndex = 6
        Me.Device.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.DActionsGrid)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(4, 51)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(596, 139)
        Me.GroupBox1.TabIndex = 27
        Me.GroupBox1.TabStop = False
        '
        'DActionsGrid
        '
        Me.DActionsGrid.AllowUserToAddRows = False
        Me.DActionsGrid.AllowUserToDeleteRows = False
        Me.DActionsGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DActionsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DActionsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DActionsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DActionsGrid.Location = New System.Drawing.Point(9, 20)
        Me.DActionsGrid.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DActionsGrid.Name = "DActionsGrid"
        Me.DActionsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.DActionsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DActionsGrid.Size = New System.Drawing.Size(578, 110)
        Me.DActionsGrid.StandardTab = True
        Me.DActionsGrid.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.INJ)
        Me.Panel1.Controls.Add(Me.IGN)
        Me.Panel1.Controls.Add(Me.MFIO)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(4, 5)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(596, 36)
        Me.Panel1.TabIndex = 21
        '
        'INJ
        '
        Me.INJ.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.INJ.Location = New System.Drawing.Point(4, 2)
        Me.INJ.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.INJ.Name = "INJ"
        Me.INJ.Size = New System.Drawing.Size(75, 34)
        Me.INJ.TabIndex = 2
        Me.INJ.Tag = "TAB0"
        Me.INJ.Text = "INJ"
        Me.INJ.UseVisualStyleBackColor = False
        '
        'IGN
        '
        Me.IGN.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.IGN.Location = New System.Drawing.Point(88, 2)
        Me.IGN.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.IGN.Name = "IGN"
        Me.IGN.Size = New System.Drawing.Size(75, 34)
        Me.IGN.TabIndex = 3
        Me.IGN.Tag = "TAB1"
        Me.IGN.Text = "IGN"
        Me.IGN.UseVisualStyleBackColor = False
        '
        'MFIO
        '
        Me.MFIO.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.MFIO.Location = New System.Drawing.Point(172, 2)
        Me.MFIO.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MFIO.Name = "MFIO"
        Me.MFIO.Size = New System.Drawing.Size(75, 34)
        Me.MFIO.TabIndex = 4
        Me.MFIO.Tag = "TAB2"
        Me.MFIO.Text = "OUT"
        Me.MFIO.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ReportSpace, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 254.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(834, 263)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'ReportSpace
        '
        Me.ReportSpace.BackColor = System.Drawing.SystemColors.Control
        Me.ReportSpace.Controls.Add(Me.Semaforo)
        Me.ReportSpace.Controls.Add(Me.Titolo)
        Me.ReportSpace.Controls.Add(Me.ReportGrid)
        Me.ReportSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportSpace.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ReportSpace.Location = New System.Drawing.Point(4, 5)
        Me.ReportSpace.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ReportSpace.Name = "ReportSpace"
        Me.ReportSpace.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportSpace.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportSpace.Size = New System.Drawing.Size(826, 253)
        Me.ReportSpace.TabIndex = 5
        Me.ReportSpace.TabStop = False
        '
        'Semaforo
        '
        Me.Semaforo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Semaforo.BackColor = System.Drawing.SystemColors.Control
        Me.Semaforo.Cursor = System.Windows.Forms.Cursors.Default
        Me.Semaforo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Semaforo.Location = New System.Drawing.Point(768, 15)
        Me.Semaforo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Semaforo.Name = "Semaforo"
        Me.Semaforo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Semaforo.Size = New System.Drawing.Size(33, 33)
        Me.Semaforo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Semaforo.TabIndex = 7
        Me.Semaforo.TabStop = False
        '
        'Titolo
        '
        Me.Titolo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Titolo.BackColor = System.Drawing.SystemColors.Control
        Me.Titolo.Cursor = System.Windows.Forms.Cursors.Default
        Me.Titolo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Titolo.Location = New System.Drawing.Point(9, 20)
        Me.Titolo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Titolo.Name = "Titolo"
        Me.Titolo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Titolo.Size = New System.Drawing.Size(734, 51)
        Me.Titolo.TabIndex = 8
        Me.Titolo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ReportGrid
        '
        Me.ReportGrid.AllowUserToAddRows = False
        Me.ReportGrid.AllowUserToDeleteRows = False
        Me.ReportGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.ReportGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ReportGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ReportGrid.Location = New System.Drawing.Point(9, 75)
        Me.ReportGrid.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ReportGrid.Name = "ReportGrid"
        Me.ReportGrid.ReadOnly = True
        Me.ReportGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ReportGrid.Size = New System.Drawing.Size(808, 173)
        Me.ReportGrid.StandardTab = True
        Me.ReportGrid.TabIndex = 8
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 500
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me._Testo_104)
        Me.Panel2.Controls.Add(Me._Textmsg_0)
        Me.Panel2.Controls.Add(Me._Testo_103)
        Me.Panel2.Controls.Add(Me._Textmsg_5)
        Me.Panel2.Controls.Add(Me._Textmsg_6)
        Me.Panel2.Controls.Add(Me._Testo_102)
        Me.Panel2.Controls.Add(Me._Textmsg_1)
        Me.Panel2.Controls.Add(Me._Testo_101)
        Me.Panel2.Controls.Add(Me._Textmsg_4)
        Me.Panel2.Controls.Add(Me._Testo_100)
        Me.Panel2.Controls.Add(Me._Textmsg_2)
        Me.Panel2.Controls.Add(Me._Textmsg_3)
        Me.Panel2.Location = New System.Drawing.Point(714, 155)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(662, 52)
        Me.Panel2.TabIndex = 32
        Me.Panel2.Visible = False
        '
        '_Testo_104
        '
        Me._Testo_104.AutoSize = True
        Me._Testo_104.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_104.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_104.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_104.Location = New System.Drawing.Point(456, 23)
        Me._Testo_104.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_104.Name = "_Testo_104"
        Me._Testo_104.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_104.Size = New System.Drawing.Size(65, 20)
        Me._Testo_104.TabIndex = 23
        Me._Testo_104.Tag = "TXT104"
        Me._Testo_104.Text = "TXT104"
        Me._Testo_104.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Testo_104.Visible = False
        '
        '_Textmsg_0
        '
        Me._Textmsg_0.AutoSize = True
        Me._Textmsg_0.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_0.Location = New System.Drawing.Point(9, 5)
        Me._Textmsg_0.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_0.Name = "_Textmsg_0"
        Me._Textmsg_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_0.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_0.TabIndex = 14
        Me._Textmsg_0.Tag = "TXTMSG0"
        Me._Textmsg_0.Text = "Textmsg(0)"
        Me._Textmsg_0.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_0.Visible = False
        '
        '_Testo_103
        '
        Me._Testo_103.AutoSize = True
        Me._Testo_103.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_103.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_103.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_103.Location = New System.Drawing.Point(384, 23)
        Me._Testo_103.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_103.Name = "_Testo_103"
        Me._Testo_103.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_103.Size = New System.Drawing.Size(65, 20)
        Me._Testo_103.TabIndex = 12
        Me._Testo_103.Tag = "TXT103"
        Me._Testo_103.Text = "TXT103"
        Me._Testo_103.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Testo_103.Visible = False
        '
        '_Textmsg_5
        '
        Me._Textmsg_5.AutoSize = True
        Me._Textmsg_5.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_5.Location = New System.Drawing.Point(186, 29)
        Me._Textmsg_5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_5.Name = "_Textmsg_5"
        Me._Textmsg_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_5.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_5.TabIndex = 19
        Me._Textmsg_5.Tag = "TXTMSG5"
        Me._Textmsg_5.Text = "Textmsg(5)"
        Me._Textmsg_5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_5.Visible = False
        '
        '_Textmsg_6
        '
        Me._Textmsg_6.AutoSize = True
        Me._Textmsg_6.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_6.Location = New System.Drawing.Point(186, 29)
        Me._Textmsg_6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_6.Name = "_Textmsg_6"
        Me._Textmsg_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_6.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_6.TabIndex = 19
        Me._Textmsg_6.Tag = "TXTMSG6"
        Me._Textmsg_6.Text = "Textmsg(6)"
        Me._Textmsg_6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_6.Visible = False
        '
        '_Testo_102
        '
        Me._Testo_102.AutoSize = True
        Me._Testo_102.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_102.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_102.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_102.Location = New System.Drawing.Point(312, 23)
        Me._Testo_102.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_102.Name = "_Testo_102"
        Me._Testo_102.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_102.Size = New System.Drawing.Size(65, 20)
        Me._Testo_102.TabIndex = 11
        Me._Testo_102.Tag = "TXT102"
        Me._Testo_102.Text = "TXT102"
        Me._Testo_102.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Testo_102.Visible = False
        '
        '_Textmsg_1
        '
        Me._Textmsg_1.AutoSize = True
        Me._Textmsg_1.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_1.Location = New System.Drawing.Point(96, 5)
        Me._Textmsg_1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_1.Name = "_Textmsg_1"
        Me._Textmsg_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_1.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_1.TabIndex = 15
        Me._Textmsg_1.Tag = "TXTMSG1"
        Me._Textmsg_1.Text = "Textmsg(1)"
        Me._Textmsg_1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_1.Visible = False
        '
        '_Testo_101
        '
        Me._Testo_101.AutoSize = True
        Me._Testo_101.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_101.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_101.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_101.Location = New System.Drawing.Point(384, 5)
        Me._Testo_101.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_101.Name = "_Testo_101"
        Me._Testo_101.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_101.Size = New System.Drawing.Size(65, 20)
        Me._Testo_101.TabIndex = 10
        Me._Testo_101.Tag = "TXT101"
        Me._Testo_101.Text = "TXT101"
        Me._Testo_101.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Testo_101.Visible = False
        '
        '_Textmsg_4
        '
        Me._Textmsg_4.AutoSize = True
        Me._Textmsg_4.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_4.Location = New System.Drawing.Point(96, 29)
        Me._Textmsg_4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_4.Name = "_Textmsg_4"
        Me._Textmsg_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_4.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_4.TabIndex = 18
        Me._Textmsg_4.Tag = "TXTMSG4"
        Me._Textmsg_4.Text = "Textmsg(4)"
        Me._Textmsg_4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_4.Visible = False
        '
        '_Testo_100
        '
        Me._Testo_100.AutoSize = True
        Me._Testo_100.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_100.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_100.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_100.Location = New System.Drawing.Point(312, 5)
        Me._Testo_100.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_100.Name = "_Testo_100"
        Me._Testo_100.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_100.Size = New System.Drawing.Size(65, 20)
        Me._Testo_100.TabIndex = 9
        Me._Testo_100.Tag = "TXT100"
        Me._Testo_100.Text = "TXT100"
        Me._Testo_100.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Testo_100.Visible = False
        '
        '_Textmsg_2
        '
        Me._Textmsg_2.AutoSize = True
        Me._Textmsg_2.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_2.Location = New System.Drawing.Point(186, 5)
        Me._Textmsg_2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_2.Name = "_Textmsg_2"
        Me._Textmsg_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_2.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_2.TabIndex = 16
        Me._Textmsg_2.Tag = "TXTMSG2"
        Me._Textmsg_2.Text = "Textmsg(2)"
        Me._Textmsg_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_2.Visible = False
        '
        '_Textmsg_3
        '
        Me._Textmsg_3.AutoSize = True
        Me._Textmsg_3.BackColor = System.Drawing.SystemColors.Control
        Me._Textmsg_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Textmsg_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Textmsg_3.Location = New System.Drawing.Point(12, 29)
        Me._Textmsg_3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Textmsg_3.Name = "_Textmsg_3"
        Me._Textmsg_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Textmsg_3.Size = New System.Drawing.Size(88, 20)
        Me._Textmsg_3.TabIndex = 17
        Me._Textmsg_3.Tag = "TXTMSG3"
        Me._Textmsg_3.Text = "Textmsg(3)"
        Me._Textmsg_3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me._Textmsg_3.Visible = False
        '
        'FrmDiagSelection
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Info)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "FrmDiagSelection"
        Me.Size = New System.Drawing.Size(836, 615)
        Me.Info.ResumeLayout(False)
        Me.Info.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.SO.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DActionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ReportSpace.ResumeLayout(False)
        Me.ReportSpace.PerformLayout()
        CType(Me.Semaforo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents SO As System.Windows.Forms.GroupBox
    Public WithEvents GoCommand As System.Windows.Forms.Button
    Public WithEvents Device As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DActionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents INJ As System.Windows.Forms.Button
    Friend WithEvents IGN As System.Windows.Forms.Button
    Friend WithEvents MFIO As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents ReportSpace As System.Windows.Forms.GroupBox
    Public WithEvents Semaforo As System.Windows.Forms.PictureBox
    Public WithEvents Titolo As System.Windows.Forms.Label
    Friend WithEvents ReportGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents _Testo_104 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_0 As System.Windows.Forms.Label
    Public WithEvents _Testo_103 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_5 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_6 As System.Windows.Forms.Label
    Public WithEvents _Testo_102 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_1 As System.Windows.Forms.Label
    Public WithEvents _Testo_101 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_4 As System.Windows.Forms.Label
    Public WithEvents _Testo_100 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_2 As System.Windows.Forms.Label
    Public WithEvents _Textmsg_3 As System.Windows.Forms.Label

End Class
End Namespace
