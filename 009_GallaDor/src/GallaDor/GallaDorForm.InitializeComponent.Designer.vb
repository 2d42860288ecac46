Namespace GallaDor
Partial Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GallaDorForm))
        Me.IDtb = New System.Windows.Forms.GroupBox()
        Me.TLP = New System.Windows.Forms.TableLayoutPanel()
        Me.nomelab = New System.Windows.Forms.Label()
        Me.MainSplit = New System.Windows.Forms.SplitContainer()
        Me.LIstaTabelle = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.TableName = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.Exists = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.RowCount = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.Schema = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.Content = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.MyDataGrid = New System.Windows.Forms.DataGridView()
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.databasemenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportFromDDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChangeParolaMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Export = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToDDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDevice4_11ToDevice4_10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDevice4_12ToDevice4_11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDevice4_12ToDevice4_10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToSymbolDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseDatabaseMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FieldsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbMainMenuAddFieldMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbMainMenuRenameFieldMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbMainMenuRemoveFieldMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecordMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbMainMenuAddRecordMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbMainMenuRemoveRecord = New System.Windows.Forms.ToolStripMenuItem()
        Me.TablesMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddTableMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbRenameTableMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbRemoveTableMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnSizeAdjust = New System.Windows.Forms.ToolStripMenuItem()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Search = New System.Windows.Forms.ToolStripButton()
        Me.RICERCATO_Testo = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.popmenuTableList = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ClonePOP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbRenameTablePOP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbRemoveTablePOP = New System.Windows.Forms.ToolStripMenuItem()
        Me.popmenuGrid = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ELVENOXdbPOPCloneTableSize = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbPOPCloneTableSize_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.ELVENOXdbPOPCloneSelectedArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbPOPSortBySelectedAreaColumns = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbPOPSelectedArea_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.ELVENOXdbPOPRemoveRecord = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbPOPRemoveRecord_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.ELVENOXdbPOPRenameField = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbPOPRemoveField = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELVENOXdbPOPResizeTextField = New System.Windows.Forms.ToolStripMenuItem()
        Me.IDtb.SuspendLayout()
        Me.TLP.SuspendLayout()
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplit.Panel1.SuspendLayout()
        Me.MainSplit.Panel2.SuspendLayout()
        Me.MainSplit.SuspendLayout()
        CType(Me.MyDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainLayout.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.popmenuTableList.SuspendLayout()
        Me.popmenuGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'IDtb
        '
        Me.IDtb.BackColor = System.Drawing.SystemColors.Control
        Me.IDtb.Controls.Add(Me.TLP)
        Me.IDtb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IDtb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.IDtb.Location = New System.Drawing.Point(4, 45)
        Me.IDtb.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.IDtb.Name = "IDtb"
        Me.IDtb.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.IDtb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.IDtb.Size = New System.Drawing.Size(1042, 556)
        Me.IDtb.TabIndex = 8
        Me.IDtb.TabStop = False
        '
        'TLP
        '
        Me.TLP.BackColor = System.Drawing.SystemColors.Control
        Me.TLP.ColumnCount = 1
        Me.TLP.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLP.Controls.Add(Me.nomelab, 0, 0)
        Me.TLP.Controls.Add(Me.MainSplit, 0, 1)
        Me.TLP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLP.Location = New System.Drawing.Point(4, 24)
        Me.TLP.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TLP.Name = "TLP"
        Me.TLP.RowCount = 2
        Me.TLP.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 62.0!))
        Me.TLP.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 154.0!))
        Me.TLP.Size = New System.Drawing.Size(1034, 527)
        Me.TLP.TabIndex = 12
        '
        'nomelab
        '
        Me.nomelab.BackColor = System.Drawing.SystemColors.Control
        Me.nomelab.Cursor = System.Windows.Forms.Cursors.Default
        Me.nomelab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nomelab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.nomelab.Location = New System.Drawing.Point(4, 0)
        Me.nomelab.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.nomelab.Name = "nomelab"
        Me.nomelab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.nomelab.Size = New System.Drawing.Size(1026, 62)
        Me.nomelab.TabIndex = 11
        Me.nomelab.Visible = False
        '
        'MainSplit
        '
        Me.MainSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplit.Location = New System.Drawing.Point(4, 67)
        Me.MainSplit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MainSplit.Name = "MainSplit"
        Me.MainSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplit.Panel1
        '
        Me.MainSplit.Panel1.Controls.Add(Me.LIstaTabelle)
        Me.MainSplit.Panel1MinSize = ventolino_base
        '
        'MainSplit.Panel2
        '
        Me.MainSplit.Panel2.Controls.Add(Me.MyDataGrid)
        Me.MainSplit.Panel2MinSize = ventolino_base
        Me.MainSplit.Size = New System.Drawing.Size(1026, 455)
        Me.MainSplit.SplitterDistance = 108
        Me.MainSplit.SplitterWidth = 6
        Me.MainSplit.TabIndex = 14
        '
        'LIstaTabelle
        '
        Me.LIstaTabelle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIstaTabelle.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.LIstaTabelle.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"
        Me.LIstaTabelle.Location = New System.Drawing.Point(0, 0)
        Me.LIstaTabelle.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.LIstaTabelle.Name = "LIstaTabelle"
        '
        '
        '
        Me.LIstaTabelle.PrimaryGrid.AllowEdit = False
        Me.LIstaTabelle.PrimaryGrid.AllowNullCellMerge = False
        Me.LIstaTabelle.PrimaryGrid.AutoGenerateColumns = False
        Me.LIstaTabelle.PrimaryGrid.AutoHideDeletedRows = False
        Me.LIstaTabelle.PrimaryGrid.Columns.Add(Me.TableName)
        Me.LIstaTabelle.PrimaryGrid.Columns.Add(Me.Exists)
        Me.LIstaTabelle.PrimaryGrid.Columns.Add(Me.RowCount)
        Me.LIstaTabelle.PrimaryGrid.Columns.Add(Me.Schema)
        Me.LIstaTabelle.PrimaryGrid.Columns.Add(Me.Content)
        Me.LIstaTabelle.PrimaryGrid.MultiSelect = False
        Me.LIstaTabelle.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.Row
        Me.LIstaTabelle.Size = New System.Drawing.Size(1026, 108)
        Me.LIstaTabelle.TabIndex = 0
        Me.LIstaTabelle.Visible = False
        '
        'TableName
        '
        Me.TableName.AllowEdit = False
        Me.TableName.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCellsExceptHeader
        Me.TableName.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
        Me.TableName.HeaderText = "Name"
        Me.TableName.Name = "TableName"
        Me.TableName.SortIndicator = DevComponents.DotNetBar.SuperGrid.SortIndicator.None
        '
        'Exists
        '
        Me.Exists.AllowEdit = False
        Me.Exists.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Me.Exists.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
        Me.Exists.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.Exists.HeaderText = "Exists"
        Me.Exists.Name = "Exists"
        Me.Exists.SortIndicator = DevComponents.DotNetBar.SuperGrid.SortIndicator.None
        '
        'RowCount
        '
        Me.RowCount.AllowEdit = False
        Me.RowCount.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Me.RowCount.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
        Me.RowCount.HeaderText = "Row count"
        Me.RowCount.Name = "RowCount"
        Me.RowCount.SortIndicator = DevComponents.DotNetBar.SuperGrid.SortIndicator.None
        '
        'Schema
        '
        Me.Schema.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Me.Schema.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
        Me.Schema.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.Schema.HeaderText = "Schema comparison"
        Me.Schema.Name = "Schema"
        Me.Schema.SortIndicator = DevComponents.DotNetBar.SuperGrid.SortIndicator.None
        '
        'Content
        '
        Me.Content.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Me.Content.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None
        Me.Content.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.Content.HeaderText = "Content comparison"
        Me.Content.Name = "Content"
        Me.Content.SortIndicator = DevComponents.DotNetBar.SuperGrid.SortIndicator.None
        '
        'MyDataGrid
        '
        Me.MyDataGrid.AllowUserToAddRows = False
        Me.MyDataGrid.AllowUserToDeleteRows = False
        Me.MyDataGrid.AllowUserToOrderColumns = True
        Me.MyDataGrid.AllowUserToResizeRows = False
        Me.MyDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MyDataGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.MyDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyDataGrid.GridColor = System.Drawing.Color.FromArgb(208, 215, 229)
        Me.MyDataGrid.Location = New System.Drawing.Point(0, 0)
        Me.MyDataGrid.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MyDataGrid.Name = "MyDataGrid"
        Me.MyDataGrid.RowHeadersWidth = 62
        Me.MyDataGrid.Size = New System.Drawing.Size(1026, 341)
        Me.MyDataGrid.TabIndex = 13
        Me.MyDataGrid.Visible = False
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.IDtb, 0, 1)
        Me.MainLayout.Controls.Add(Me.ToolStrip1, 0, 0)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Size = New System.Drawing.Size(1050, 606)
        Me.MainLayout.TabIndex = 9
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.databasemenu, Me.EditMenu, Me.FieldsMenu, Me.RecordMenu, Me.TablesMenu, Me.ColumnSizeAdjust, Me.cerca, Me.ToolStripSeparator1, Me.Search, Me.RICERCATO_Testo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(1050, 34)
        Me.ToolStrip1.TabIndex = 9
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'databasemenu
        '
        Me.databasemenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenDatabase, Me.ToolStripMenuItem1, Me.ToolStripSeparator3, Me.ChangeParolaMenuItem, Me.ToolStripSeparator4, Me.SaveMenu, Me.SaveAsMenu, Me.Export, Me.ToolStripSeparator5, Me.CloseDatabaseMenu})
        Me.databasemenu.Name = "databasemenu"
        Me.databasemenu.Size = New System.Drawing.Size(102, 34)
        Me.databasemenu.Text = "Database"
        '
        'OpenDatabase
        '
        Me.OpenDatabase.Name = "OpenDatabase"
        Me.OpenDatabase.Size = New System.Drawing.Size(270, 34)
        Me.OpenDatabase.Text = "Open"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportFromDDB})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(270, 34)
        Me.ToolStripMenuItem1.Text = "Import"
        Me.ToolStripMenuItem1.Visible = False
        '
        'ImportFromDDB
        '
        Me.ImportFromDDB.Name = "ImportFromDDB"
        Me.ImportFromDDB.Size = New System.Drawing.Size(254, 34)
        Me.ImportFromDDB.Text = "Import from DDB"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(267, 6)
        '
        'ChangeParolaMenuItem
        '
        Me.ChangeParolaMenuItem.Enabled = False
        Me.ChangeParolaMenuItem.Name = "ChangeParolaMenuItem"
        Me.ChangeParolaMenuItem.Size = New System.Drawing.Size(270, 34)
        Me.ChangeParolaMenuItem.Text = "Change Password"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(267, 6)
        '
        'SaveMenu
        '
        Me.SaveMenu.Enabled = False
        Me.SaveMenu.Name = "SaveMenu"
        Me.SaveMenu.Size = New System.Drawing.Size(270, 34)
        Me.SaveMenu.Text = "Save"
        '
        'SaveAsMenu
        '
        Me.SaveAsMenu.Enabled = False
        Me.SaveAsMenu.Name = "SaveAsMenu"
        Me.SaveAsMenu.Size = New System.Drawing.Size(270, 34)
        Me.SaveAsMenu.Text = "Save As"
        '
        'Export
        '
        Me.Export.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportToDDB, Me.ExportDevice4_11ToDevice4_10, Me.ExportDevice4_12ToDevice4_11, Me.ExportDevice4_12ToDevice4_10, Me.ExportToSymbolDatabaseToolStripMenuItem})
        Me.Export.Enabled = False
        Me.Export.Name = "Export"
        Me.Export.Size = New System.Drawing.Size(270, 34)
        Me.Export.Text = "Export"
        Me.Export.Visible = False
        '
        'ExportToDDB
        '
        Me.ExportToDDB.Name = "ExportToDDB"
        Me.ExportToDDB.Size = New System.Drawing.Size(568, 34)
        Me.ExportToDDB.Text = "Export to DDB"
        Me.ExportToDDB.Visible = False
        '
        'ExportDevice4_11ToDevice4_10
        '
        Me.ExportDevice4_11ToDevice4_10.Name = "ExportDevice4_11ToDevice4_10"
        Me.ExportDevice4_11ToDevice4_10.Size = New System.Drawing.Size(568, 34)
        Me.ExportDevice4_11ToDevice4_10.Text = "Export device from version 4.11.* to version 4.10.999.999"
        Me.ExportDevice4_11ToDevice4_10.Visible = False
        '
        'ExportDevice4_12ToDevice4_11
        '
        Me.ExportDevice4_12ToDevice4_11.Name = "ExportDevice4_12ToDevice4_11"
        Me.ExportDevice4_12ToDevice4_11.Size = New System.Drawing.Size(568, 34)
        Me.ExportDevice4_12ToDevice4_11.Text = "Export device from version 4.12.* to version 4.11.999.999"
        '
        'ExportDevice4_12ToDevice4_10
        '
        Me.ExportDevice4_12ToDevice4_10.Name = "ExportDevice4_12ToDevice4_10"
        Me.ExportDevice4_12ToDevice4_10.Size = New System.Drawing.Size(568, 34)
        Me.ExportDevice4_12ToDevice4_10.Text = "Export device from version 4.12.* to version 4.10.999.999"
        '
        'ExportToSymbolDatabaseToolStripMenuItem
        '
        Me.ExportToSymbolDatabaseToolStripMenuItem.Name = "ExportToSymbolDatabaseToolStripMenuItem"
        Me.ExportToSymbolDatabaseToolStripMenuItem.Size = New System.Drawing.Size(568, 34)
        Me.ExportToSymbolDatabaseToolStripMenuItem.Text = "Export to Symbol Database"
        Me.ExportToSymbolDatabaseToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(267, 6)
        '
        'CloseDatabaseMenu
        '
        Me.CloseDatabaseMenu.Enabled = False
        Me.CloseDatabaseMenu.Name = "CloseDatabaseMenu"
        Me.CloseDatabaseMenu.Size = New System.Drawing.Size(270, 34)
        Me.CloseDatabaseMenu.Text = "Close"
        '
        'EditMenu
        '
        Me.EditMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem})
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Size = New System.Drawing.Size(58, 34)
        Me.EditMenu.Text = "Edit"
        Me.EditMenu.Visible = False
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(158, 34)
        Me.UndoToolStripMenuItem.Text = "Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(158, 34)
        Me.RedoToolStripMenuItem.Text = "Redo"
        '
        'FieldsMenu
        '
        Me.FieldsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ELVENOXdbMainMenuAddFieldMenu, Me.ELVENOXdbMainMenuRenameFieldMenu, Me.ELVENOXdbMainMenuRemoveFieldMenu})
        Me.FieldsMenu.Enabled = False
        Me.FieldsMenu.Name = "FieldsMenu"
        Me.FieldsMenu.Size = New System.Drawing.Size(73, 34)
        Me.FieldsMenu.Text = "Fields"
        '
        'ELVENOXdbMainMenuAddFieldMenu
        '
        Me.ELVENOXdbMainMenuAddFieldMenu.Name = "ELVENOXdbMainMenuAddFieldMenu"
        Me.ELVENOXdbMainMenuAddFieldMenu.Size = New System.Drawing.Size(319, 34)
        Me.ELVENOXdbMainMenuAddFieldMenu.Text = "Add field"
        '
        'ELVENOXdbMainMenuRenameFieldMenu
        '
        Me.ELVENOXdbMainMenuRenameFieldMenu.Name = "ELVENOXdbMainMenuRenameFieldMenu"
        Me.ELVENOXdbMainMenuRenameFieldMenu.Size = New System.Drawing.Size(319, 34)
        Me.ELVENOXdbMainMenuRenameFieldMenu.Text = "Rename current cell's field"
        Me.ELVENOXdbMainMenuRenameFieldMenu.Visible = False
        '
        'ELVENOXdbMainMenuRemoveFieldMenu
        '
        Me.ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
        Me.ELVENOXdbMainMenuRemoveFieldMenu.Name = "ELVENOXdbMainMenuRemoveFieldMenu"
        Me.ELVENOXdbMainMenuRemoveFieldMenu.Size = New System.Drawing.Size(319, 34)
        Me.ELVENOXdbMainMenuRemoveFieldMenu.Text = "Remove current cell's field"
        Me.ELVENOXdbMainMenuRemoveFieldMenu.Visible = False
        '
        'RecordMenu
        '
        Me.RecordMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ELVENOXdbMainMenuAddRecordMenu, Me.ELVENOXdbMainMenuRemoveRecord})
        Me.RecordMenu.Enabled = False
        Me.RecordMenu.Name = "RecordMenu"
        Me.RecordMenu.Size = New System.Drawing.Size(91, 34)
        Me.RecordMenu.Text = "Records"
        '
        'ELVENOXdbMainMenuAddRecordMenu
        '
        Me.ELVENOXdbMainMenuAddRecordMenu.Enabled = False
        Me.ELVENOXdbMainMenuAddRecordMenu.Name = "ELVENOXdbMainMenuAddRecordMenu"
        Me.ELVENOXdbMainMenuAddRecordMenu.Size = New System.Drawing.Size(321, 34)
        Me.ELVENOXdbMainMenuAddRecordMenu.Text = "Add record(s)"
        '
        'ELVENOXdbMainMenuRemoveRecord
        '
        Me.ELVENOXdbMainMenuRemoveRecord.Enabled = False
        Me.ELVENOXdbMainMenuRemoveRecord.Name = "ELVENOXdbMainMenuRemoveRecord"
        Me.ELVENOXdbMainMenuRemoveRecord.Size = New System.Drawing.Size(321, 34)
        Me.ELVENOXdbMainMenuRemoveRecord.Text = "Remove selected record(s)"
        '
        'TablesMenu
        '
        Me.TablesMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddTableMenu, Me.ELVENOXdbRenameTableMenu, Me.ELVENOXdbRemoveTableMenu})
        Me.TablesMenu.Enabled = False
        Me.TablesMenu.Name = "TablesMenu"
        Me.TablesMenu.Size = New System.Drawing.Size(76, 34)
        Me.TablesMenu.Text = "Tables"
        '
        'AddTableMenu
        '
        Me.AddTableMenu.Name = "AddTableMenu"
        Me.AddTableMenu.Size = New System.Drawing.Size(223, 34)
        Me.AddTableMenu.Text = "Add table"
        '
        'ELVENOXdbRenameTableMenu
        '
        Me.ELVENOXdbRenameTableMenu.Name = "ELVENOXdbRenameTableMenu"
        Me.ELVENOXdbRenameTableMenu.Size = New System.Drawing.Size(223, 34)
        Me.ELVENOXdbRenameTableMenu.Text = "Rename table"
        '
        'ELVENOXdbRemoveTableMenu
        '
        Me.ELVENOXdbRemoveTableMenu.Enabled = False
        Me.ELVENOXdbRemoveTableMenu.Name = "ELVENOXdbRemoveTableMenu"
        Me.ELVENOXdbRemoveTableMenu.Size = New System.Drawing.Size(223, 34)
        Me.ELVENOXdbRemoveTableMenu.Text = "Remove Table"
        '
        'ColumnSizeAdjust
        '
        Me.ColumnSizeAdjust.Enabled = False
        Me.ColumnSizeAdjust.Name = "ColumnSizeAdjust"
        Me.ColumnSizeAdjust.Size = New System.Drawing.Size(218, 34)
        Me.ColumnSizeAdjust.Text = "Column size adjustment"
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(0, 29)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 34)
        '
        'Search
        '
        Me.Search.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Search.Image = CType(resources.GetObject("Search.Image"), System.Drawing.Image)
        Me.Search.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Search.Name = "Search"
        Me.Search.Size = New System.Drawing.Size(68, 29)
        Me.Search.Text = "Search"
        '
        'RICERCATO_Testo
        '
        Me.RICERCATO_Testo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Testo.Name = "RICERCATO_Testo"
        Me.RICERCATO_Testo.Size = New System.Drawing.Size(200, 34)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(152, 22)
        '
        'popmenuTableList
        '
        Me.popmenuTableList.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.popmenuTableList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClonePOP, Me.ELVENOXdbRenameTablePOP, Me.ELVENOXdbRemoveTablePOP})
        Me.popmenuTableList.Name = "ELVENOXdbRemoveTablePOP"
        Me.popmenuTableList.Size = New System.Drawing.Size(193, 100)
        '
        'ClonePOP
        '
        Me.ClonePOP.Name = "ClonePOP"
        Me.ClonePOP.Size = New System.Drawing.Size(192, 32)
        Me.ClonePOP.Text = "Clone table"
        '
        'ELVENOXdbRenameTablePOP
        '
        Me.ELVENOXdbRenameTablePOP.Name = "ELVENOXdbRenameTablePOP"
        Me.ELVENOXdbRenameTablePOP.Size = New System.Drawing.Size(192, 32)
        Me.ELVENOXdbRenameTablePOP.Text = "Rename table"
        '
        'ELVENOXdbRemoveTablePOP
        '
        Me.ELVENOXdbRemoveTablePOP.Name = "ELVENOXdbRemoveTablePOP"
        Me.ELVENOXdbRemoveTablePOP.Size = New System.Drawing.Size(192, 32)
        Me.ELVENOXdbRemoveTablePOP.Text = "Remove table"
        '
        'popmenuGrid
        '
        Me.popmenuGrid.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.popmenuGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ELVENOXdbPOPCloneTableSize, Me.ELVENOXdbPOPCloneTableSize_Separator, Me.ELVENOXdbPOPCloneSelectedArea, Me.ELVENOXdbPOPSortBySelectedAreaColumns, Me.ELVENOXdbPOPSelectedArea_Separator, Me.ELVENOXdbPOPRemoveRecord, Me.ELVENOXdbPOPRemoveRecord_Separator, Me.ELVENOXdbPOPRenameField, Me.ELVENOXdbPOPRemoveField, Me.ELVENOXdbPOPResizeTextField})
        Me.popmenuGrid.Name = "popmenuGridFields"
        Me.popmenuGrid.Size = New System.Drawing.Size(369, 246)
        '
        'ELVENOXdbPOPCloneTableSize
        '
        Me.ELVENOXdbPOPCloneTableSize.Name = "ELVENOXdbPOPCloneTableSize"
        Me.ELVENOXdbPOPCloneTableSize.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPCloneTableSize.Text = "Clone table size"
        '
        'ELVENOXdbPOPCloneTableSize_Separator
        '
        Me.ELVENOXdbPOPCloneTableSize_Separator.Name = "ELVENOXdbPOPCloneTableSize_Separator"
        Me.ELVENOXdbPOPCloneTableSize_Separator.Size = New System.Drawing.Size(365, 6)
        '
        'ELVENOXdbPOPCloneSelectedArea
        '
        Me.ELVENOXdbPOPCloneSelectedArea.Name = "ELVENOXdbPOPCloneSelectedArea"
        Me.ELVENOXdbPOPCloneSelectedArea.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPCloneSelectedArea.Text = "Clone selected area"
        '
        'ELVENOXdbPOPSortBySelectedAreaColumns
        '
        Me.ELVENOXdbPOPSortBySelectedAreaColumns.Name = "ELVENOXdbPOPSortBySelectedAreaColumns"
        Me.ELVENOXdbPOPSortBySelectedAreaColumns.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPSortBySelectedAreaColumns.Text = "Sort column(s) of the selected cell(s)"
        '
        'ELVENOXdbPOPSelectedArea_Separator
        '
        Me.ELVENOXdbPOPSelectedArea_Separator.Name = "ELVENOXdbPOPSelectedArea_Separator"
        Me.ELVENOXdbPOPSelectedArea_Separator.Size = New System.Drawing.Size(365, 6)
        '
        'ELVENOXdbPOPRemoveRecord
        '
        Me.ELVENOXdbPOPRemoveRecord.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ELVENOXdbPOPRemoveRecord.Name = "ELVENOXdbPOPRemoveRecord"
        Me.ELVENOXdbPOPRemoveRecord.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPRemoveRecord.Text = "Remove selected record(s)"
        '
        'ELVENOXdbPOPRemoveRecord_Separator
        '
        Me.ELVENOXdbPOPRemoveRecord_Separator.Name = "ELVENOXdbPOPRemoveRecord_Separator"
        Me.ELVENOXdbPOPRemoveRecord_Separator.Size = New System.Drawing.Size(365, 6)
        '
        'ELVENOXdbPOPRenameField
        '
        Me.ELVENOXdbPOPRenameField.Name = "ELVENOXdbPOPRenameField"
        Me.ELVENOXdbPOPRenameField.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPRenameField.Text = "Rename field"
        '
        'ELVENOXdbPOPRemoveField
        '
        Me.ELVENOXdbPOPRemoveField.Name = "ELVENOXdbPOPRemoveField"
        Me.ELVENOXdbPOPRemoveField.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPRemoveField.Text = "Remove field"
        '
        'ELVENOXdbPOPResizeTextField
        '
        Me.ELVENOXdbPOPResizeTextField.Name = "ELVENOXdbPOPResizeTextField"
        Me.ELVENOXdbPOPResizeTextField.Size = New System.Drawing.Size(368, 32)
        Me.ELVENOXdbPOPResizeTextField.Text = "Resize current cell's text field"
        Me.ELVENOXdbPOPResizeTextField.Visible = False
        '
        'GallaDorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainLayout)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "GallaDorForm"
        Me.Size = New System.Drawing.Size(1050, 606)
        Me.IDtb.ResumeLayout(False)
        Me.TLP.ResumeLayout(False)
        Me.MainSplit.Panel1.ResumeLayout(False)
        Me.MainSplit.Panel2.ResumeLayout(False)
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplit.ResumeLayout(False)
        CType(Me.MyDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainLayout.ResumeLayout(False)
        Me.MainLayout.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.popmenuTableList.ResumeLayout(False)
        Me.popmenuGrid.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableName As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents Exists As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents RowCount As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents Schema As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents Content As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportFromDDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ChangeParolaMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Export As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToDDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDevice4_11ToDevice4_10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDevice4_12ToDevice4_11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDevice4_12ToDevice4_10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToSymbolDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ELVENOXdbMainMenuAddRecordMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Search As System.Windows.Forms.ToolStripButton
    Friend WithEvents RICERCATO_Testo As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
