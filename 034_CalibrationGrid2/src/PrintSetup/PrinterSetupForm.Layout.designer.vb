Namespace PrintSetup
Partial Class PrinterSetupForm
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrinterSetupForm))
		Me._fontDialog = New System.Windows.Forms.FontDialog
		Me.PrintPreview = New System.Windows.Forms.Button
		Me.outputdevice = New System.Windows.Forms.GroupBox
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
		Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel
		Me.Command4 = New System.Windows.Forms.Button
		Me.Font_scelto = New System.Windows.Forms.TextBox
		Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
		Me._txt0_4 = New System.Windows.Forms.Label
		Me.LEFT_MARG = New System.Windows.Forms.TextBox
		Me._txt0_5 = New System.Windows.Forms.Label
		Me.RIGHT_MARG = New System.Windows.Forms.TextBox
		Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel
		Me.Command2 = New System.Windows.Forms.Button
		Me.Stampante_Scelta = New System.Windows.Forms.TextBox
		Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
		Me._txt0_2 = New System.Windows.Forms.Label
		Me.TOP_MARG = New System.Windows.Forms.TextBox
		Me._txt0_3 = New System.Windows.Forms.Label
		Me.BOTTOM_MARG = New System.Windows.Forms.TextBox
		Me._Option1_0 = New System.Windows.Forms.RadioButton
		Me._Option1_1 = New System.Windows.Forms.RadioButton
		Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel
		Me.ColumnsLabel = New System.Windows.Forms.Label
		Me.nome_file_testo = New System.Windows.Forms.TextBox
		Me.BrowseTextFile = New System.Windows.Forms.Button
		Me.Colonne = New DevComponents.Editors.IntegerInput
		Me._Option1_2 = New System.Windows.Forms.RadioButton
		Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel
		Me.nome_file_XML = New System.Windows.Forms.TextBox
		Me.BrowseXSLTFile = New System.Windows.Forms.Button
		Me.nome_file_XSLT = New System.Windows.Forms.TextBox
		Me.BrowseXMLFile = New System.Windows.Forms.Button
		Me.Label3 = New System.Windows.Forms.Label
		Me.order = New System.Windows.Forms.GroupBox
		Me.DataAreSortedByVariable = New System.Windows.Forms.CheckBox
		Me.DataAreSortedByGroup = New System.Windows.Forms.CheckBox
		Me.tableformat = New System.Windows.Forms.GroupBox
		Me._Check2_0 = New System.Windows.Forms.CheckBox
		Me.separatore = New System.Windows.Forms.TextBox
		Me._txt0_1 = New System.Windows.Forms.Label
		Me.filter = New System.Windows.Forms.GroupBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me._lettere_incluse_2 = New System.Windows.Forms.TextBox
		Me._lettere_incluse_1 = New System.Windows.Forms.TextBox
		Me._lettere_incluse_0 = New System.Windows.Forms.TextBox
		Me._txt0_0 = New System.Windows.Forms.Label
		Me.sections = New System.Windows.Forms.GroupBox
		Me.gruppi = New System.Windows.Forms.ComboBox
		Me.Export_Maps = New System.Windows.Forms.CheckBox
		Me.Export_Curves = New System.Windows.Forms.CheckBox
		Me.Export_Values = New System.Windows.Forms.CheckBox
		Me.Export_Limits = New System.Windows.Forms.CheckBox
		Me.gruppoDaStampare = New System.Windows.Forms.Label
		Me.CancelCommand = New System.Windows.Forms.Button
		Me.PrintData = New System.Windows.Forms.Button
		Me.tuttiigruppi = New System.Windows.Forms.Label
		Me.MainParametersLayout = New System.Windows.Forms.TableLayoutPanel
		Me.identifier = New System.Windows.Forms.GroupBox
		Me.id_factoryname = New System.Windows.Forms.CheckBox
		Me.id_displayid = New System.Windows.Forms.CheckBox
		Me.id_description = New System.Windows.Forms.CheckBox
		Me.CommandGroupBox = New System.Windows.Forms.GroupBox
		Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
		Me.outputdevice.SuspendLayout()
		Me.TableLayoutPanel1.SuspendLayout()
		Me.TableLayoutPanel2.SuspendLayout()
		Me.TableLayoutPanel6.SuspendLayout()
		Me.TableLayoutPanel4.SuspendLayout()
		Me.TableLayoutPanel5.SuspendLayout()
		Me.TableLayoutPanel3.SuspendLayout()
		Me.TableLayoutPanel7.SuspendLayout()
		CType(Me.Colonne, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TableLayoutPanel8.SuspendLayout()
		Me.order.SuspendLayout()
		Me.tableformat.SuspendLayout()
		Me.filter.SuspendLayout()
		Me.sections.SuspendLayout()
		Me.MainParametersLayout.SuspendLayout()
		Me.identifier.SuspendLayout()
		Me.CommandGroupBox.SuspendLayout()
		Me.MainLayout.SuspendLayout()
		Me.SuspendLayout()
		'
		'PrintPreview
		'
		Me.PrintPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PrintPreview.BackColor = System.Drawing.SystemColors.Control
		Me.PrintPreview.Cursor = System.Windows.Forms.Cursors.Default
		Me.PrintPreview.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PrintPreview.Location = New System.Drawing.Point(2, 22)
		Me.PrintPreview.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.PrintPreview.Name = "PrintPreview"
		Me.PrintPreview.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PrintPreview.Size = New System.Drawing.Size(229, 46)
		Me.PrintPreview.TabIndex = 0
		Me.PrintPreview.Tag = "CMD4"
		Me.PrintPreview.Text = "prev"
		Me.PrintPreview.UseVisualStyleBackColor = False
		Me.PrintPreview.Visible = False
		'
		'outputdevice
		'
		Me.outputdevice.BackColor = System.Drawing.SystemColors.Control
		Me.outputdevice.Controls.Add(Me.TableLayoutPanel1)
		Me.outputdevice.Dock = System.Windows.Forms.DockStyle.Fill
		Me.outputdevice.ForeColor = System.Drawing.SystemColors.ControlText
		Me.outputdevice.Location = New System.Drawing.Point(4, 526)
		Me.outputdevice.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.outputdevice.Name = "outputdevice"
		Me.outputdevice.Padding = New System.Windows.Forms.Padding(0)
		Me.outputdevice.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.outputdevice.Size = New System.Drawing.Size(1049, 434)
		Me.outputdevice.TabIndex = 5
		Me.outputdevice.TabStop = False
		Me.outputdevice.Tag = "FRAME4"
		Me.outputdevice.Text = "Frame"
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.ColumnCount = 2
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.48711!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 79.51289!))
		Me.TableLayoutPanel1.Controls.Add(Me.Label6, 1, 3)
		Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 3)
		Me.TableLayoutPanel1.Controls.Add(Me.Label4, 1, 1)
		Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 0)
		Me.TableLayoutPanel1.Controls.Add(Me._Option1_0, 0, 0)
		Me.TableLayoutPanel1.Controls.Add(Me._Option1_1, 0, 2)
		Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel7, 1, 2)
		Me.TableLayoutPanel1.Controls.Add(Me._Option1_2, 0, 4)
		Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel8, 1, 4)
		Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 1)
		Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 19)
		Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 5
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(1049, 415)
		Me.TableLayoutPanel1.TabIndex = 59
		'
		'Label6
		'
		Me.Label6.BackColor = System.Drawing.Color.Black
		Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label6.Location = New System.Drawing.Point(214, 309)
		Me.Label6.Margin = New System.Windows.Forms.Padding(0)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(835, 3)
		Me.Label6.TabIndex = 66
		'
		'Label5
		'
		Me.Label5.BackColor = System.Drawing.Color.Black
		Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label5.Location = New System.Drawing.Point(0, 309)
		Me.Label5.Margin = New System.Windows.Forms.Padding(0)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(214, 3)
		Me.Label5.TabIndex = 65
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.Color.Black
		Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label4.Location = New System.Drawing.Point(214, 204)
		Me.Label4.Margin = New System.Windows.Forms.Padding(0)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(835, 3)
		Me.Label4.TabIndex = 64
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.ColumnCount = 1
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
		Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel6, 0, 3)
		Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel4, 0, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel5, 0, 2)
		Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 0)
		Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(218, 4)
		Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 4
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(827, 196)
		Me.TableLayoutPanel2.TabIndex = 60
		'
		'TableLayoutPanel6
		'
		Me.TableLayoutPanel6.ColumnCount = 2
		Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
		Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
		Me.TableLayoutPanel6.Controls.Add(Me.Command4, 0, 0)
		Me.TableLayoutPanel6.Controls.Add(Me.Font_scelto, 1, 0)
		Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel6.Location = New System.Drawing.Point(4, 151)
		Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
		Me.TableLayoutPanel6.RowCount = 1
		Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel6.Size = New System.Drawing.Size(819, 41)
		Me.TableLayoutPanel6.TabIndex = 62
		'
		'Command4
		'
		Me.Command4.BackColor = System.Drawing.SystemColors.Control
		Me.Command4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Command4.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Command4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Command4.Location = New System.Drawing.Point(0, 0)
		Me.Command4.Margin = New System.Windows.Forms.Padding(0)
		Me.Command4.Name = "Command4"
		Me.Command4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Command4.Size = New System.Drawing.Size(245, 41)
		Me.Command4.TabIndex = 25
		Me.Command4.Tag = "CMD6"
		Me.Command4.Text = "fnt setup"
		Me.Command4.UseVisualStyleBackColor = False
		'
		'Font_scelto
		'
		Me.Font_scelto.AcceptsReturn = True
		Me.Font_scelto.BackColor = System.Drawing.SystemColors.Window
		Me.Font_scelto.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Font_scelto.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Font_scelto.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Font_scelto.Location = New System.Drawing.Point(249, 4)
		Me.Font_scelto.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Font_scelto.MaxLength = 0
		Me.Font_scelto.Name = "Font_scelto"
		Me.Font_scelto.ReadOnly = True
		Me.Font_scelto.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Font_scelto.Size = New System.Drawing.Size(566, 26)
		Me.Font_scelto.TabIndex = 26
		'
		'TableLayoutPanel4
		'
		Me.TableLayoutPanel4.ColumnCount = 4
		Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel4.Controls.Add(Me._txt0_4, 0, 0)
		Me.TableLayoutPanel4.Controls.Add(Me.LEFT_MARG, 1, 0)
		Me.TableLayoutPanel4.Controls.Add(Me._txt0_5, 2, 0)
		Me.TableLayoutPanel4.Controls.Add(Me.RIGHT_MARG, 3, 0)
		Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel4.Location = New System.Drawing.Point(4, 53)
		Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
		Me.TableLayoutPanel4.RowCount = 1
		Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel4.Size = New System.Drawing.Size(819, 41)
		Me.TableLayoutPanel4.TabIndex = 62
		'
		'_txt0_4
		'
		Me._txt0_4.BackColor = System.Drawing.SystemColors.Control
		Me._txt0_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._txt0_4.Dock = System.Windows.Forms.DockStyle.Fill
		Me._txt0_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me._txt0_4.Location = New System.Drawing.Point(4, 0)
		Me._txt0_4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me._txt0_4.Name = "_txt0_4"
		Me._txt0_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt0_4.Size = New System.Drawing.Size(196, 41)
		Me._txt0_4.TabIndex = 39
		Me._txt0_4.Tag = "TXT4"
		Me._txt0_4.Text = "txt4"
		Me._txt0_4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'LEFT_MARG
		'
		Me.LEFT_MARG.AcceptsReturn = True
		Me.LEFT_MARG.BackColor = System.Drawing.SystemColors.Window
		Me.LEFT_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.LEFT_MARG.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LEFT_MARG.ForeColor = System.Drawing.SystemColors.WindowText
		Me.LEFT_MARG.Location = New System.Drawing.Point(208, 4)
		Me.LEFT_MARG.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.LEFT_MARG.MaxLength = 0
		Me.LEFT_MARG.Name = "LEFT_MARG"
		Me.LEFT_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LEFT_MARG.Size = New System.Drawing.Size(196, 26)
		Me.LEFT_MARG.TabIndex = 21
		'
		'_txt0_5
		'
		Me._txt0_5.BackColor = System.Drawing.SystemColors.Control
		Me._txt0_5.Cursor = System.Windows.Forms.Cursors.Default
		Me._txt0_5.Dock = System.Windows.Forms.DockStyle.Fill
		Me._txt0_5.ForeColor = System.Drawing.SystemColors.ControlText
		Me._txt0_5.Location = New System.Drawing.Point(412, 0)
		Me._txt0_5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me._txt0_5.Name = "_txt0_5"
		Me._txt0_5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt0_5.Size = New System.Drawing.Size(196, 41)
		Me._txt0_5.TabIndex = 52
		Me._txt0_5.Tag = "TXT5"
		Me._txt0_5.Text = "txt5"
		Me._txt0_5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'RIGHT_MARG
		'
		Me.RIGHT_MARG.AcceptsReturn = True
		Me.RIGHT_MARG.BackColor = System.Drawing.SystemColors.Window
		Me.RIGHT_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.RIGHT_MARG.Dock = System.Windows.Forms.DockStyle.Fill
		Me.RIGHT_MARG.ForeColor = System.Drawing.SystemColors.WindowText
		Me.RIGHT_MARG.Location = New System.Drawing.Point(616, 4)
		Me.RIGHT_MARG.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.RIGHT_MARG.MaxLength = 0
		Me.RIGHT_MARG.Name = "RIGHT_MARG"
		Me.RIGHT_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.RIGHT_MARG.Size = New System.Drawing.Size(199, 26)
		Me.RIGHT_MARG.TabIndex = 22
		'
		'TableLayoutPanel5
		'
		Me.TableLayoutPanel5.ColumnCount = 2
		Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
		Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
		Me.TableLayoutPanel5.Controls.Add(Me.Command2, 0, 0)
		Me.TableLayoutPanel5.Controls.Add(Me.Stampante_Scelta, 1, 0)
		Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel5.Location = New System.Drawing.Point(4, 102)
		Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
		Me.TableLayoutPanel5.RowCount = 1
		Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel5.Size = New System.Drawing.Size(819, 41)
		Me.TableLayoutPanel5.TabIndex = 61
		'
		'Command2
		'
		Me.Command2.BackColor = System.Drawing.SystemColors.Control
		Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Command2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Command2.Location = New System.Drawing.Point(0, 0)
		Me.Command2.Margin = New System.Windows.Forms.Padding(0)
		Me.Command2.Name = "Command2"
		Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Command2.Size = New System.Drawing.Size(245, 41)
		Me.Command2.TabIndex = 23
		Me.Command2.Tag = "CMD2"
		Me.Command2.Text = "prn setup"
		Me.Command2.UseVisualStyleBackColor = False
		'
		'Stampante_Scelta
		'
		Me.Stampante_Scelta.AcceptsReturn = True
		Me.Stampante_Scelta.BackColor = System.Drawing.SystemColors.Window
		Me.Stampante_Scelta.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Stampante_Scelta.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Stampante_Scelta.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Stampante_Scelta.Location = New System.Drawing.Point(249, 4)
		Me.Stampante_Scelta.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Stampante_Scelta.MaxLength = 0
		Me.Stampante_Scelta.Name = "Stampante_Scelta"
		Me.Stampante_Scelta.ReadOnly = True
		Me.Stampante_Scelta.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Stampante_Scelta.Size = New System.Drawing.Size(566, 26)
		Me.Stampante_Scelta.TabIndex = 24
		'
		'TableLayoutPanel3
		'
		Me.TableLayoutPanel3.ColumnCount = 4
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel3.Controls.Add(Me._txt0_2, 0, 0)
		Me.TableLayoutPanel3.Controls.Add(Me.TOP_MARG, 1, 0)
		Me.TableLayoutPanel3.Controls.Add(Me._txt0_3, 2, 0)
		Me.TableLayoutPanel3.Controls.Add(Me.BOTTOM_MARG, 3, 0)
		Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel3.Location = New System.Drawing.Point(4, 4)
		Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
		Me.TableLayoutPanel3.RowCount = 1
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel3.Size = New System.Drawing.Size(819, 41)
		Me.TableLayoutPanel3.TabIndex = 61
		'
		'_txt0_2
		'
		Me._txt0_2.BackColor = System.Drawing.SystemColors.Control
		Me._txt0_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._txt0_2.Dock = System.Windows.Forms.DockStyle.Fill
		Me._txt0_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me._txt0_2.Location = New System.Drawing.Point(4, 0)
		Me._txt0_2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me._txt0_2.Name = "_txt0_2"
		Me._txt0_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt0_2.Size = New System.Drawing.Size(196, 41)
		Me._txt0_2.TabIndex = 37
		Me._txt0_2.Tag = "TXT2"
		Me._txt0_2.Text = "txt2"
		Me._txt0_2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'TOP_MARG
		'
		Me.TOP_MARG.AcceptsReturn = True
		Me.TOP_MARG.BackColor = System.Drawing.SystemColors.Window
		Me.TOP_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TOP_MARG.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TOP_MARG.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TOP_MARG.Location = New System.Drawing.Point(208, 4)
		Me.TOP_MARG.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TOP_MARG.MaxLength = 0
		Me.TOP_MARG.Name = "TOP_MARG"
		Me.TOP_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TOP_MARG.Size = New System.Drawing.Size(196, 26)
		Me.TOP_MARG.TabIndex = 19
		'
		'_txt0_3
		'
		Me._txt0_3.BackColor = System.Drawing.SystemColors.Control
		Me._txt0_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._txt0_3.Dock = System.Windows.Forms.DockStyle.Fill
		Me._txt0_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me._txt0_3.Location = New System.Drawing.Point(412, 0)
		Me._txt0_3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me._txt0_3.Name = "_txt0_3"
		Me._txt0_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt0_3.Size = New System.Drawing.Size(196, 41)
		Me._txt0_3.TabIndex = 38
		Me._txt0_3.Tag = "TXT3"
		Me._txt0_3.Text = "txt3"
		Me._txt0_3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'BOTTOM_MARG
		'
		Me.BOTTOM_MARG.AcceptsReturn = True
		Me.BOTTOM_MARG.BackColor = System.Drawing.SystemColors.Window
		Me.BOTTOM_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.BOTTOM_MARG.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BOTTOM_MARG.ForeColor = System.Drawing.SystemColors.WindowText
		Me.BOTTOM_MARG.Location = New System.Drawing.Point(616, 4)
		Me.BOTTOM_MARG.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.BOTTOM_MARG.MaxLength = 0
		Me.BOTTOM_MARG.Name = "BOTTOM_MARG"
		Me.BOTTOM_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BOTTOM_MARG.Size = New System.Drawing.Size(199, 26)
		Me.BOTTOM_MARG.TabIndex = 20
		'
		'_Option1_0
		'
		Me._Option1_0.BackColor = System.Drawing.SystemColors.Control
		Me._Option1_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._Option1_0.Dock = System.Windows.Forms.DockStyle.Top
		Me._Option1_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Option1_0.Location = New System.Drawing.Point(4, 4)
		Me._Option1_0.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._Option1_0.Name = "_Option1_0"
		Me._Option1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._Option1_0.Size = New System.Drawing.Size(206, 26)
		Me._Option1_0.TabIndex = 0
		Me._Option1_0.TabStop = True
		Me._Option1_0.Tag = "OPT0"
		Me._Option1_0.Text = "Option1-0"
		Me._Option1_0.UseVisualStyleBackColor = False
		'
		'_Option1_1
		'
		Me._Option1_1.BackColor = System.Drawing.SystemColors.Control
		Me._Option1_1.Checked = True
		Me._Option1_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._Option1_1.Dock = System.Windows.Forms.DockStyle.Top
		Me._Option1_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Option1_1.Location = New System.Drawing.Point(4, 211)
		Me._Option1_1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._Option1_1.Name = "_Option1_1"
		Me._Option1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._Option1_1.Size = New System.Drawing.Size(206, 26)
		Me._Option1_1.TabIndex = 1
		Me._Option1_1.TabStop = True
		Me._Option1_1.Tag = "OPT1"
		Me._Option1_1.Text = "Option1-1"
		Me._Option1_1.UseVisualStyleBackColor = False
		'
		'TableLayoutPanel7
		'
		Me.TableLayoutPanel7.ColumnCount = 3
		Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
		Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 152.0!))
		Me.TableLayoutPanel7.Controls.Add(Me.ColumnsLabel, 0, 1)
		Me.TableLayoutPanel7.Controls.Add(Me.nome_file_testo, 1, 0)
		Me.TableLayoutPanel7.Controls.Add(Me.BrowseTextFile, 2, 0)
		Me.TableLayoutPanel7.Controls.Add(Me.Colonne, 1, 1)
		Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel7.Location = New System.Drawing.Point(218, 211)
		Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
		Me.TableLayoutPanel7.RowCount = 2
		Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel7.Size = New System.Drawing.Size(827, 94)
		Me.TableLayoutPanel7.TabIndex = 61
		'
		'ColumnsLabel
		'
		Me.ColumnsLabel.BackColor = System.Drawing.SystemColors.Control
		Me.ColumnsLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.ColumnsLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ColumnsLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ColumnsLabel.Location = New System.Drawing.Point(4, 47)
		Me.ColumnsLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.ColumnsLabel.Name = "ColumnsLabel"
		Me.ColumnsLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ColumnsLabel.Size = New System.Drawing.Size(160, 47)
		Me.ColumnsLabel.TabIndex = 54
		Me.ColumnsLabel.Tag = "TXT9"
		Me.ColumnsLabel.Text = "col"
		Me.ColumnsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'nome_file_testo
		'
		Me.nome_file_testo.AcceptsReturn = True
		Me.nome_file_testo.BackColor = System.Drawing.SystemColors.Window
		Me.nome_file_testo.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.nome_file_testo.Dock = System.Windows.Forms.DockStyle.Fill
		Me.nome_file_testo.ForeColor = System.Drawing.SystemColors.WindowText
		Me.nome_file_testo.Location = New System.Drawing.Point(172, 4)
		Me.nome_file_testo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.nome_file_testo.MaxLength = 0
		Me.nome_file_testo.Name = "nome_file_testo"
		Me.nome_file_testo.ReadOnly = True
		Me.nome_file_testo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.nome_file_testo.Size = New System.Drawing.Size(498, 26)
		Me.nome_file_testo.TabIndex = 27
		Me.nome_file_testo.Text = "DEFAULT.PRT"
		'
		'BrowseTextFile
		'
		Me.BrowseTextFile.BackColor = System.Drawing.SystemColors.Control
		Me.BrowseTextFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.BrowseTextFile.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BrowseTextFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BrowseTextFile.Location = New System.Drawing.Point(674, 0)
		Me.BrowseTextFile.Margin = New System.Windows.Forms.Padding(0)
		Me.BrowseTextFile.Name = "BrowseTextFile"
		Me.BrowseTextFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BrowseTextFile.Size = New System.Drawing.Size(153, 47)
		Me.BrowseTextFile.TabIndex = 28
		Me.BrowseTextFile.Tag = "CMD3"
		Me.BrowseTextFile.Text = "sfoglia"
		Me.BrowseTextFile.UseVisualStyleBackColor = False
		'
		'Colonne
		'
		'
		'
		'
		Me.Colonne.BackgroundStyle.Class = "DateTimeInputBackground"
		Me.Colonne.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.Colonne.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
		Me.Colonne.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Colonne.Location = New System.Drawing.Point(172, 51)
		Me.Colonne.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Colonne.MaxValue = 400
		Me.Colonne.MinValue = 80
		Me.Colonne.Name = "Colonne"
		Me.Colonne.ShowUpDown = True
		Me.Colonne.Size = New System.Drawing.Size(498, 26)
		Me.Colonne.TabIndex = 29
		Me.Colonne.Value = 80
		'
		'_Option1_2
		'
		Me._Option1_2.BackColor = System.Drawing.SystemColors.Control
		Me._Option1_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._Option1_2.Dock = System.Windows.Forms.DockStyle.Top
		Me._Option1_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Option1_2.Location = New System.Drawing.Point(4, 316)
		Me._Option1_2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._Option1_2.Name = "_Option1_2"
		Me._Option1_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._Option1_2.Size = New System.Drawing.Size(206, 26)
		Me._Option1_2.TabIndex = 2
		Me._Option1_2.TabStop = True
		Me._Option1_2.Tag = "OPT2"
		Me._Option1_2.Text = "Option1-2"
		Me._Option1_2.UseVisualStyleBackColor = False
		Me._Option1_2.Visible = False
		'
		'TableLayoutPanel8
		'
		Me.TableLayoutPanel8.ColumnCount = 3
		Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.0!))
		Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 152.0!))
		Me.TableLayoutPanel8.Controls.Add(Me.nome_file_XML, 1, 0)
		Me.TableLayoutPanel8.Controls.Add(Me.BrowseXSLTFile, 2, 1)
		Me.TableLayoutPanel8.Controls.Add(Me.nome_file_XSLT, 1, 1)
		Me.TableLayoutPanel8.Controls.Add(Me.BrowseXMLFile, 2, 0)
		Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel8.Location = New System.Drawing.Point(218, 316)
		Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
		Me.TableLayoutPanel8.RowCount = 2
		Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel8.Size = New System.Drawing.Size(827, 95)
		Me.TableLayoutPanel8.TabIndex = 62
		'
		'nome_file_XML
		'
		Me.nome_file_XML.AcceptsReturn = True
		Me.nome_file_XML.BackColor = System.Drawing.SystemColors.Window
		Me.nome_file_XML.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.nome_file_XML.Dock = System.Windows.Forms.DockStyle.Fill
		Me.nome_file_XML.ForeColor = System.Drawing.SystemColors.WindowText
		Me.nome_file_XML.Location = New System.Drawing.Point(172, 4)
		Me.nome_file_XML.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.nome_file_XML.MaxLength = 0
		Me.nome_file_XML.Name = "nome_file_XML"
		Me.nome_file_XML.ReadOnly = True
		Me.nome_file_XML.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.nome_file_XML.Size = New System.Drawing.Size(498, 26)
		Me.nome_file_XML.TabIndex = 55
		Me.nome_file_XML.Text = "DEFAULT.ECSX"
		Me.nome_file_XML.Visible = False
		'
		'BrowseXSLTFile
		'
		Me.BrowseXSLTFile.BackColor = System.Drawing.SystemColors.Control
		Me.BrowseXSLTFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.BrowseXSLTFile.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BrowseXSLTFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BrowseXSLTFile.Location = New System.Drawing.Point(674, 47)
		Me.BrowseXSLTFile.Margin = New System.Windows.Forms.Padding(0)
		Me.BrowseXSLTFile.Name = "BrowseXSLTFile"
		Me.BrowseXSLTFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BrowseXSLTFile.Size = New System.Drawing.Size(153, 48)
		Me.BrowseXSLTFile.TabIndex = 58
		Me.BrowseXSLTFile.Tag = "CMD3"
		Me.BrowseXSLTFile.Text = "sfoglia"
		Me.BrowseXSLTFile.UseVisualStyleBackColor = False
		Me.BrowseXSLTFile.Visible = False
		'
		'nome_file_XSLT
		'
		Me.nome_file_XSLT.AcceptsReturn = True
		Me.nome_file_XSLT.BackColor = System.Drawing.SystemColors.Window
		Me.nome_file_XSLT.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.nome_file_XSLT.Dock = System.Windows.Forms.DockStyle.Fill
		Me.nome_file_XSLT.ForeColor = System.Drawing.SystemColors.WindowText
		Me.nome_file_XSLT.Location = New System.Drawing.Point(172, 51)
		Me.nome_file_XSLT.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.nome_file_XSLT.MaxLength = 0
		Me.nome_file_XSLT.Name = "nome_file_XSLT"
		Me.nome_file_XSLT.ReadOnly = True
		Me.nome_file_XSLT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.nome_file_XSLT.Size = New System.Drawing.Size(498, 26)
		Me.nome_file_XSLT.TabIndex = 57
		Me.nome_file_XSLT.Text = "DEFAULT.XSLT"
		Me.nome_file_XSLT.Visible = False
		'
		'BrowseXMLFile
		'
		Me.BrowseXMLFile.BackColor = System.Drawing.SystemColors.Control
		Me.BrowseXMLFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.BrowseXMLFile.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BrowseXMLFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BrowseXMLFile.Location = New System.Drawing.Point(674, 0)
		Me.BrowseXMLFile.Margin = New System.Windows.Forms.Padding(0)
		Me.BrowseXMLFile.Name = "BrowseXMLFile"
		Me.BrowseXMLFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BrowseXMLFile.Size = New System.Drawing.Size(153, 47)
		Me.BrowseXMLFile.TabIndex = 56
		Me.BrowseXMLFile.Tag = "CMD3"
		Me.BrowseXMLFile.Text = "sfoglia"
		Me.BrowseXMLFile.UseVisualStyleBackColor = False
		Me.BrowseXMLFile.Visible = False
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.Color.Black
		Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label3.Location = New System.Drawing.Point(0, 204)
		Me.Label3.Margin = New System.Windows.Forms.Padding(0)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(214, 3)
		Me.Label3.TabIndex = 63
		'
		'order
		'
		Me.order.BackColor = System.Drawing.SystemColors.Control
		Me.order.Controls.Add(Me.DataAreSortedByVariable)
		Me.order.Controls.Add(Me.DataAreSortedByGroup)
		Me.order.Dock = System.Windows.Forms.DockStyle.Fill
		Me.order.ForeColor = System.Drawing.SystemColors.ControlText
		Me.order.Location = New System.Drawing.Point(4, 226)
		Me.order.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.order.Name = "order"
		Me.order.Padding = New System.Windows.Forms.Padding(0)
		Me.order.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.order.Size = New System.Drawing.Size(1049, 112)
		Me.order.TabIndex = 2
		Me.order.TabStop = False
		Me.order.Tag = "FRAME3"
		Me.order.Text = "Frame"
		'
		'DataAreSortedByVariable
		'
		Me.DataAreSortedByVariable.BackColor = System.Drawing.SystemColors.Control
		Me.DataAreSortedByVariable.Cursor = System.Windows.Forms.Cursors.Default
		Me.DataAreSortedByVariable.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DataAreSortedByVariable.Location = New System.Drawing.Point(14, 76)
		Me.DataAreSortedByVariable.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.DataAreSortedByVariable.Name = "DataAreSortedByVariable"
		Me.DataAreSortedByVariable.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DataAreSortedByVariable.Size = New System.Drawing.Size(1020, 26)
		Me.DataAreSortedByVariable.TabIndex = 11
		Me.DataAreSortedByVariable.Tag = "CHK22"
		Me.DataAreSortedByVariable.Text = "DataAreSortedByVariable"
		Me.DataAreSortedByVariable.UseVisualStyleBackColor = False
		'
		'DataAreSortedByGroup
		'
		Me.DataAreSortedByGroup.BackColor = System.Drawing.SystemColors.Control
		Me.DataAreSortedByGroup.Checked = True
		Me.DataAreSortedByGroup.CheckState = System.Windows.Forms.CheckState.Checked
		Me.DataAreSortedByGroup.Cursor = System.Windows.Forms.Cursors.Default
		Me.DataAreSortedByGroup.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DataAreSortedByGroup.Location = New System.Drawing.Point(14, 42)
		Me.DataAreSortedByGroup.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.DataAreSortedByGroup.Name = "DataAreSortedByGroup"
		Me.DataAreSortedByGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DataAreSortedByGroup.Size = New System.Drawing.Size(1020, 26)
		Me.DataAreSortedByGroup.TabIndex = 10
		Me.DataAreSortedByGroup.Tag = "CHK21"
		Me.DataAreSortedByGroup.Text = "DataAreSortedByGroup"
		Me.DataAreSortedByGroup.UseVisualStyleBackColor = False
		'
		'tableformat
		'
		Me.tableformat.BackColor = System.Drawing.SystemColors.Control
		Me.tableformat.Controls.Add(Me._Check2_0)
		Me.tableformat.Controls.Add(Me.separatore)
		Me.tableformat.Controls.Add(Me._txt0_1)
		Me.tableformat.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tableformat.ForeColor = System.Drawing.SystemColors.ControlText
		Me.tableformat.Location = New System.Drawing.Point(4, 436)
		Me.tableformat.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.tableformat.Name = "tableformat"
		Me.tableformat.Padding = New System.Windows.Forms.Padding(0)
		Me.tableformat.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.tableformat.Size = New System.Drawing.Size(1049, 82)
		Me.tableformat.TabIndex = 4
		Me.tableformat.TabStop = False
		Me.tableformat.Tag = "FRAME2"
		Me.tableformat.Text = "Frame"
		'
		'_Check2_0
		'
		Me._Check2_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me._Check2_0.BackColor = System.Drawing.SystemColors.Control
		Me._Check2_0.Checked = True
		Me._Check2_0.CheckState = System.Windows.Forms.CheckState.Checked
		Me._Check2_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._Check2_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Check2_0.Location = New System.Drawing.Point(711, 34)
		Me._Check2_0.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._Check2_0.Name = "_Check2_0"
		Me._Check2_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._Check2_0.Size = New System.Drawing.Size(334, 26)
		Me._Check2_0.TabIndex = 16
		Me._Check2_0.Tag = "CHK10"
		Me._Check2_0.Text = "Check2"
		Me._Check2_0.UseVisualStyleBackColor = False
		Me._Check2_0.Visible = False
		'
		'separatore
		'
		Me.separatore.AcceptsReturn = True
		Me.separatore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.separatore.BackColor = System.Drawing.SystemColors.Window
		Me.separatore.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.separatore.ForeColor = System.Drawing.SystemColors.WindowText
		Me.separatore.Location = New System.Drawing.Point(160, 32)
		Me.separatore.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.separatore.MaxLength = 0
		Me.separatore.Name = "separatore"
		Me.separatore.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.separatore.Size = New System.Drawing.Size(460, 26)
		Me.separatore.TabIndex = 15
		'
		'_txt0_1
		'
		Me._txt0_1.BackColor = System.Drawing.SystemColors.Control
		Me._txt0_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._txt0_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me._txt0_1.Location = New System.Drawing.Point(9, 32)
		Me._txt0_1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me._txt0_1.Name = "_txt0_1"
		Me._txt0_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt0_1.Size = New System.Drawing.Size(142, 26)
		Me._txt0_1.TabIndex = 34
		Me._txt0_1.Tag = "TXT1"
		Me._txt0_1.Text = "txt1"
		Me._txt0_1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'filter
		'
		Me.filter.BackColor = System.Drawing.SystemColors.Control
		Me.filter.Controls.Add(Me.Label2)
		Me.filter.Controls.Add(Me.Label1)
		Me.filter.Controls.Add(Me._lettere_incluse_2)
		Me.filter.Controls.Add(Me._lettere_incluse_1)
		Me.filter.Controls.Add(Me._lettere_incluse_0)
		Me.filter.Controls.Add(Me._txt0_0)
		Me.filter.Dock = System.Windows.Forms.DockStyle.Fill
		Me.filter.ForeColor = System.Drawing.SystemColors.ControlText
		Me.filter.Location = New System.Drawing.Point(4, 346)
		Me.filter.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.filter.Name = "filter"
		Me.filter.Padding = New System.Windows.Forms.Padding(0)
		Me.filter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.filter.Size = New System.Drawing.Size(1049, 82)
		Me.filter.TabIndex = 3
		Me.filter.TabStop = False
		Me.filter.Tag = "FRAME1"
		Me.filter.Text = "Frame"
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(840, 32)
		Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(15, 26)
		Me.Label2.TabIndex = 34
		Me.Label2.Tag = ""
		Me.Label2.Text = "+"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(626, 32)
		Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(15, 26)
		Me.Label1.TabIndex = 33
		Me.Label1.Tag = ""
		Me.Label1.Text = "+"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'_lettere_incluse_2
		'
		Me._lettere_incluse_2.AcceptsReturn = True
		Me._lettere_incluse_2.BackColor = System.Drawing.SystemColors.Window
		Me._lettere_incluse_2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me._lettere_incluse_2.ForeColor = System.Drawing.SystemColors.WindowText
		Me._lettere_incluse_2.Location = New System.Drawing.Point(864, 27)
		Me._lettere_incluse_2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._lettere_incluse_2.MaxLength = 0
		Me._lettere_incluse_2.Name = "_lettere_incluse_2"
		Me._lettere_incluse_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lettere_incluse_2.Size = New System.Drawing.Size(176, 26)
		Me._lettere_incluse_2.TabIndex = 14
		'
		'_lettere_incluse_1
		'
		Me._lettere_incluse_1.AcceptsReturn = True
		Me._lettere_incluse_1.BackColor = System.Drawing.SystemColors.Window
		Me._lettere_incluse_1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me._lettere_incluse_1.ForeColor = System.Drawing.SystemColors.WindowText
		Me._lettere_incluse_1.Location = New System.Drawing.Point(650, 27)
		Me._lettere_incluse_1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._lettere_incluse_1.MaxLength = 0
		Me._lettere_incluse_1.Name = "_lettere_incluse_1"
		Me._lettere_incluse_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lettere_incluse_1.Size = New System.Drawing.Size(180, 26)
		Me._lettere_incluse_1.TabIndex = 13
		'
		'_lettere_incluse_0
		'
		Me._lettere_incluse_0.AcceptsReturn = True
		Me._lettere_incluse_0.BackColor = System.Drawing.SystemColors.Window
		Me._lettere_incluse_0.Cursor = System.Windows.Forms.Cursors.IBeam
		Me._lettere_incluse_0.ForeColor = System.Drawing.SystemColors.WindowText
		Me._lettere_incluse_0.Location = New System.Drawing.Point(308, 27)
		Me._lettere_incluse_0.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me._lettere_incluse_0.MaxLength = 0
		Me._lettere_incluse_0.Name = "_lettere_incluse_0"
		Me._lettere_incluse_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lettere_incluse_0.Size = New System.Drawing.Size(307, 26)
		Me._lettere_incluse_0.TabIndex = 12
		'
		'_txt0_0
		'
		Me._txt0_0.BackColor = System.Drawing.SystemColors.Control
		Me._txt0_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._txt0_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._txt0_0.Location = New System.Drawing.Point(9, 32)
		Me._txt0_0.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me._txt0_0.Name = "_txt0_0"
		Me._txt0_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._txt0_0.Size = New System.Drawing.Size(290, 26)
		Me._txt0_0.TabIndex = 32
		Me._txt0_0.Tag = "TXT0"
		Me._txt0_0.Text = "txt0"
		Me._txt0_0.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'sections
		'
		Me.sections.BackColor = System.Drawing.SystemColors.Control
		Me.sections.Controls.Add(Me.gruppi)
		Me.sections.Controls.Add(Me.Export_Maps)
		Me.sections.Controls.Add(Me.Export_Curves)
		Me.sections.Controls.Add(Me.Export_Values)
		Me.sections.Controls.Add(Me.Export_Limits)
		Me.sections.Controls.Add(Me.gruppoDaStampare)
		Me.sections.Dock = System.Windows.Forms.DockStyle.Fill
		Me.sections.ForeColor = System.Drawing.SystemColors.ControlText
		Me.sections.Location = New System.Drawing.Point(4, 76)
		Me.sections.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.sections.Name = "sections"
		Me.sections.Padding = New System.Windows.Forms.Padding(0)
		Me.sections.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.sections.Size = New System.Drawing.Size(1049, 142)
		Me.sections.TabIndex = 1
		Me.sections.TabStop = False
		Me.sections.Tag = "FRAME0"
		Me.sections.Text = "Frame"
		'
		'gruppi
		'
		Me.gruppi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gruppi.BackColor = System.Drawing.SystemColors.Window
		Me.gruppi.Cursor = System.Windows.Forms.Cursors.Default
		Me.gruppi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.gruppi.ForeColor = System.Drawing.SystemColors.WindowText
		Me.gruppi.Location = New System.Drawing.Point(544, 28)
		Me.gruppi.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.gruppi.Name = "gruppi"
		Me.gruppi.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.gruppi.Size = New System.Drawing.Size(500, 28)
		Me.gruppi.TabIndex = 5
		'
		'Export_Maps
		'
		Me.Export_Maps.BackColor = System.Drawing.SystemColors.Control
		Me.Export_Maps.Checked = True
		Me.Export_Maps.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Export_Maps.Cursor = System.Windows.Forms.Cursors.Default
		Me.Export_Maps.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Export_Maps.Location = New System.Drawing.Point(546, 108)
		Me.Export_Maps.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Export_Maps.Name = "Export_Maps"
		Me.Export_Maps.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Export_Maps.Size = New System.Drawing.Size(602, 26)
		Me.Export_Maps.TabIndex = 9
		Me.Export_Maps.Tag = "CHK3"
		Me.Export_Maps.Text = "Export_Maps"
		Me.Export_Maps.UseVisualStyleBackColor = False
		'
		'Export_Curves
		'
		Me.Export_Curves.BackColor = System.Drawing.SystemColors.Control
		Me.Export_Curves.Checked = True
		Me.Export_Curves.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Export_Curves.Cursor = System.Windows.Forms.Cursors.Default
		Me.Export_Curves.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Export_Curves.Location = New System.Drawing.Point(546, 74)
		Me.Export_Curves.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Export_Curves.Name = "Export_Curves"
		Me.Export_Curves.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Export_Curves.Size = New System.Drawing.Size(602, 26)
		Me.Export_Curves.TabIndex = 8
		Me.Export_Curves.Tag = "CHK2"
		Me.Export_Curves.Text = "Export_Curves"
		Me.Export_Curves.UseVisualStyleBackColor = False
		'
		'Export_Values
		'
		Me.Export_Values.BackColor = System.Drawing.SystemColors.Control
		Me.Export_Values.Checked = True
		Me.Export_Values.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Export_Values.Cursor = System.Windows.Forms.Cursors.Default
		Me.Export_Values.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Export_Values.Location = New System.Drawing.Point(14, 104)
		Me.Export_Values.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Export_Values.Name = "Export_Values"
		Me.Export_Values.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Export_Values.Size = New System.Drawing.Size(504, 26)
		Me.Export_Values.TabIndex = 7
		Me.Export_Values.Tag = "CHK1"
		Me.Export_Values.Text = "Export_Values"
		Me.Export_Values.UseVisualStyleBackColor = False
		'
		'Export_Limits
		'
		Me.Export_Limits.BackColor = System.Drawing.SystemColors.Control
		Me.Export_Limits.Checked = True
		Me.Export_Limits.CheckState = System.Windows.Forms.CheckState.Checked
		Me.Export_Limits.Cursor = System.Windows.Forms.Cursors.Default
		Me.Export_Limits.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Export_Limits.Location = New System.Drawing.Point(14, 69)
		Me.Export_Limits.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.Export_Limits.Name = "Export_Limits"
		Me.Export_Limits.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Export_Limits.Size = New System.Drawing.Size(504, 26)
		Me.Export_Limits.TabIndex = 6
		Me.Export_Limits.Tag = "CHK0"
		Me.Export_Limits.Text = "Export_Limits"
		Me.Export_Limits.UseVisualStyleBackColor = False
		'
		'gruppoDaStampare
		'
		Me.gruppoDaStampare.BackColor = System.Drawing.SystemColors.Control
		Me.gruppoDaStampare.Cursor = System.Windows.Forms.Cursors.Default
		Me.gruppoDaStampare.ForeColor = System.Drawing.SystemColors.ControlText
		Me.gruppoDaStampare.Location = New System.Drawing.Point(214, 28)
		Me.gruppoDaStampare.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.gruppoDaStampare.Name = "gruppoDaStampare"
		Me.gruppoDaStampare.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.gruppoDaStampare.Size = New System.Drawing.Size(321, 26)
		Me.gruppoDaStampare.TabIndex = 54
		Me.gruppoDaStampare.Tag = "TXT200"
		Me.gruppoDaStampare.Text = "group to print"
		Me.gruppoDaStampare.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'CancelCommand
		'
		Me.CancelCommand.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CancelCommand.BackColor = System.Drawing.SystemColors.Control
		Me.CancelCommand.Cursor = System.Windows.Forms.Cursors.Default
		Me.CancelCommand.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CancelCommand.Location = New System.Drawing.Point(2, 226)
		Me.CancelCommand.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.CancelCommand.Name = "CancelCommand"
		Me.CancelCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CancelCommand.Size = New System.Drawing.Size(229, 46)
		Me.CancelCommand.TabIndex = 2
		Me.CancelCommand.Tag = "CMD1"
		Me.CancelCommand.Text = "out"
		Me.CancelCommand.UseVisualStyleBackColor = False
		'
		'PrintData
		'
		Me.PrintData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PrintData.BackColor = System.Drawing.SystemColors.Control
		Me.PrintData.Cursor = System.Windows.Forms.Cursors.Default
		Me.PrintData.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PrintData.Location = New System.Drawing.Point(2, 76)
		Me.PrintData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.PrintData.Name = "PrintData"
		Me.PrintData.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PrintData.Size = New System.Drawing.Size(229, 46)
		Me.PrintData.TabIndex = 1
		Me.PrintData.Tag = "CMD0"
		Me.PrintData.Text = "sta"
		Me.PrintData.UseVisualStyleBackColor = False
		'
		'tuttiigruppi
		'
		Me.tuttiigruppi.BackColor = System.Drawing.SystemColors.HighlightText
		Me.tuttiigruppi.Cursor = System.Windows.Forms.Cursors.Default
		Me.tuttiigruppi.ForeColor = System.Drawing.SystemColors.ControlText
		Me.tuttiigruppi.Location = New System.Drawing.Point(28, 764)
		Me.tuttiigruppi.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.tuttiigruppi.Name = "tuttiigruppi"
		Me.tuttiigruppi.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.tuttiigruppi.Size = New System.Drawing.Size(105, 26)
		Me.tuttiigruppi.TabIndex = 5
		Me.tuttiigruppi.Tag = "TXT100"
		Me.tuttiigruppi.Text = "tuttiigruppi"
		Me.tuttiigruppi.Visible = False
		'
		'MainParametersLayout
		'
		Me.MainParametersLayout.ColumnCount = 1
		Me.MainParametersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainParametersLayout.Controls.Add(Me.outputdevice, 0, 5)
		Me.MainParametersLayout.Controls.Add(Me.tableformat, 0, 4)
		Me.MainParametersLayout.Controls.Add(Me.filter, 0, 3)
		Me.MainParametersLayout.Controls.Add(Me.order, 0, 2)
		Me.MainParametersLayout.Controls.Add(Me.sections, 0, 1)
		Me.MainParametersLayout.Controls.Add(Me.identifier, 0, 0)
		Me.MainParametersLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainParametersLayout.Location = New System.Drawing.Point(4, 4)
		Me.MainParametersLayout.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.MainParametersLayout.Name = "MainParametersLayout"
		Me.MainParametersLayout.RowCount = 7
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 72.0!))
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 442.0!))
		Me.MainParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainParametersLayout.Size = New System.Drawing.Size(1057, 1050)
		Me.MainParametersLayout.TabIndex = 9
		'
		'identifier
		'
		Me.identifier.Controls.Add(Me.id_factoryname)
		Me.identifier.Controls.Add(Me.id_displayid)
		Me.identifier.Controls.Add(Me.id_description)
		Me.identifier.Dock = System.Windows.Forms.DockStyle.Fill
		Me.identifier.Location = New System.Drawing.Point(4, 4)
		Me.identifier.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.identifier.Name = "identifier"
		Me.identifier.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.identifier.Size = New System.Drawing.Size(1049, 64)
		Me.identifier.TabIndex = 0
		Me.identifier.TabStop = False
		Me.identifier.Tag = "FRAMEID"
		Me.identifier.Text = "ifbox"
		'
		'id_factoryname
		'
		Me.id_factoryname.AutoSize = True
		Me.id_factoryname.Location = New System.Drawing.Point(14, 32)
		Me.id_factoryname.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.id_factoryname.Name = "id_factoryname"
		Me.id_factoryname.Size = New System.Drawing.Size(135, 24)
		Me.id_factoryname.TabIndex = 0
		Me.id_factoryname.Tag = "ID_FACTORYNAME"
		Me.id_factoryname.Text = "idfactoryname"
		Me.id_factoryname.UseVisualStyleBackColor = True
		'
		'id_displayid
		'
		Me.id_displayid.AutoSize = True
		Me.id_displayid.Location = New System.Drawing.Point(294, 32)
		Me.id_displayid.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.id_displayid.Name = "id_displayid"
		Me.id_displayid.Size = New System.Drawing.Size(143, 24)
		Me.id_displayid.TabIndex = 1
		Me.id_displayid.Tag = "ID_DISPLAYID"
		Me.id_displayid.Text = "displayidentifier"
		Me.id_displayid.UseVisualStyleBackColor = True
		'
		'id_description
		'
		Me.id_description.AutoSize = True
		Me.id_description.Checked = True
		Me.id_description.CheckState = System.Windows.Forms.CheckState.Checked
		Me.id_description.Location = New System.Drawing.Point(562, 32)
		Me.id_description.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.id_description.Name = "id_description"
		Me.id_description.Size = New System.Drawing.Size(112, 24)
		Me.id_description.TabIndex = 2
		Me.id_description.Tag = "ID_DESCRIPTION"
		Me.id_description.Text = "description"
		Me.id_description.UseVisualStyleBackColor = True
		'
		'CommandGroupBox
		'
		Me.CommandGroupBox.Controls.Add(Me.PrintPreview)
		Me.CommandGroupBox.Controls.Add(Me.PrintData)
		Me.CommandGroupBox.Controls.Add(Me.tuttiigruppi)
		Me.CommandGroupBox.Controls.Add(Me.CancelCommand)
		Me.CommandGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CommandGroupBox.Location = New System.Drawing.Point(1069, 4)
		Me.CommandGroupBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.CommandGroupBox.Name = "CommandGroupBox"
		Me.CommandGroupBox.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.CommandGroupBox.Size = New System.Drawing.Size(239, 1050)
		Me.CommandGroupBox.TabIndex = 10
		Me.CommandGroupBox.TabStop = False
		'
		'MainLayout
		'
		Me.MainLayout.ColumnCount = 2
		Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 81.18812!))
		Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.81188!))
		Me.MainLayout.Controls.Add(Me.MainParametersLayout, 0, 0)
		Me.MainLayout.Controls.Add(Me.CommandGroupBox, 1, 0)
		Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainLayout.Location = New System.Drawing.Point(0, 0)
		Me.MainLayout.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.MainLayout.Name = "MainLayout"
		Me.MainLayout.RowCount = 1
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.MainLayout.Size = New System.Drawing.Size(1312, 1058)
		Me.MainLayout.TabIndex = 11
		'
		'FrmPrint
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(1312, 1058)
		Me.ControlBox = False
		Me.Controls.Add(Me.MainLayout)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.MaximizeBox = False
		Me.MaximumSize = New System.Drawing.Size(5989, 4472)
		Me.MinimizeBox = False
		Me.Name = "FrmPrint"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "STAMPA"
		Me.outputdevice.ResumeLayout(False)
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.TableLayoutPanel2.ResumeLayout(False)
		Me.TableLayoutPanel6.ResumeLayout(False)
		Me.TableLayoutPanel6.PerformLayout()
		Me.TableLayoutPanel4.ResumeLayout(False)
		Me.TableLayoutPanel4.PerformLayout()
		Me.TableLayoutPanel5.ResumeLayout(False)
		Me.TableLayoutPanel5.PerformLayout()
		Me.TableLayoutPanel3.ResumeLayout(False)
		Me.TableLayoutPanel3.PerformLayout()
		Me.TableLayoutPanel7.ResumeLayout(False)
		Me.TableLayoutPanel7.PerformLayout()
		CType(Me.Colonne, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TableLayoutPanel8.ResumeLayout(False)
		Me.TableLayoutPanel8.PerformLayout()
		Me.order.ResumeLayout(False)
		Me.tableformat.ResumeLayout(False)
		Me.tableformat.PerformLayout()
		Me.filter.ResumeLayout(False)
		Me.filter.PerformLayout()
		Me.sections.ResumeLayout(False)
		Me.MainParametersLayout.ResumeLayout(False)
		Me.identifier.ResumeLayout(False)
		Me.identifier.PerformLayout()
		Me.CommandGroupBox.ResumeLayout(False)
		Me.MainLayout.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
End Namespace
