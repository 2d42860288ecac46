Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCRPManager
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCRPManager))
        Me.GridColumn1 = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.FileLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.AddToList = New System.Windows.Forms.Button()
        Me.SplitContainerFile = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.Layoutdevices = New System.Windows.Forms.TableLayoutPanel()
        Me._Testo_0 = New System.Windows.Forms.Label()
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView()
        Me.LayoutPercorso = New System.Windows.Forms.TableLayoutPanel()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.TreeDirectoryControl = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.indirizzo = New System.Windows.Forms.ComboBox()
        Me.Split_AvailableFiles_SelectedFiles = New System.Windows.Forms.SplitContainer()
        Me.ListaBin = New System.Windows.Forms.DataGridView()
        Me.Layout_InfoFile_TargetCalibration = New System.Windows.Forms.TableLayoutPanel()
        Me.InfoFile = New System.Windows.Forms.DataGridView()
        Me.TargetCalibrations = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SalvaCRP = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LayoutScelti = New System.Windows.Forms.TableLayoutPanel()
        Me._Testo_1 = New System.Windows.Forms.Label()
        Me.ListaCrp = New System.Windows.Forms.DataGridView()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.DeleteSingleFile = New System.Windows.Forms.ToolStripButton()
        Me.DeleteAllFiles = New System.Windows.Forms.ToolStripButton()
        Me.MoveUp = New System.Windows.Forms.ToolStripButton()
        Me.MoveDown = New System.Windows.Forms.ToolStripButton()
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.FileLayout.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.SplitContainerFile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerFile.Panel1.SuspendLayout()
        Me.SplitContainerFile.Panel2.SuspendLayout()
        Me.SplitContainerFile.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.Layoutdevices.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutPercorso.SuspendLayout()
        CType(Me.Split_AvailableFiles_SelectedFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Split_AvailableFiles_SelectedFiles.Panel1.SuspendLayout()
        Me.Split_AvailableFiles_SelectedFiles.Panel2.SuspendLayout()
        Me.Split_AvailableFiles_SelectedFiles.SuspendLayout()
        CType(Me.ListaBin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Layout_InfoFile_TargetCalibration.SuspendLayout()
        CType(Me.InfoFile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.LayoutScelti.SuspendLayout()
        CType(Me.ListaCrp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridColumn1
        '
        Me.GridColumn1.AutoSizeMode = CType(2, DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode)
        Me.GridColumn1.Name = "Column1"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(4, 5)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.FileLayout)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1093, 682)
        Me.SplitContainer1.SplitterDistance = 656
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 0
        '
        'FileLayout
        '
        Me.FileLayout.BackColor = System.Drawing.SystemColors.ControlLight
        Me.FileLayout.ColumnCount = 1
        Me.FileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FileLayout.Controls.Add(Me.Panel3, 0, 1)
        Me.FileLayout.Controls.Add(Me.SplitContainerFile, 0, 0)
        Me.FileLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileLayout.Location = New System.Drawing.Point(0, 0)
        Me.FileLayout.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.FileLayout.Name = "FileLayout"
        Me.FileLayout.RowCount = 2
        Me.FileLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FileLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 62.0!))
        Me.FileLayout.Size = New System.Drawing.Size(654, 680)
        Me.FileLayout.TabIndex = 0
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Panel3.Controls.Add(Me.AddToList)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(4, 623)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(646, 52)
        Me.Panel3.TabIndex = 1
        '
        'AddToList
        '
        Me.AddToList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddToList.BackColor = System.Drawing.SystemColors.Control
        Me.AddToList.Cursor = System.Windows.Forms.Cursors.Default
        Me.AddToList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AddToList.Location = New System.Drawing.Point(4, 3)
        Me.AddToList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.AddToList.Name = "AddToList"
        Me.AddToList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AddToList.Size = New System.Drawing.Size(636, 45)
        Me.AddToList.TabIndex = 0
        Me.AddToList.Tag = "CMD2"
        Me.AddToList.Text = "add to list"
        Me.AddToList.UseVisualStyleBackColor = False
        '
        'SplitContainerFile
        '
        Me.SplitContainerFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainerFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerFile.Location = New System.Drawing.Point(4, 5)
        Me.SplitContainerFile.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitContainerFile.Name = "SplitContainerFile"
        Me.SplitContainerFile.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerFile.Panel1
        '
        Me.SplitContainerFile.Panel1.Controls.Add(Me.SplitContainer3)
        '
        'SplitContainerFile.Panel2
        '
        Me.SplitContainerFile.Panel2.Controls.Add(Me.Split_AvailableFiles_SelectedFiles)
        Me.SplitContainerFile.Size = New System.Drawing.Size(646, 608)
        Me.SplitContainerFile.SplitterDistance = 291
        Me.SplitContainerFile.SplitterWidth = 6
        Me.SplitContainerFile.TabIndex = 0
        '
        'SplitContainer3
        '
        Me.SplitContainer3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.Layoutdevices)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.LayoutPercorso)
        Me.SplitContainer3.Size = New System.Drawing.Size(646, 291)
        Me.SplitContainer3.SplitterDistance = 134
        Me.SplitContainer3.SplitterWidth = 6
        Me.SplitContainer3.TabIndex = 0
        '
        'Layoutdevices
        '
        Me.Layoutdevices.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Layoutdevices.ColumnCount = 1
        Me.Layoutdevices.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Layoutdevices.Controls.Add(Me._Testo_0, 0, 0)
        Me.Layoutdevices.Controls.Add(Me.ListaDevice, 0, 1)
        Me.Layoutdevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Layoutdevices.Location = New System.Drawing.Point(0, 0)
        Me.Layoutdevices.Name = "Layoutdevices"
        Me.Layoutdevices.RowCount = 2
        Me.Layoutdevices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.Layoutdevices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Layoutdevices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.Layoutdevices.Size = New System.Drawing.Size(644, 132)
        Me.Layoutdevices.TabIndex = 0
        '
        '_Testo_0
        '
        Me._Testo_0.AutoSize = True
        Me._Testo_0.BackColor = System.Drawing.Color.Transparent
        Me._Testo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_0.Location = New System.Drawing.Point(4, 0)
        Me._Testo_0.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_0.Name = "_Testo_0"
        Me._Testo_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_0.Size = New System.Drawing.Size(41, 13)
        Me._Testo_0.TabIndex = 0
        Me._Testo_0.Tag = "TEXT0"
        Me._Testo_0.Text = "TEXT0"
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeColumns = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle6
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDevice.ImageList = Nothing
        Me.ListaDevice.Location = New System.Drawing.Point(4, 36)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaDevice.MultiSelect = False
        Me.ListaDevice.Name = "ListaDevice"
        Me.ListaDevice.ReadOnly = True
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.RowHeadersWidth = 62
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(636, 91)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 1
        '
        'LayoutPercorso
        '
        Me.LayoutPercorso.ColumnCount = 1
        Me.LayoutPercorso.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.Controls.Add(Me.InfoLabel, 0, 2)
        Me.LayoutPercorso.Controls.Add(Me.TreeDirectoryControl, 0, 1)
        Me.LayoutPercorso.Controls.Add(Me.indirizzo, 0, 0)
        Me.LayoutPercorso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutPercorso.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPercorso.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.LayoutPercorso.Name = "LayoutPercorso"
        Me.LayoutPercorso.RowCount = 3
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.LayoutPercorso.Size = New System.Drawing.Size(644, 149)
        Me.LayoutPercorso.TabIndex = 1
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.Info
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoLabel.Location = New System.Drawing.Point(4, 111)
        Me.InfoLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(636, 38)
        Me.InfoLabel.TabIndex = 5
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TreeDirectoryControl
        '
        Me.TreeDirectoryControl.BackColor = System.Drawing.Color.White
        Me.TreeDirectoryControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDirectoryControl.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.TreeDirectoryControl.ForeColor = System.Drawing.Color.Black
        Me.TreeDirectoryControl.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.TreeDirectoryControl.Location = New System.Drawing.Point(4, 43)
        Me.TreeDirectoryControl.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TreeDirectoryControl.Name = "TreeDirectoryControl"
        '
        '
        '
        Me.TreeDirectoryControl.PrimaryGrid.AllowEdit = False
        Me.TreeDirectoryControl.PrimaryGrid.AllowNullCellMerge = False
        Me.TreeDirectoryControl.PrimaryGrid.ColumnHeader.Visible = False
        Me.TreeDirectoryControl.PrimaryGrid.Columns.Add(Me.GridColumn1)
        Me.TreeDirectoryControl.PrimaryGrid.EnableSelectionBuffering = False
        Me.TreeDirectoryControl.PrimaryGrid.EnterKeySelectsNextRow = False
        Me.TreeDirectoryControl.PrimaryGrid.InitialSelection = CType(0, DevComponents.DotNetBar.SuperGrid.RelativeSelection)
        Me.TreeDirectoryControl.PrimaryGrid.MultiSelect = False
        Me.TreeDirectoryControl.PrimaryGrid.ReadOnly = True
        Me.TreeDirectoryControl.PrimaryGrid.RowDoubleClickBehavior = CType(1, DevComponents.DotNetBar.SuperGrid.RowDoubleClickBehavior)
        Me.TreeDirectoryControl.PrimaryGrid.RowDragBehavior = CType(0, DevComponents.DotNetBar.SuperGrid.RowDragBehavior)
        Me.TreeDirectoryControl.PrimaryGrid.ShowColumnHeader = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowRowHeaders = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeButtons = True
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeLines = True
        Me.TreeDirectoryControl.PrimaryGrid.UseAlternateColumnStyle = True
        Me.TreeDirectoryControl.Size = New System.Drawing.Size(636, 63)
        Me.TreeDirectoryControl.TabIndex = 1
        Me.TreeDirectoryControl.TabSelection = CType(2, DevComponents.DotNetBar.SuperGrid.TabSelection)
        '
        'indirizzo
        '
        Me.indirizzo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.indirizzo.Location = New System.Drawing.Point(4, 5)
        Me.indirizzo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.indirizzo.Name = "indirizzo"
        Me.indirizzo.Size = New System.Drawing.Size(636, 21)
        Me.indirizzo.TabIndex = 0
        '
        'Split_AvailableFiles_SelectedFiles
        '
        Me.Split_AvailableFiles_SelectedFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Split_AvailableFiles_SelectedFiles.Location = New System.Drawing.Point(0, 0)
        Me.Split_AvailableFiles_SelectedFiles.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Split_AvailableFiles_SelectedFiles.Name = "Split_AvailableFiles_SelectedFiles"
        Me.Split_AvailableFiles_SelectedFiles.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Split_AvailableFiles_SelectedFiles.Panel1
        '
        Me.Split_AvailableFiles_SelectedFiles.Panel1.Controls.Add(Me.ListaBin)
        '
        'Split_AvailableFiles_SelectedFiles.Panel2
        '
        Me.Split_AvailableFiles_SelectedFiles.Panel2.Controls.Add(Me.Layout_InfoFile_TargetCalibration)
        Me.Split_AvailableFiles_SelectedFiles.Size = New System.Drawing.Size(644, 309)
        Me.Split_AvailableFiles_SelectedFiles.SplitterDistance = 156
        Me.Split_AvailableFiles_SelectedFiles.SplitterWidth = 6
        Me.Split_AvailableFiles_SelectedFiles.TabIndex = 0
        '
        'ListaBin
        '
        Me.ListaBin.AllowUserToAddRows = False
        Me.ListaBin.AllowUserToDeleteRows = False
        Me.ListaBin.AllowUserToResizeRows = False
        Me.ListaBin.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaBin.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaBin.BackgroundColor = System.Drawing.Color.White
        Me.ListaBin.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaBin.Location = New System.Drawing.Point(0, 0)
        Me.ListaBin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaBin.MultiSelect = False
        Me.ListaBin.Name = "ListaBin"
        Me.ListaBin.ReadOnly = True
        Me.ListaBin.RowHeadersVisible = False
        Me.ListaBin.RowHeadersWidth = 62
        Me.ListaBin.RowTemplate.Height = 24
        Me.ListaBin.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaBin.Size = New System.Drawing.Size(644, 156)
        Me.ListaBin.StandardTab = True
        Me.ListaBin.TabIndex = 0
        Me.ListaBin.Tag = "MI_HDPCRP"
        '
        'Layout_InfoFile_TargetCalibration
        '
        Me.Layout_InfoFile_TargetCalibration.ColumnCount = 1
        Me.Layout_InfoFile_TargetCalibration.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Layout_InfoFile_TargetCalibration.Controls.Add(Me.InfoFile, 0, 0)
        Me.Layout_InfoFile_TargetCalibration.Controls.Add(Me.TargetCalibrations, 0, 1)
        Me.Layout_InfoFile_TargetCalibration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Layout_InfoFile_TargetCalibration.Location = New System.Drawing.Point(0, 0)
        Me.Layout_InfoFile_TargetCalibration.Margin = New System.Windows.Forms.Padding(0)
        Me.Layout_InfoFile_TargetCalibration.Name = "Layout_InfoFile_TargetCalibration"
        Me.Layout_InfoFile_TargetCalibration.RowCount = 2
        Me.Layout_InfoFile_TargetCalibration.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Layout_InfoFile_TargetCalibration.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.Layout_InfoFile_TargetCalibration.Size = New System.Drawing.Size(644, 147)
        Me.Layout_InfoFile_TargetCalibration.TabIndex = 1
        '
        'InfoFile
        '
        Me.InfoFile.AllowUserToAddRows = False
        Me.InfoFile.AllowUserToDeleteRows = False
        Me.InfoFile.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.InfoFile.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.InfoFile.BackgroundColor = System.Drawing.Color.White
        Me.InfoFile.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.InfoFile.ColumnHeadersVisible = False
        Me.InfoFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoFile.Location = New System.Drawing.Point(0, 0)
        Me.InfoFile.Margin = New System.Windows.Forms.Padding(0)
        Me.InfoFile.Name = "InfoFile"
        Me.InfoFile.ReadOnly = True
        Me.InfoFile.RowHeadersVisible = False
        Me.InfoFile.RowHeadersWidth = 62
        Me.InfoFile.RowTemplate.Height = 24
        Me.InfoFile.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.InfoFile.Size = New System.Drawing.Size(644, 109)
        Me.InfoFile.StandardTab = True
        Me.InfoFile.TabIndex = 0
        '
        'TargetCalibrations
        '
        Me.TargetCalibrations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TargetCalibrations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetCalibrations.FormattingEnabled = True
        Me.TargetCalibrations.Location = New System.Drawing.Point(4, 114)
        Me.TargetCalibrations.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TargetCalibrations.Name = "TargetCalibrations"
        Me.TargetCalibrations.Size = New System.Drawing.Size(636, 21)
        Me.TargetCalibrations.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 62.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(429, 680)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SalvaCRP)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(4, 623)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(421, 48)
        Me.Panel1.TabIndex = 1
        '
        'SalvaCRP
        '
        Me.SalvaCRP.BackColor = System.Drawing.SystemColors.Control
        Me.SalvaCRP.Cursor = System.Windows.Forms.Cursors.Default
        Me.SalvaCRP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SalvaCRP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SalvaCRP.Location = New System.Drawing.Point(0, 3)
        Me.SalvaCRP.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.SalvaCRP.Name = "SalvaCRP"
        Me.SalvaCRP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SalvaCRP.Size = New System.Drawing.Size(421, 45)
        Me.SalvaCRP.TabIndex = 0
        Me.SalvaCRP.Tag = "CMD0"
        Me.SalvaCRP.Text = "save crp"
        Me.SalvaCRP.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LayoutScelti)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(4, 5)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(421, 608)
        Me.Panel2.TabIndex = 0
        '
        'LayoutScelti
        '
        Me.LayoutScelti.ColumnCount = 1
        Me.LayoutScelti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutScelti.Controls.Add(Me._Testo_1, 0, 0)
        Me.LayoutScelti.Controls.Add(Me.ListaCrp, 0, 2)
        Me.LayoutScelti.Controls.Add(Me.ToolStrip1, 0, 1)
        Me.LayoutScelti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutScelti.Location = New System.Drawing.Point(0, 0)
        Me.LayoutScelti.Name = "LayoutScelti"
        Me.LayoutScelti.RowCount = 3
        Me.LayoutScelti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.LayoutScelti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.LayoutScelti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutScelti.Size = New System.Drawing.Size(421, 608)
        Me.LayoutScelti.TabIndex = 2
        '
        '_Testo_1
        '
        Me._Testo_1.AutoSize = True
        Me._Testo_1.BackColor = System.Drawing.Color.Transparent
        Me._Testo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_1.Location = New System.Drawing.Point(4, 0)
        Me._Testo_1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_1.Name = "_Testo_1"
        Me._Testo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_1.Size = New System.Drawing.Size(41, 13)
        Me._Testo_1.TabIndex = 0
        Me._Testo_1.Tag = "TEXT1"
        Me._Testo_1.Text = "TEXT1"
        '
        'ListaCrp
        '
        Me.ListaCrp.AllowUserToAddRows = False
        Me.ListaCrp.AllowUserToDeleteRows = False
        Me.ListaCrp.AllowUserToResizeRows = False
        Me.ListaCrp.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaCrp.BackgroundColor = System.Drawing.Color.White
        Me.ListaCrp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaCrp.ColumnHeadersVisible = False
        Me.ListaCrp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaCrp.Location = New System.Drawing.Point(4, 76)
        Me.ListaCrp.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaCrp.Name = "ListaCrp"
        Me.ListaCrp.ReadOnly = True
        Me.ListaCrp.RowHeadersVisible = False
        Me.ListaCrp.RowHeadersWidth = 62
        Me.ListaCrp.RowTemplate.Height = 24
        Me.ListaCrp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaCrp.Size = New System.Drawing.Size(413, 527)
        Me.ListaCrp.StandardTab = True
        Me.ListaCrp.TabIndex = 1
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteSingleFile, Me.DeleteAllFiles, Me.MoveUp, Me.MoveDown})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 31)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ToolStrip1.Size = New System.Drawing.Size(421, 31)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'DeleteSingleFile
        '
        Me.DeleteSingleFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DeleteSingleFile.Image = CType(resources.GetObject("DeleteSingleFile.Image"), System.Drawing.Image)
        Me.DeleteSingleFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteSingleFile.Name = "DeleteSingleFile"
        Me.DeleteSingleFile.Size = New System.Drawing.Size(109, 28)
        Me.DeleteSingleFile.Tag = "CMDDELETEFILE"
        Me.DeleteSingleFile.Text = "Delete selected file"
        '
        'DeleteAllFiles
        '
        Me.DeleteAllFiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DeleteAllFiles.Image = CType(resources.GetObject("DeleteAllFiles.Image"), System.Drawing.Image)
        Me.DeleteAllFiles.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteAllFiles.Name = "DeleteAllFiles"
        Me.DeleteAllFiles.Size = New System.Drawing.Size(83, 28)
        Me.DeleteAllFiles.Tag = "CMDDELETEALLFILES"
        Me.DeleteAllFiles.Text = "Delete all files"
        '
        'MoveUp
        '
        Me.MoveUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MoveUp.Image = Global.My.Resources.Resources.arrowup
        Me.MoveUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoveUp.Name = "MoveUp"
        Me.MoveUp.Size = New System.Drawing.Size(28, 28)
        Me.MoveUp.Tag = "CMDMOVEUP"
        Me.MoveUp.Text = "MoveUp"
        '
        'MoveDown
        '
        Me.MoveDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MoveDown.Image = Global.My.Resources.Resources.arrowdown
        Me.MoveDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoveDown.Name = "MoveDown"
        Me.MoveDown.Size = New System.Drawing.Size(28, 28)
        Me.MoveDown.Tag = "CMDMOVEDOWN"
        Me.MoveDown.Text = "MoveDown"
        '
        'MyTimer
        '
        Me.MyTimer.Enabled = True
        Me.MyTimer.Interval = 2500
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 692.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(1101, 692)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'FrmCRPManager
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.TableLayoutPanel3)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "FrmCRPManager"
        Me.Size = New System.Drawing.Size(1101, 692)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.FileLayout.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.SplitContainerFile.Panel1.ResumeLayout(False)
        Me.SplitContainerFile.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerFile.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.Layoutdevices.ResumeLayout(False)
        Me.Layoutdevices.PerformLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutPercorso.ResumeLayout(False)
        Me.LayoutPercorso.PerformLayout()
        Me.Split_AvailableFiles_SelectedFiles.Panel1.ResumeLayout(False)
        Me.Split_AvailableFiles_SelectedFiles.Panel2.ResumeLayout(False)
        CType(Me.Split_AvailableFiles_SelectedFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Split_AvailableFiles_SelectedFiles.ResumeLayout(False)
        CType(Me.ListaBin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Layout_InfoFile_TargetCalibration.ResumeLayout(False)
        CType(Me.InfoFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.LayoutScelti.ResumeLayout(False)
        Me.LayoutScelti.PerformLayout()
        CType(Me.ListaCrp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents FileLayout As TableLayoutPanel
    Friend WithEvents Panel3 As Panel
    Public WithEvents AddToList As Button
    Friend WithEvents SplitContainerFile As SplitContainer
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Public WithEvents _Testo_0 As Label
    Friend WithEvents Split_AvailableFiles_SelectedFiles As SplitContainer
    Friend WithEvents ListaBin As DataGridView
    Friend WithEvents InfoFile As DataGridView
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Public WithEvents SalvaCRP As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ListaCrp As DataGridView
    Public WithEvents _Testo_1 As Label
    Friend WithEvents MyTimer As Timer
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents Layoutdevices As TableLayoutPanel
    Friend WithEvents LayoutScelti As TableLayoutPanel
    Friend WithEvents Layout_InfoFile_TargetCalibration As TableLayoutPanel
    Friend WithEvents TargetCalibrations As ComboBox
    Friend WithEvents LayoutPercorso As TableLayoutPanel
    Friend WithEvents indirizzo As ComboBox
    Friend WithEvents TreeDirectoryControl As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents InfoLabel As Label
    Friend WithEvents GridColumn1 As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents DeleteSingleFile As ToolStripButton
    Friend WithEvents DeleteAllFiles As ToolStripButton
    Friend WithEvents MoveUp As ToolStripButton
    Friend WithEvents MoveDown As ToolStripButton
End Class
End Namespace
