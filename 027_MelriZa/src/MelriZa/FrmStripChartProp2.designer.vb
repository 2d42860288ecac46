Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStripChartProp2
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
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStripChartProp2))
        Me.ColoreCMD = New System.Windows.Forms.ColorDialog()
        Me.StripChartPropTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Ok_button = New System.Windows.Forms.Button()
        Me.Commandstrip = New System.Windows.Forms.ToolStrip()
        Me.AddMeasure = New System.Windows.Forms.ToolStripButton()
        Me.AddMemoryAddress = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Delete = New System.Windows.Forms.ToolStripButton()
        Me.ElementSuperGrid = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.IndiceBase0ChartListCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.NameCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.DescCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.DeviceCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.AlignCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.MinimumCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.AutomaticAxisMinimumValueCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.MaximumCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.AutomaticAxisMaximumValueCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.LeftaxisCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.RightaxisCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.ColourCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PropertiesCS = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.ElementiGrid = New MelriZa.DBDataGridView()
        Me.IndiceBase0ChartList = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AlignC = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.MinimumC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AutomaticAxisMinimumValue = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.MaximumC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AutomaticAxisMaximumValue = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.LeftaxisC = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.RightaxisC = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ColourC = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.PropertiesC = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.MainLayout.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Commandstrip.SuspendLayout()
        CType(Me.ElementiGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StripChartPropTimer
        '
        Me.StripChartPropTimer.Enabled = True
        Me.StripChartPropTimer.Interval = 500
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.ElementiGrid, 0, 2)
        Me.MainLayout.Controls.Add(Me.TableLayoutPanel1, 0, 3)
        Me.MainLayout.Controls.Add(Me.Commandstrip, 0, 0)
        Me.MainLayout.Controls.Add(Me.ElementSuperGrid, 0, 1)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 4
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 0.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.MainLayout.Size = New System.Drawing.Size(784, 362)
        Me.MainLayout.TabIndex = 3
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Ok_button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(625, 323)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(156, 36)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'Ok_button
        '
        Me.Ok_button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Ok_button.Location = New System.Drawing.Point(81, 4)
        Me.Ok_button.Name = "Ok_button"
        Me.Ok_button.Size = New System.Drawing.Size(71, 28)
        Me.Ok_button.TabIndex = 0
        Me.Ok_button.Tag = "CMD1"
        Me.Ok_button.Text = "OK"
        '
        'Commandstrip
        '
        Me.Commandstrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Commandstrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Commandstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddMeasure, Me.AddMemoryAddress, Me.ToolStripSeparator1, Me.Delete})
        Me.Commandstrip.Location = New System.Drawing.Point(0, 0)
        Me.Commandstrip.Name = "Commandstrip"
        Me.Commandstrip.Size = New System.Drawing.Size(784, 30)
        Me.Commandstrip.TabIndex = 5
        '
        'AddMeasure
        '
        Me.AddMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AddMeasure.Image = CType(resources.GetObject("AddMeasure.Image"), System.Drawing.Image)
        Me.AddMeasure.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddMeasure.Name = "AddMeasure"
        Me.AddMeasure.Size = New System.Drawing.Size(122, 25)
        Me.AddMeasure.Text = "Add measure"
        '
        'AddMemoryAddress
        '
        Me.AddMemoryAddress.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AddMemoryAddress.Image = CType(resources.GetObject("AddMemoryAddress.Image"), System.Drawing.Image)
        Me.AddMemoryAddress.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddMemoryAddress.Name = "AddMemoryAddress"
        Me.AddMemoryAddress.Size = New System.Drawing.Size(189, 25)
        Me.AddMemoryAddress.Text = "Add memory address"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 30)
        '
        'Delete
        '
        Me.Delete.Enabled = False
        Me.Delete.Image = My.Resources.Resources.Elimina
        Me.Delete.ImageTransparentColor = System.Drawing.Color.White
        Me.Delete.Name = "Delete"
        Me.Delete.Size = New System.Drawing.Size(90, 25)
        Me.Delete.Text = "Delete"
        '
        'ElementSuperGrid
        '
        Me.ElementSuperGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementSuperGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.ElementSuperGrid.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"
        Me.ElementSuperGrid.Location = New System.Drawing.Point(3, 33)
        Me.ElementSuperGrid.Name = "ElementSuperGrid"
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.IndiceBase0ChartListCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.NameCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.DescCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.DeviceCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.AlignCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.MinimumCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.AutomaticAxisMinimumValueCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.MaximumCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.AutomaticAxisMaximumValueCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.LeftaxisCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.RightaxisCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.ColourCS)
        Me.ElementSuperGrid.PrimaryGrid.Columns.Add(Me.PropertiesCS)
        Me.ElementSuperGrid.Size = New System.Drawing.Size(778, 281)
        Me.ElementSuperGrid.TabIndex = 6
        '
        'IndiceBase0ChartListCS
        '
        Me.IndiceBase0ChartListCS.AllowEdit = False
        Me.IndiceBase0ChartListCS.Name = "IndiceBase0ChartListCS"
        Me.IndiceBase0ChartListCS.Visible = False
        '
        'NameCS
        '
        Me.NameCS.AllowEdit = False
        Me.NameCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.NameCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.NameCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.NameCS.Name = "NameCS"
        '
        'DescCS
        '
        Me.DescCS.AllowEdit = False
        Me.DescCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Me.DescCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.DescCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.DescCS.Name = "DescCS"
        '
        'DeviceCS
        '
        Me.DeviceCS.AllowEdit = False
        Me.DeviceCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.DeviceCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.DeviceCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.DeviceCS.Name = "DeviceCS"
        '
        'AlignCS
        '
        Me.AlignCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.AlignCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.AlignCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.AlignCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.AlignCS.Name = "AlignCS"
        '
        'MinimumCS
        '
        Me.MinimumCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.MinimumCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.MinimumCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.MinimumCS.Name = "MinimumCS"
        '
        'AutomaticAxisMinimumValueCS
        '
        Me.AutomaticAxisMinimumValueCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.AutomaticAxisMinimumValueCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.AutomaticAxisMinimumValueCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.AutomaticAxisMinimumValueCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.AutomaticAxisMinimumValueCS.Name = "AutomaticAxisMinimumValueCS"
        '
        'MaximumCS
        '
        Me.MaximumCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.MaximumCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.MaximumCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.MaximumCS.Name = "MaximumCS"
        '
        'AutomaticAxisMaximumValueCS
        '
        Me.AutomaticAxisMaximumValueCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.AutomaticAxisMaximumValueCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.AutomaticAxisMaximumValueCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.AutomaticAxisMaximumValueCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.AutomaticAxisMaximumValueCS.Name = "AutomaticAxisMaximumValueCS"
        '
        'LeftaxisCS
        '
        Me.LeftaxisCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.LeftaxisCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.LeftaxisCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.LeftaxisCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.LeftaxisCS.Name = "LeftaxisCS"
        '
        'RightaxisCS
        '
        Me.RightaxisCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.RightaxisCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl)
        Me.RightaxisCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.RightaxisCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.RightaxisCS.Name = "RightaxisCS"
        '
        'ColourCS
        '
        Me.ColourCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.ColourCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridColorPickerEditControl)
        Me.ColourCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.ColourCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.ColourCS.Name = "ColourCS"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 150
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "Description"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn3.HeaderText = "Device"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 150
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn4.HeaderText = "Minimum"
        Me.DataGridViewTextBoxColumn4.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Width = 150
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn5.HeaderText = "Maximum"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.Width = 150
        '
        'PropertiesCS
        '
        Me.PropertiesCS.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCells
        Me.PropertiesCS.EditorType = GetType(DevComponents.DotNetBar.SuperGrid.GridButtonXEditControl)
        Me.PropertiesCS.HeaderStyles.Default.AllowMultiLine = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.PropertiesCS.HeaderStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        Me.PropertiesCS.Name = "PropertiesCS"
        '
        'ElementiGrid
        '
        Me.ElementiGrid.AllowUserToAddRows = False
        Me.ElementiGrid.AllowUserToDeleteRows = False
        Me.ElementiGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ElementiGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IndiceBase0ChartList, Me.NameC, Me.DescC, Me.DeviceC, Me.AlignC, Me.MinimumC, Me.AutomaticAxisMinimumValue, Me.MaximumC, Me.AutomaticAxisMaximumValue, Me.LeftaxisC, Me.RightaxisC, Me.ColourC, Me.PropertiesC})
        Me.ElementiGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementiGrid.Location = New System.Drawing.Point(3, 320)
        Me.ElementiGrid.Name = "ElementiGrid"
        Me.ElementiGrid.RowHeadersWidth = 62
        Me.ElementiGrid.Size = New System.Drawing.Size(778, 1)
        Me.ElementiGrid.TabIndex = 3
        '
        'IndiceBase0ChartList
        '
        Me.IndiceBase0ChartList.HeaderText = "Index"
        Me.IndiceBase0ChartList.MinimumWidth = 8
        Me.IndiceBase0ChartList.Name = "IndiceBase0ChartList"
        Me.IndiceBase0ChartList.ReadOnly = True
        Me.IndiceBase0ChartList.Visible = False
        Me.IndiceBase0ChartList.Width = 150
        '
        'NameC
        '
        Me.NameC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NameC.FillWeight = 12.0!
        Me.NameC.HeaderText = "Name"
        Me.NameC.MinimumWidth = 8
        Me.NameC.Name = "NameC"
        Me.NameC.ReadOnly = True
        '
        'DescC
        '
        Me.DescC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DescC.FillWeight = 12.0!
        Me.DescC.HeaderText = "Description"
        Me.DescC.MinimumWidth = 8
        Me.DescC.Name = "DescC"
        Me.DescC.ReadOnly = True
        '
        'DeviceC
        '
        Me.DeviceC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DeviceC.FillWeight = 12.0!
        Me.DeviceC.HeaderText = "Device"
        Me.DeviceC.MinimumWidth = 8
        Me.DeviceC.Name = "DeviceC"
        Me.DeviceC.ReadOnly = True
        '
        'AlignC
        '
        Me.AlignC.HeaderText = "Allinea"
        Me.AlignC.MinimumWidth = 8
        Me.AlignC.Name = "AlignC"
        Me.AlignC.Width = 150
        '
        'MinimumC
        '
        Me.MinimumC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.MinimumC.FillWeight = 10.0!
        Me.MinimumC.HeaderText = "Minimum"
        Me.MinimumC.MinimumWidth = 8
        Me.MinimumC.Name = "MinimumC"
        '
        'AutomaticAxisMinimumValue
        '
        Me.AutomaticAxisMinimumValue.HeaderText = "Auto min"
        Me.AutomaticAxisMinimumValue.MinimumWidth = 8
        Me.AutomaticAxisMinimumValue.Name = "AutomaticAxisMinimumValue"
        Me.AutomaticAxisMinimumValue.Width = 70
        '
        'MaximumC
        '
        Me.MaximumC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.MaximumC.FillWeight = 10.0!
        Me.MaximumC.HeaderText = "Maximum"
        Me.MaximumC.MinimumWidth = 8
        Me.MaximumC.Name = "MaximumC"
        '
        'AutomaticAxisMaximumValue
        '
        Me.AutomaticAxisMaximumValue.HeaderText = "Auto max"
        Me.AutomaticAxisMaximumValue.MinimumWidth = 8
        Me.AutomaticAxisMaximumValue.Name = "AutomaticAxisMaximumValue"
        Me.AutomaticAxisMaximumValue.Width = 70
        '
        'LeftaxisC
        '
        Me.LeftaxisC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.LeftaxisC.FillWeight = 10.0!
        Me.LeftaxisC.HeaderText = "Left axis"
        Me.LeftaxisC.MinimumWidth = 8
        Me.LeftaxisC.Name = "LeftaxisC"
        '
        'RightaxisC
        '
        Me.RightaxisC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RightaxisC.FillWeight = 10.0!
        Me.RightaxisC.HeaderText = "Right axis"
        Me.RightaxisC.MinimumWidth = 8
        Me.RightaxisC.Name = "RightaxisC"
        '
        'ColourC
        '
        Me.ColourC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColourC.FillWeight = 9.0!
        Me.ColourC.HeaderText = "Colour"
        Me.ColourC.MinimumWidth = 8
        Me.ColourC.Name = "ColourC"
        '
        'PropertiesC
        '
        Me.PropertiesC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PropertiesC.FillWeight = 10.0!
        Me.PropertiesC.HeaderText = "Properties"
        Me.PropertiesC.MinimumWidth = 8
        Me.PropertiesC.Name = "PropertiesC"
        '
        'FrmStripChartProp2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(784, 362)
        Me.Controls.Add(Me.MainLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "FrmStripChartProp2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "StripChartProp"
        Me.MainLayout.ResumeLayout(False)
        Me.MainLayout.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Commandstrip.ResumeLayout(False)
        Me.Commandstrip.PerformLayout()
        CType(Me.ElementiGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ColoreCMD As System.Windows.Forms.ColorDialog
    Friend WithEvents StripChartPropTimer As System.Windows.Forms.Timer
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ElementiGrid As MelriZa.DBDataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Ok_button As System.Windows.Forms.Button
    Friend WithEvents Commandstrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddMeasure As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddMemoryAddress As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Delete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ElementSuperGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents IndiceBase0ChartListCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents NameCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents DescCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents DeviceCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents AlignCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents MinimumCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents AutomaticAxisMinimumValueCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents MaximumCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents AutomaticAxisMaximumValueCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents LeftaxisCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents RightaxisCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents ColourCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents PropertiesCS As DevComponents.DotNetBar.SuperGrid.GridColumn
    Friend WithEvents IndiceBase0ChartList As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AlignC As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents MinimumC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AutomaticAxisMinimumValue As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents MaximumC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AutomaticAxisMaximumValue As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LeftaxisC As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents RightaxisC As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ColourC As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents PropertiesC As System.Windows.Forms.DataGridViewButtonColumn
End Class
End Namespace
