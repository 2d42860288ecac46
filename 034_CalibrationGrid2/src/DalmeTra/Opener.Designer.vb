Namespace DalmeTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Opener
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Opener))
        Me.GeneraleLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.InfoStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.InfoStatusStrip_Changed = New System.Windows.Forms.ToolStripStatusLabel()
        Me.InfoStatusStrip_CalibrationType = New System.Windows.Forms.ToolStripStatusLabel()
        Me.InfoStatusStrip_Name = New System.Windows.Forms.ToolStripStatusLabel()
        Me.separatornamesession = New System.Windows.Forms.ToolStripStatusLabel()
        Me.InfoStatusStrip_SessionLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.InfoStatusStrip_ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.DEVICESCELTO = New System.Windows.Forms.GroupBox()
        Me.layoutDevice1EDevice2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ListLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaDeviceSuperGrid = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.FilterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterPictureBox = New System.Windows.Forms.PictureBox()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.ListaDeviceOld = New AdvancedDataGridView.TreeGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LayoutCaricamenti = New System.Windows.Forms.TableLayoutPanel()
        Me.OptLine = New System.Windows.Forms.RadioButton()
        Me.OptFile = New System.Windows.Forms.RadioButton()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.CalibrationComboTree = New DevComponents.DotNetBar.Controls.ComboTree()
        Me.New_Browse = New System.Windows.Forms.TableLayoutPanel()
        Me.LoadCalibrationFromFile = New System.Windows.Forms.Button()
        Me.NewCalib = New System.Windows.Forms.Button()
        Me.CalibrationComboBox = New DevComponents.DotNetBar.Controls.ComboTree()
        Me.ColumnHeader1 = New DevComponents.AdvTree.ColumnHeader()
        Me.ColumnHeader2 = New DevComponents.AdvTree.ColumnHeader()
        Me.ColumnHeader3 = New DevComponents.AdvTree.ColumnHeader()
        Me.DESCRITTORESCELTO = New System.Windows.Forms.GroupBox()
        Me.LayoutDescrittore = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaDescrittori = New System.Windows.Forms.ComboBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GeneraleLayout.SuspendLayout()
        Me.InfoStatusStrip.SuspendLayout()
        Me.DEVICESCELTO.SuspendLayout()
        Me.layoutDevice1EDevice2.SuspendLayout()
        Me.ListLayout.SuspendLayout()
        Me.FilterLayout.SuspendLayout()
        CType(Me.FilterPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListaDeviceOld, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.LayoutCaricamenti.SuspendLayout()
        Me.New_Browse.SuspendLayout()
        Me.DESCRITTORESCELTO.SuspendLayout()
        Me.LayoutDescrittore.SuspendLayout()
        Me.SuspendLayout()
        '
        'GeneraleLayout
        '
        Me.GeneraleLayout.ColumnCount = 1
        Me.GeneraleLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GeneraleLayout.Controls.Add(Me.InfoStatusStrip, 0, 3)
        Me.GeneraleLayout.Controls.Add(Me.DEVICESCELTO, 0, 0)
        Me.GeneraleLayout.Controls.Add(Me.GroupBox1, 0, 2)
        Me.GeneraleLayout.Controls.Add(Me.DESCRITTORESCELTO, 0, 1)
        Me.GeneraleLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneraleLayout.Location = New System.Drawing.Point(0, 0)
        Me.GeneraleLayout.Name = "GeneraleLayout"
        Me.GeneraleLayout.RowCount = 4
        Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.GeneraleLayout.Size = New System.Drawing.Size(784, 561)
        Me.GeneraleLayout.TabIndex = 3
        '
        'InfoStatusStrip
        '
        Me.InfoStatusStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoStatusStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.InfoStatusStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.InfoStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InfoStatusStrip_Changed, Me.InfoStatusStrip_CalibrationType, Me.InfoStatusStrip_Name, Me.separatornamesession, Me.InfoStatusStrip_SessionLabel, Me.InfoStatusStrip_ProgressBar})
        Me.InfoStatusStrip.Location = New System.Drawing.Point(0, 526)
        Me.InfoStatusStrip.Name = "InfoStatusStrip"
        Me.InfoStatusStrip.ShowItemToolTips = True
        Me.InfoStatusStrip.Size = New System.Drawing.Size(784, 35)
        Me.InfoStatusStrip.TabIndex = 75
        '
        'InfoStatusStrip_Changed
        '
        Me.InfoStatusStrip_Changed.Name = "InfoStatusStrip_Changed"
        Me.InfoStatusStrip_Changed.Size = New System.Drawing.Size(0, 30)
        '
        'InfoStatusStrip_CalibrationType
        '
        Me.InfoStatusStrip_CalibrationType.Name = "InfoStatusStrip_CalibrationType"
        Me.InfoStatusStrip_CalibrationType.Size = New System.Drawing.Size(0, 30)
        '
        'InfoStatusStrip_Name
        '
        Me.InfoStatusStrip_Name.Name = "InfoStatusStrip_Name"
        Me.InfoStatusStrip_Name.Size = New System.Drawing.Size(0, 30)
        '
        'separatornamesession
        '
        Me.separatornamesession.Name = "separatornamesession"
        Me.separatornamesession.Size = New System.Drawing.Size(0, 30)
        '
        'InfoStatusStrip_SessionLabel
        '
        Me.InfoStatusStrip_SessionLabel.Name = "InfoStatusStrip_SessionLabel"
        Me.InfoStatusStrip_SessionLabel.Size = New System.Drawing.Size(0, 30)
        '
        'InfoStatusStrip_ProgressBar
        '
        Me.InfoStatusStrip_ProgressBar.Name = "InfoStatusStrip_ProgressBar"
        Me.InfoStatusStrip_ProgressBar.Size = New System.Drawing.Size(100, 29)
        Me.InfoStatusStrip_ProgressBar.Visible = False
        '
        'DEVICESCELTO
        '
        Me.DEVICESCELTO.Controls.Add(Me.layoutDevice1EDevice2)
        Me.DEVICESCELTO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DEVICESCELTO.Location = New System.Drawing.Point(3, 3)
        Me.DEVICESCELTO.Name = "DEVICESCELTO"
        Me.DEVICESCELTO.Size = New System.Drawing.Size(778, 370)
        Me.DEVICESCELTO.TabIndex = 0
        Me.DEVICESCELTO.TabStop = False
        Me.DEVICESCELTO.Tag = "SELECTDEVICE"
        Me.DEVICESCELTO.Text = "DEVICESCELTO"
        '
        'layoutDevice1EDevice2
        '
        Me.layoutDevice1EDevice2.ColumnCount = 2
        Me.layoutDevice1EDevice2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 0.0!))
        Me.layoutDevice1EDevice2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutDevice1EDevice2.Controls.Add(Me.ListLayout, 1, 0)
        Me.layoutDevice1EDevice2.Controls.Add(Me.ListaDeviceOld, 0, 0)
        Me.layoutDevice1EDevice2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutDevice1EDevice2.Location = New System.Drawing.Point(3, 16)
        Me.layoutDevice1EDevice2.Name = "layoutDevice1EDevice2"
        Me.layoutDevice1EDevice2.RowCount = 1
        Me.layoutDevice1EDevice2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutDevice1EDevice2.Size = New System.Drawing.Size(772, 351)
        Me.layoutDevice1EDevice2.TabIndex = 0
        '
        'ListLayout
        '
        Me.ListLayout.ColumnCount = 1
        Me.ListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListLayout.Controls.Add(Me.ListaDeviceSuperGrid, 0, 1)
        Me.ListLayout.Controls.Add(Me.FilterLayout, 0, 0)
        Me.ListLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListLayout.Location = New System.Drawing.Point(3, 3)
        Me.ListLayout.Name = "ListLayout"
        Me.ListLayout.RowCount = 2
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListLayout.Size = New System.Drawing.Size(766, 345)
        Me.ListLayout.TabIndex = 1
        '
        'ListaDeviceSuperGrid
        '
        Me.ListaDeviceSuperGrid.BackColor = System.Drawing.Color.White
        Me.ListaDeviceSuperGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDeviceSuperGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.ListaDeviceSuperGrid.ForeColor = System.Drawing.Color.Black
        Me.ListaDeviceSuperGrid.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ListaDeviceSuperGrid.Location = New System.Drawing.Point(3, 26)
        Me.ListaDeviceSuperGrid.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ListaDeviceSuperGrid.Name = "ListaDeviceSuperGrid"
        '
        '
        '
        Me.ListaDeviceSuperGrid.PrimaryGrid.AllowEdit = False
        Me.ListaDeviceSuperGrid.PrimaryGrid.CellMergeMode = DevComponents.DotNetBar.SuperGrid.CellMergeMode.Contiguous
        Me.ListaDeviceSuperGrid.PrimaryGrid.ColumnAutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Me.ListaDeviceSuperGrid.PrimaryGrid.ColumnHeader.FilterImageVisibility = DevComponents.DotNetBar.SuperGrid.ImageVisibility.False
        Me.ListaDeviceSuperGrid.PrimaryGrid.ColumnHeader.ShowFilterToolTips = False
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableCellMerging = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableColumnFiltering = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableFiltering = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableRowFiltering = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.Filter.RowHeight = 20
        Me.ListaDeviceSuperGrid.PrimaryGrid.Filter.ShowPanelFilterExpr = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.Filter.ShowToolTips = False
        Me.ListaDeviceSuperGrid.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.First
        Me.ListaDeviceSuperGrid.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.Cell
        Me.ListaDeviceSuperGrid.ShowCustomFilterHelp = False
        Me.ListaDeviceSuperGrid.Size = New System.Drawing.Size(760, 319)
        Me.ListaDeviceSuperGrid.TabIndex = 1
        Me.ListaDeviceSuperGrid.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Cell
        '
        'FilterLayout
        '
        Me.FilterLayout.BackColor = System.Drawing.Color.White
        Me.FilterLayout.ColumnCount = 2
        Me.FilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.FilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterLayout.Controls.Add(Me.FilterPictureBox, 0, 0)
        Me.FilterLayout.Controls.Add(Me.SearchTextBox, 1, 0)
        Me.FilterLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterLayout.Location = New System.Drawing.Point(3, 0)
        Me.FilterLayout.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.FilterLayout.Name = "FilterLayout"
        Me.FilterLayout.RowCount = 1
        Me.FilterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterLayout.Size = New System.Drawing.Size(760, 26)
        Me.FilterLayout.TabIndex = 0
        '
        'FilterPictureBox
        '
        Me.FilterPictureBox.BackColor = System.Drawing.Color.White
        Me.FilterPictureBox.ErrorImage = My.Resources.Resources.Filter16
        Me.FilterPictureBox.Image = My.Resources.Resources.Filter16
        Me.FilterPictureBox.InitialImage = My.Resources.Resources.Filter16
        Me.FilterPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.FilterPictureBox.Margin = New System.Windows.Forms.Padding(0)
        Me.FilterPictureBox.Name = "FilterPictureBox"
        Me.FilterPictureBox.Size = New System.Drawing.Size(24, 20)
        Me.FilterPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.FilterPictureBox.TabIndex = 0
        Me.FilterPictureBox.TabStop = False
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchTextBox.Location = New System.Drawing.Point(24, 0)
        Me.SearchTextBox.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchTextBox.Name = "SearchTextBox"
        Me.SearchTextBox.Size = New System.Drawing.Size(736, 20)
        Me.SearchTextBox.TabIndex = 0
        '
        'ListaDeviceOld
        '
        Me.ListaDeviceOld.AllowUserToAddRows = False
        Me.ListaDeviceOld.AllowUserToDeleteRows = False
        Me.ListaDeviceOld.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ListaDeviceOld.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ListaDeviceOld.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDeviceOld.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDeviceOld.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDeviceOld.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.ListaDeviceOld.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDeviceOld.DefaultCellStyle = DataGridViewCellStyle3
        Me.ListaDeviceOld.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDeviceOld.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDeviceOld.ImageList = Nothing
        Me.ListaDeviceOld.Location = New System.Drawing.Point(3, 3)
        Me.ListaDeviceOld.MultiSelect = False
        Me.ListaDeviceOld.Name = "ListaDeviceOld"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDeviceOld.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.ListaDeviceOld.RowHeadersVisible = False
        Me.ListaDeviceOld.RowHeadersWidth = 62
        Me.ListaDeviceOld.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDeviceOld.Size = New System.Drawing.Size(1, 345)
        Me.ListaDeviceOld.StandardTab = True
        Me.ListaDeviceOld.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutCaricamenti)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 439)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(778, 84)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "MODE"
        Me.GroupBox1.Text = "mode"
        '
        'LayoutCaricamenti
        '
        Me.LayoutCaricamenti.ColumnCount = 3
        Me.LayoutCaricamenti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutCaricamenti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.LayoutCaricamenti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 259.0!))
        Me.LayoutCaricamenti.Controls.Add(Me.OptLine, 2, 1)
        Me.LayoutCaricamenti.Controls.Add(Me.OptFile, 2, 0)
        Me.LayoutCaricamenti.Controls.Add(Me.RefreshButton, 1, 1)
        Me.LayoutCaricamenti.Controls.Add(Me.CalibrationComboTree, 0, 0)
        Me.LayoutCaricamenti.Controls.Add(Me.New_Browse, 1, 0)
        Me.LayoutCaricamenti.Controls.Add(Me.CalibrationComboBox, 0, 1)
        Me.LayoutCaricamenti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutCaricamenti.Location = New System.Drawing.Point(3, 16)
        Me.LayoutCaricamenti.Name = "LayoutCaricamenti"
        Me.LayoutCaricamenti.RowCount = 3
        Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutCaricamenti.Size = New System.Drawing.Size(772, 65)
        Me.LayoutCaricamenti.TabIndex = 0
        '
        'OptLine
        '
        Me.OptLine.AutoSize = True
        Me.OptLine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptLine.Location = New System.Drawing.Point(516, 33)
        Me.OptLine.Name = "OptLine"
        Me.OptLine.Size = New System.Drawing.Size(253, 24)
        Me.OptLine.TabIndex = 2
        Me.OptLine.Tag = "TEXT19"
        Me.OptLine.Text = "-"
        Me.OptLine.UseVisualStyleBackColor = True
        '
        'OptFile
        '
        Me.OptFile.AutoSize = True
        Me.OptFile.Checked = True
        Me.OptFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptFile.Location = New System.Drawing.Point(516, 3)
        Me.OptFile.Name = "OptFile"
        Me.OptFile.Size = New System.Drawing.Size(253, 24)
        Me.OptFile.TabIndex = 0
        Me.OptFile.TabStop = True
        Me.OptFile.Tag = "TEXT18"
        Me.OptFile.Text = "-"
        Me.OptFile.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RefreshButton.Enabled = False
        Me.RefreshButton.Image = CType(resources.GetObject("RefreshButton.Image"), System.Drawing.Image)
        Me.RefreshButton.Location = New System.Drawing.Point(384, 31)
        Me.RefreshButton.Margin = New System.Windows.Forms.Padding(1, 1, 1, 1)
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.Size = New System.Drawing.Size(128, 28)
        Me.RefreshButton.TabIndex = 3
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'CalibrationComboTree
        '
        Me.CalibrationComboTree.BackColor = System.Drawing.SystemColors.Window
        Me.CalibrationComboTree.BackgroundStyle.Class = "TextBoxBorder"
        Me.CalibrationComboTree.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CalibrationComboTree.ButtonDropDown.Visible = True
        Me.CalibrationComboTree.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.CalibrationComboTree.Location = New System.Drawing.Point(3, 3)
        Me.CalibrationComboTree.Name = "CalibrationComboTree"
        Me.CalibrationComboTree.Size = New System.Drawing.Size(75, 21)
        Me.CalibrationComboTree.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.CalibrationComboTree.TabIndex = 5
        Me.CalibrationComboTree.Visible = False
        '
        'New_Browse
        '
        Me.New_Browse.ColumnCount = 2
        Me.New_Browse.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.New_Browse.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.New_Browse.Controls.Add(Me.LoadCalibrationFromFile, 1, 0)
        Me.New_Browse.Controls.Add(Me.NewCalib, 0, 0)
        Me.New_Browse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.New_Browse.Location = New System.Drawing.Point(383, 0)
        Me.New_Browse.Margin = New System.Windows.Forms.Padding(0)
        Me.New_Browse.Name = "New_Browse"
        Me.New_Browse.RowCount = 1
        Me.New_Browse.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.New_Browse.Size = New System.Drawing.Size(130, 30)
        Me.New_Browse.TabIndex = 1
        '
        'LoadCalibrationFromFile
        '
        Me.LoadCalibrationFromFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoadCalibrationFromFile.Enabled = False
        Me.LoadCalibrationFromFile.Location = New System.Drawing.Point(66, 1)
        Me.LoadCalibrationFromFile.Margin = New System.Windows.Forms.Padding(1, 1, 1, 1)
        Me.LoadCalibrationFromFile.Name = "LoadCalibrationFromFile"
        Me.LoadCalibrationFromFile.Size = New System.Drawing.Size(63, 28)
        Me.LoadCalibrationFromFile.TabIndex = 1
        Me.LoadCalibrationFromFile.Tag = "Browse"
        Me.LoadCalibrationFromFile.Text = "..."
        Me.LoadCalibrationFromFile.UseVisualStyleBackColor = True
        '
        'NewCalib
        '
        Me.NewCalib.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewCalib.Image = CType(resources.GetObject("NewCalib.Image"), System.Drawing.Image)
        Me.NewCalib.Location = New System.Drawing.Point(1, 1)
        Me.NewCalib.Margin = New System.Windows.Forms.Padding(1, 1, 1, 1)
        Me.NewCalib.Name = "NewCalib"
        Me.NewCalib.Size = New System.Drawing.Size(63, 28)
        Me.NewCalib.TabIndex = 0
        Me.NewCalib.UseVisualStyleBackColor = True
        '
        'CalibrationComboBox
        '
        Me.CalibrationComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.CalibrationComboBox.BackgroundStyle.Class = "TextBoxBorder"
        Me.CalibrationComboBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CalibrationComboBox.ButtonDropDown.Visible = True
        Me.CalibrationComboBox.Columns.Add(Me.ColumnHeader1)
        Me.CalibrationComboBox.Columns.Add(Me.ColumnHeader2)
        Me.CalibrationComboBox.Columns.Add(Me.ColumnHeader3)
        Me.CalibrationComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationComboBox.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.CalibrationComboBox.Location = New System.Drawing.Point(3, 33)
        Me.CalibrationComboBox.Name = "CalibrationComboBox"
        Me.CalibrationComboBox.Size = New System.Drawing.Size(377, 24)
        Me.CalibrationComboBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.CalibrationComboBox.TabIndex = 6
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Name = "ColumnHeader1"
        Me.ColumnHeader1.Text = "Column"
        Me.ColumnHeader1.Width.Absolute = 150
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Name = "ColumnHeader2"
        Me.ColumnHeader2.Text = "Column"
        Me.ColumnHeader2.Width.Absolute = 150
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Name = "ColumnHeader3"
        Me.ColumnHeader3.Text = "Column"
        Me.ColumnHeader3.Width.Absolute = 150
        '
        'DESCRITTORESCELTO
        '
        Me.DESCRITTORESCELTO.Controls.Add(Me.LayoutDescrittore)
        Me.DESCRITTORESCELTO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DESCRITTORESCELTO.Location = New System.Drawing.Point(3, 379)
        Me.DESCRITTORESCELTO.Name = "DESCRITTORESCELTO"
        Me.DESCRITTORESCELTO.Size = New System.Drawing.Size(778, 54)
        Me.DESCRITTORESCELTO.TabIndex = 1
        Me.DESCRITTORESCELTO.TabStop = False
        Me.DESCRITTORESCELTO.Tag = "SELECTDESCRIPTOR"
        Me.DESCRITTORESCELTO.Text = "descrittori"
        '
        'LayoutDescrittore
        '
        Me.LayoutDescrittore.ColumnCount = 1
        Me.LayoutDescrittore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutDescrittore.Controls.Add(Me.ListaDescrittori, 0, 0)
        Me.LayoutDescrittore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutDescrittore.Location = New System.Drawing.Point(3, 16)
        Me.LayoutDescrittore.Name = "LayoutDescrittore"
        Me.LayoutDescrittore.RowCount = 1
        Me.LayoutDescrittore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutDescrittore.Size = New System.Drawing.Size(772, 35)
        Me.LayoutDescrittore.TabIndex = 0
        '
        'ListaDescrittori
        '
        Me.ListaDescrittori.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ListaDescrittori.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaDescrittori.FormattingEnabled = True
        Me.ListaDescrittori.Location = New System.Drawing.Point(3, 11)
        Me.ListaDescrittori.Name = "ListaDescrittori"
        Me.ListaDescrittori.Size = New System.Drawing.Size(766, 21)
        Me.ListaDescrittori.TabIndex = 0
        '
        'Opener
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.GeneraleLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(498, 485)
        Me.Name = "Opener"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Opener"
        Me.GeneraleLayout.ResumeLayout(False)
        Me.GeneraleLayout.PerformLayout()
        Me.InfoStatusStrip.ResumeLayout(False)
        Me.InfoStatusStrip.PerformLayout()
        Me.DEVICESCELTO.ResumeLayout(False)
        Me.layoutDevice1EDevice2.ResumeLayout(False)
        Me.ListLayout.ResumeLayout(False)
        Me.FilterLayout.ResumeLayout(False)
        Me.FilterLayout.PerformLayout()
        CType(Me.FilterPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListaDeviceOld, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.LayoutCaricamenti.ResumeLayout(False)
        Me.LayoutCaricamenti.PerformLayout()
        Me.New_Browse.ResumeLayout(False)
        Me.DESCRITTORESCELTO.ResumeLayout(False)
        Me.LayoutDescrittore.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GeneraleLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DEVICESCELTO As System.Windows.Forms.GroupBox
    Friend WithEvents layoutDevice1EDevice2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaDeviceOld As AdvancedDataGridView.TreeGridView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutCaricamenti As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OptFile As System.Windows.Forms.RadioButton
    Friend WithEvents OptLine As System.Windows.Forms.RadioButton
    Friend WithEvents LoadCalibrationFromFile As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents InfoStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents InfoStatusStrip_Changed As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents InfoStatusStrip_CalibrationType As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents InfoStatusStrip_Name As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents InfoStatusStrip_ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents InfoStatusStrip_SessionLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents DESCRITTORESCELTO As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutDescrittore As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaDescrittori As System.Windows.Forms.ComboBox
    Friend WithEvents CalibrationComboTree As DevComponents.DotNetBar.Controls.ComboTree
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents New_Browse As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents NewCalib As System.Windows.Forms.Button
    Friend WithEvents separatornamesession As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CalibrationComboBox As DevComponents.DotNetBar.Controls.ComboTree
    Friend WithEvents ColumnHeader1 As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents ColumnHeader2 As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents ColumnHeader3 As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents ListLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaDeviceSuperGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents FilterLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FilterPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
End Class
End Namespace
