Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IncrementsControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IncrementsControl))
        Me.IncrementsNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem1 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Increments_Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Increments_Navigator_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Increments_Navigator_Elimina = New System.Windows.Forms.ToolStripButton()
        Me.Increments_Navigator_EliminaInutilizzati = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Increment = New System.Windows.Forms.ToolStripTextBox()
        Me.IncrementsFormulaLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Increment_formula_data_group = New System.Windows.Forms.GroupBox()
        Me.IncrementFormulaPreviewLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelIncrementParameters = New System.Windows.Forms.Panel()
        Me.IncrementFormulaLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Increment_PLI = New System.Windows.Forms.TextBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Increment_PSI = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Panel34 = New System.Windows.Forms.Panel()
        Me.Increment_ASI = New System.Windows.Forms.TextBox()
        Me.Panel32 = New System.Windows.Forms.Panel()
        Me.LabelAsi = New System.Windows.Forms.Label()
        Me.Panel30 = New System.Windows.Forms.Panel()
        Me.Increment_ALI = New System.Windows.Forms.TextBox()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.PanelIncrementType = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PercentageIncrement = New System.Windows.Forms.RadioButton()
        Me.AlgebraicIncrement = New System.Windows.Forms.RadioButton()
        Me.IncrementIDGroup = New System.Windows.Forms.GroupBox()
        Me.IncrementIDNameLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.INCREMENT_ID = New System.Windows.Forms.Label()
        Me.BUTTON_CHANGEIncrementNAME = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel55 = New System.Windows.Forms.Panel()
        Me.labeltype = New System.Windows.Forms.Label()
        Me.Panel56 = New System.Windows.Forms.Panel()
        Me.INCREMENT_TYPE = New System.Windows.Forms.Label()
        Me.ReferenceList = New System.Windows.Forms.GroupBox()
        Me.IncrementRelatedObjectsList = New System.Windows.Forms.DataGridView()
        Me.IncrementsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        CType(Me.IncrementsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.IncrementsNavigator.SuspendLayout()
        Me.IncrementsFormulaLayout.SuspendLayout()
        Me.Increment_formula_data_group.SuspendLayout()
        Me.IncrementFormulaPreviewLayout.SuspendLayout()
        Me.PanelIncrementParameters.SuspendLayout()
        Me.IncrementFormulaLayout.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel34.SuspendLayout()
        Me.Panel32.SuspendLayout()
        Me.Panel30.SuspendLayout()
        Me.Panel28.SuspendLayout()
        Me.PanelIncrementType.SuspendLayout()
        Me.IncrementIDGroup.SuspendLayout()
        Me.IncrementIDNameLayout.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel55.SuspendLayout()
        Me.Panel56.SuspendLayout()
        Me.ReferenceList.SuspendLayout()
        CType(Me.IncrementRelatedObjectsList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.IncrementsLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'IncrementsNavigator
        '
        Me.IncrementsNavigator.AddNewItem = Nothing
        Me.IncrementsNavigator.CountItem = Me.BindingNavigatorCountItem1
        Me.IncrementsNavigator.DeleteItem = Nothing
        Me.IncrementsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.IncrementsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem1, Me.BindingNavigatorMovePreviousItem1, Me.BindingNavigatorSeparator3, Me.Increments_Navigator_text, Me.BindingNavigatorCountItem1, Me.BindingNavigatorSeparator4, Me.BindingNavigatorMoveNextItem1, Me.BindingNavigatorMoveLastItem1, Me.BindingNavigatorSeparator5, Me.Increments_Navigator_Aggiungi, Me.Increments_Navigator_Elimina, Me.Increments_Navigator_EliminaInutilizzati, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Increment})
        Me.IncrementsNavigator.Location = New System.Drawing.Point(0, 0)
        Me.IncrementsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem1
        Me.IncrementsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem1
        Me.IncrementsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem1
        Me.IncrementsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem1
        Me.IncrementsNavigator.Name = "IncrementsNavigator"
        Me.IncrementsNavigator.PositionItem = Me.Increments_Navigator_text
        Me.IncrementsNavigator.Size = New System.Drawing.Size(699, 25)
        Me.IncrementsNavigator.TabIndex = 0
        '
        'BindingNavigatorCountItem1
        '
        Me.BindingNavigatorCountItem1.Name = "BindingNavigatorCountItem1"
        Me.BindingNavigatorCountItem1.Size = New System.Drawing.Size(35, 22)
        Me.BindingNavigatorCountItem1.Text = "of {0}"
        Me.BindingNavigatorCountItem1.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem1
        '
        Me.BindingNavigatorMoveFirstItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem1.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem1.Name = "BindingNavigatorMoveFirstItem1"
        Me.BindingNavigatorMoveFirstItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorMovePreviousItem1
        '
        Me.BindingNavigatorMovePreviousItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem1.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem1.Name = "BindingNavigatorMovePreviousItem1"
        Me.BindingNavigatorMovePreviousItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorSeparator3
        '
        Me.BindingNavigatorSeparator3.Name = "BindingNavigatorSeparator3"
        Me.BindingNavigatorSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'Increments_Navigator_text
        '
        Me.Increments_Navigator_text.AccessibleName = "Position"
        Me.Increments_Navigator_text.AutoSize = False
        Me.Increments_Navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Increments_Navigator_text.Name = "Increments_Navigator_text"
        Me.Increments_Navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Increments_Navigator_text.Text = "0"
        Me.Increments_Navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator4
        '
        Me.BindingNavigatorSeparator4.Name = "BindingNavigatorSeparator4"
        Me.BindingNavigatorSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorMoveNextItem1
        '
        Me.BindingNavigatorMoveNextItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem1.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem1.Name = "BindingNavigatorMoveNextItem1"
        Me.BindingNavigatorMoveNextItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorMoveLastItem1
        '
        Me.BindingNavigatorMoveLastItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem1.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem1.Name = "BindingNavigatorMoveLastItem1"
        Me.BindingNavigatorMoveLastItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorSeparator5
        '
        Me.BindingNavigatorSeparator5.Name = "BindingNavigatorSeparator5"
        Me.BindingNavigatorSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'Increments_Navigator_Aggiungi
        '
        Me.Increments_Navigator_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Increments_Navigator_Aggiungi.Image = CType(resources.GetObject("Increments_Navigator_Aggiungi.Image"), System.Drawing.Image)
        Me.Increments_Navigator_Aggiungi.Name = "Increments_Navigator_Aggiungi"
        Me.Increments_Navigator_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Increments_Navigator_Aggiungi.Size = New System.Drawing.Size(23, 22)
        Me.Increments_Navigator_Aggiungi.Text = "Add new"
        '
        'Increments_Navigator_Elimina
        '
        Me.Increments_Navigator_Elimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Increments_Navigator_Elimina.Image = CType(resources.GetObject("Increments_Navigator_Elimina.Image"), System.Drawing.Image)
        Me.Increments_Navigator_Elimina.Name = "Increments_Navigator_Elimina"
        Me.Increments_Navigator_Elimina.RightToLeftAutoMirrorImage = True
        Me.Increments_Navigator_Elimina.Size = New System.Drawing.Size(23, 22)
        Me.Increments_Navigator_Elimina.Text = "Delete"
        '
        'Increments_Navigator_EliminaInutilizzati
        '
        Me.Increments_Navigator_EliminaInutilizzati.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Increments_Navigator_EliminaInutilizzati.Image = CType(resources.GetObject("Increments_Navigator_EliminaInutilizzati.Image"), System.Drawing.Image)
        Me.Increments_Navigator_EliminaInutilizzati.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Increments_Navigator_EliminaInutilizzati.Name = "Increments_Navigator_EliminaInutilizzati"
        Me.Increments_Navigator_EliminaInutilizzati.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = Global.My.Resources.Resources.find_1196_16
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 22)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Increment
        '
        Me.RICERCATO_Increment.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Increment.Name = "RICERCATO_Increment"
        Me.RICERCATO_Increment.Size = New System.Drawing.Size(250, 25)
        '
        'IncrementsFormulaLayout
        '
        Me.IncrementsFormulaLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.IncrementsFormulaLayout.ColumnCount = 1
        Me.IncrementsFormulaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementsFormulaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.IncrementsFormulaLayout.Controls.Add(Me.Increment_formula_data_group, 0, 0)
        Me.IncrementsFormulaLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncrementsFormulaLayout.Location = New System.Drawing.Point(0, 105)
        Me.IncrementsFormulaLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.IncrementsFormulaLayout.Name = "IncrementsFormulaLayout"
        Me.IncrementsFormulaLayout.RowCount = 2
        Me.IncrementsFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 135.0!))
        Me.IncrementsFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementsFormulaLayout.Size = New System.Drawing.Size(699, 145)
        Me.IncrementsFormulaLayout.TabIndex = 0
        '
        'Increment_formula_data_group
        '
        Me.Increment_formula_data_group.Controls.Add(Me.IncrementFormulaPreviewLayout)
        Me.Increment_formula_data_group.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Increment_formula_data_group.Location = New System.Drawing.Point(4, 4)
        Me.Increment_formula_data_group.Name = "Increment_formula_data_group"
        Me.Increment_formula_data_group.Size = New System.Drawing.Size(691, 129)
        Me.Increment_formula_data_group.TabIndex = 0
        Me.Increment_formula_data_group.TabStop = False
        Me.Increment_formula_data_group.Tag = "LABEL_X_INCREMENTDATA"
        Me.Increment_formula_data_group.Text = "INCREMENTDATA"
        '
        'IncrementFormulaPreviewLayout
        '
        Me.IncrementFormulaPreviewLayout.ColumnCount = 2
        Me.IncrementFormulaPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.IncrementFormulaPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.IncrementFormulaPreviewLayout.Controls.Add(Me.PanelIncrementParameters, 1, 0)
        Me.IncrementFormulaPreviewLayout.Controls.Add(Me.PanelIncrementType, 0, 0)
        Me.IncrementFormulaPreviewLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncrementFormulaPreviewLayout.Location = New System.Drawing.Point(3, 16)
        Me.IncrementFormulaPreviewLayout.Name = "IncrementFormulaPreviewLayout"
        Me.IncrementFormulaPreviewLayout.RowCount = 1
        Me.IncrementFormulaPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementFormulaPreviewLayout.Size = New System.Drawing.Size(685, 110)
        Me.IncrementFormulaPreviewLayout.TabIndex = 0
        '
        'PanelIncrementParameters
        '
        Me.PanelIncrementParameters.Controls.Add(Me.IncrementFormulaLayout)
        Me.PanelIncrementParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelIncrementParameters.Location = New System.Drawing.Point(239, 0)
        Me.PanelIncrementParameters.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelIncrementParameters.Name = "PanelIncrementParameters"
        Me.PanelIncrementParameters.Size = New System.Drawing.Size(446, 110)
        Me.PanelIncrementParameters.TabIndex = 3
        '
        'IncrementFormulaLayout
        '
        Me.IncrementFormulaLayout.ColumnCount = 2
        Me.IncrementFormulaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.IncrementFormulaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel8, 1, 4)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel7, 0, 4)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel6, 1, 3)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel3, 0, 3)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel34, 0, 1)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel32, 0, 1)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel30, 0, 1)
        Me.IncrementFormulaLayout.Controls.Add(Me.Panel28, 0, 1)
        Me.IncrementFormulaLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncrementFormulaLayout.Location = New System.Drawing.Point(0, 0)
        Me.IncrementFormulaLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.IncrementFormulaLayout.Name = "IncrementFormulaLayout"
        Me.IncrementFormulaLayout.RowCount = 6
        Me.IncrementFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.IncrementFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.IncrementFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.IncrementFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.IncrementFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.IncrementFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementFormulaLayout.Size = New System.Drawing.Size(446, 110)
        Me.IncrementFormulaLayout.TabIndex = 1
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Increment_PLI)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(178, 77)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(268, 24)
        Me.Panel8.TabIndex = 7
        '
        'Increment_PLI
        '
        Me.Increment_PLI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Increment_PLI.Enabled = False
        Me.Increment_PLI.Location = New System.Drawing.Point(0, 0)
        Me.Increment_PLI.Margin = New System.Windows.Forms.Padding(0)
        Me.Increment_PLI.Name = "Increment_PLI"
        Me.Increment_PLI.Size = New System.Drawing.Size(268, 20)
        Me.Increment_PLI.TabIndex = 0
        Me.Increment_PLI.Tag = "PercentageLargeIncrement"
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label19)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 77)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(178, 24)
        Me.Panel7.TabIndex = 6
        '
        'Label19
        '
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(178, 24)
        Me.Label19.TabIndex = 0
        Me.Label19.Tag = "LABEL_X_PERCENTAGELARGEINCREMENT"
        Me.Label19.Text = "PLI"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Increment_PSI)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(178, 53)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(268, 24)
        Me.Panel6.TabIndex = 5
        '
        'Increment_PSI
        '
        Me.Increment_PSI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Increment_PSI.Enabled = False
        Me.Increment_PSI.Location = New System.Drawing.Point(0, 0)
        Me.Increment_PSI.Margin = New System.Windows.Forms.Padding(0)
        Me.Increment_PSI.Name = "Increment_PSI"
        Me.Increment_PSI.Size = New System.Drawing.Size(268, 20)
        Me.Increment_PSI.TabIndex = 0
        Me.Increment_PSI.Tag = "PercentageSmallIncrement"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 53)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(178, 24)
        Me.Panel3.TabIndex = 4
        '
        'Label17
        '
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(0, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(178, 24)
        Me.Label17.TabIndex = 0
        Me.Label17.Tag = "LABEL_X_PERCENTAGESMALLINCREMENT"
        Me.Label17.Text = "PSI"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel34
        '
        Me.Panel34.Controls.Add(Me.Increment_ASI)
        Me.Panel34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel34.Location = New System.Drawing.Point(178, 5)
        Me.Panel34.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel34.Name = "Panel34"
        Me.Panel34.Size = New System.Drawing.Size(268, 24)
        Me.Panel34.TabIndex = 2
        '
        'Increment_ASI
        '
        Me.Increment_ASI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Increment_ASI.Enabled = False
        Me.Increment_ASI.Location = New System.Drawing.Point(0, 0)
        Me.Increment_ASI.Margin = New System.Windows.Forms.Padding(0)
        Me.Increment_ASI.Name = "Increment_ASI"
        Me.Increment_ASI.Size = New System.Drawing.Size(268, 20)
        Me.Increment_ASI.TabIndex = 0
        Me.Increment_ASI.Tag = "AlgebraicSmallIncrement"
        '
        'Panel32
        '
        Me.Panel32.Controls.Add(Me.LabelAsi)
        Me.Panel32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel32.Location = New System.Drawing.Point(0, 5)
        Me.Panel32.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel32.Name = "Panel32"
        Me.Panel32.Size = New System.Drawing.Size(178, 24)
        Me.Panel32.TabIndex = 3
        '
        'LabelAsi
        '
        Me.LabelAsi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelAsi.Location = New System.Drawing.Point(0, 0)
        Me.LabelAsi.Name = "LabelAsi"
        Me.LabelAsi.Size = New System.Drawing.Size(178, 24)
        Me.LabelAsi.TabIndex = 0
        Me.LabelAsi.Tag = "LABEL_X_ALGEBRAICSMALLINCREMENT"
        Me.LabelAsi.Text = "ASI"
        Me.LabelAsi.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel30
        '
        Me.Panel30.Controls.Add(Me.Increment_ALI)
        Me.Panel30.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel30.Location = New System.Drawing.Point(178, 29)
        Me.Panel30.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel30.Name = "Panel30"
        Me.Panel30.Size = New System.Drawing.Size(268, 24)
        Me.Panel30.TabIndex = 0
        '
        'Increment_ALI
        '
        Me.Increment_ALI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Increment_ALI.Enabled = False
        Me.Increment_ALI.Location = New System.Drawing.Point(0, 0)
        Me.Increment_ALI.Margin = New System.Windows.Forms.Padding(0)
        Me.Increment_ALI.Name = "Increment_ALI"
        Me.Increment_ALI.Size = New System.Drawing.Size(268, 20)
        Me.Increment_ALI.TabIndex = 0
        Me.Increment_ALI.Tag = "AlgebraicLargeIncrement"
        '
        'Panel28
        '
        Me.Panel28.Controls.Add(Me.Label14)
        Me.Panel28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel28.Location = New System.Drawing.Point(0, 29)
        Me.Panel28.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(178, 24)
        Me.Panel28.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(0, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(178, 24)
        Me.Label14.TabIndex = 0
        Me.Label14.Tag = "LABEL_X_ALGEBRAICLARGEINCREMENT"
        Me.Label14.Text = "ALI"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PanelIncrementType
        '
        Me.PanelIncrementType.Controls.Add(Me.Panel5)
        Me.PanelIncrementType.Controls.Add(Me.Panel2)
        Me.PanelIncrementType.Controls.Add(Me.PercentageIncrement)
        Me.PanelIncrementType.Controls.Add(Me.AlgebraicIncrement)
        Me.PanelIncrementType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelIncrementType.Location = New System.Drawing.Point(3, 3)
        Me.PanelIncrementType.Name = "PanelIncrementType"
        Me.PanelIncrementType.Size = New System.Drawing.Size(233, 104)
        Me.PanelIncrementType.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Location = New System.Drawing.Point(226, 51)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(2, 38)
        Me.Panel5.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(226, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(2, 38)
        Me.Panel2.TabIndex = 2
        '
        'PercentageIncrement
        '
        Me.PercentageIncrement.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PercentageIncrement.AutoSize = True
        Me.PercentageIncrement.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PercentageIncrement.Enabled = False
        Me.PercentageIncrement.Location = New System.Drawing.Point(143, 57)
        Me.PercentageIncrement.Name = "PercentageIncrement"
        Me.PercentageIncrement.Size = New System.Drawing.Size(62, 17)
        Me.PercentageIncrement.TabIndex = 1
        Me.PercentageIncrement.TabStop = True
        Me.PercentageIncrement.Tag = "CHECKBOX_X_PERCENTAGE"
        Me.PercentageIncrement.Text = "PercInc"
        Me.PercentageIncrement.UseVisualStyleBackColor = True
        '
        'AlgebraicIncrement
        '
        Me.AlgebraicIncrement.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlgebraicIncrement.AutoSize = True
        Me.AlgebraicIncrement.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AlgebraicIncrement.Checked = True
        Me.AlgebraicIncrement.Enabled = False
        Me.AlgebraicIncrement.Location = New System.Drawing.Point(145, 9)
        Me.AlgebraicIncrement.Name = "AlgebraicIncrement"
        Me.AlgebraicIncrement.Size = New System.Drawing.Size(61, 17)
        Me.AlgebraicIncrement.TabIndex = 0
        Me.AlgebraicIncrement.TabStop = True
        Me.AlgebraicIncrement.Tag = "CHECKBOX_X_ALGEBRAIC"
        Me.AlgebraicIncrement.Text = "AlgeInc"
        Me.AlgebraicIncrement.UseVisualStyleBackColor = True
        '
        'IncrementIDGroup
        '
        Me.IncrementIDGroup.Controls.Add(Me.IncrementIDNameLayout)
        Me.IncrementIDGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncrementIDGroup.Location = New System.Drawing.Point(3, 38)
        Me.IncrementIDGroup.Name = "IncrementIDGroup"
        Me.IncrementIDGroup.Size = New System.Drawing.Size(693, 64)
        Me.IncrementIDGroup.TabIndex = 1
        Me.IncrementIDGroup.TabStop = False
        Me.IncrementIDGroup.Tag = "LABEL_X_INCREMENTID"
        Me.IncrementIDGroup.Text = "IncrementID"
        '
        'IncrementIDNameLayout
        '
        Me.IncrementIDNameLayout.ColumnCount = 7
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.IncrementIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.IncrementIDNameLayout.Controls.Add(Me.Panel4, 1, 0)
        Me.IncrementIDNameLayout.Controls.Add(Me.BUTTON_CHANGEIncrementNAME, 3, 0)
        Me.IncrementIDNameLayout.Controls.Add(Me.Panel1, 0, 0)
        Me.IncrementIDNameLayout.Controls.Add(Me.Panel55, 5, 0)
        Me.IncrementIDNameLayout.Controls.Add(Me.Panel56, 6, 0)
        Me.IncrementIDNameLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.IncrementIDNameLayout.Location = New System.Drawing.Point(3, 16)
        Me.IncrementIDNameLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.IncrementIDNameLayout.Name = "IncrementIDNameLayout"
        Me.IncrementIDNameLayout.RowCount = 1
        Me.IncrementIDNameLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementIDNameLayout.Size = New System.Drawing.Size(687, 35)
        Me.IncrementIDNameLayout.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.INCREMENT_ID)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(136, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(273, 35)
        Me.Panel4.TabIndex = 0
        '
        'INCREMENT_ID
        '
        Me.INCREMENT_ID.BackColor = System.Drawing.SystemColors.Control
        Me.INCREMENT_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.INCREMENT_ID.Location = New System.Drawing.Point(0, 0)
        Me.INCREMENT_ID.Margin = New System.Windows.Forms.Padding(0)
        Me.INCREMENT_ID.Name = "INCREMENT_ID"
        Me.INCREMENT_ID.Size = New System.Drawing.Size(273, 35)
        Me.INCREMENT_ID.TabIndex = 0
        Me.INCREMENT_ID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BUTTON_CHANGEIncrementNAME
        '
        Me.BUTTON_CHANGEIncrementNAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BUTTON_CHANGEIncrementNAME.Location = New System.Drawing.Point(411, 0)
        Me.BUTTON_CHANGEIncrementNAME.Margin = New System.Windows.Forms.Padding(0)
        Me.BUTTON_CHANGEIncrementNAME.Name = "BUTTON_CHANGEIncrementNAME"
        Me.BUTTON_CHANGEIncrementNAME.Size = New System.Drawing.Size(136, 35)
        Me.BUTTON_CHANGEIncrementNAME.TabIndex = 1
        Me.BUTTON_CHANGEIncrementNAME.Tag = "BUTTON_CHANGEINCREMENTNAME"
        Me.BUTTON_CHANGEIncrementNAME.Text = "CHANGEINCREMENTNAME"
        Me.BUTTON_CHANGEIncrementNAME.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(136, 35)
        Me.Panel1.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(0, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 35)
        Me.Label8.TabIndex = 0
        Me.Label8.Tag = "LABEL_C_ID"
        Me.Label8.Text = "ID"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel55
        '
        Me.Panel55.Controls.Add(Me.labeltype)
        Me.Panel55.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel55.Location = New System.Drawing.Point(549, 0)
        Me.Panel55.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel55.Name = "Panel55"
        Me.Panel55.Size = New System.Drawing.Size(68, 35)
        Me.Panel55.TabIndex = 4
        '
        'labeltype
        '
        Me.labeltype.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labeltype.Location = New System.Drawing.Point(0, 0)
        Me.labeltype.Name = "labeltype"
        Me.labeltype.Size = New System.Drawing.Size(68, 35)
        Me.labeltype.TabIndex = 0
        Me.labeltype.Tag = "LABEL_C_TYPE"
        Me.labeltype.Text = "TYPE"
        Me.labeltype.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel56
        '
        Me.Panel56.Controls.Add(Me.INCREMENT_TYPE)
        Me.Panel56.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel56.Location = New System.Drawing.Point(617, 0)
        Me.Panel56.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel56.Name = "Panel56"
        Me.Panel56.Size = New System.Drawing.Size(70, 35)
        Me.Panel56.TabIndex = 5
        '
        'INCREMENT_TYPE
        '
        Me.INCREMENT_TYPE.BackColor = System.Drawing.SystemColors.Control
        Me.INCREMENT_TYPE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.INCREMENT_TYPE.Location = New System.Drawing.Point(0, 0)
        Me.INCREMENT_TYPE.Name = "INCREMENT_TYPE"
        Me.INCREMENT_TYPE.Size = New System.Drawing.Size(70, 35)
        Me.INCREMENT_TYPE.TabIndex = 0
        Me.INCREMENT_TYPE.Tag = "Type"
        Me.INCREMENT_TYPE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReferenceList
        '
        Me.ReferenceList.Controls.Add(Me.IncrementRelatedObjectsList)
        Me.ReferenceList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReferenceList.Location = New System.Drawing.Point(3, 253)
        Me.ReferenceList.Name = "ReferenceList"
        Me.ReferenceList.Size = New System.Drawing.Size(693, 317)
        Me.ReferenceList.TabIndex = 1
        Me.ReferenceList.TabStop = False
        Me.ReferenceList.Tag = "LABEL_X_INCREMENTRELATEDOBJECTS"
        Me.ReferenceList.Text = "REL OBJ"
        '
        'IncrementRelatedObjectsList
        '
        Me.IncrementRelatedObjectsList.AllowUserToAddRows = False
        Me.IncrementRelatedObjectsList.AllowUserToDeleteRows = False
        Me.IncrementRelatedObjectsList.AllowUserToResizeColumns = False
        Me.IncrementRelatedObjectsList.AllowUserToResizeRows = False
        Me.IncrementRelatedObjectsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.IncrementRelatedObjectsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.IncrementRelatedObjectsList.BackgroundColor = System.Drawing.Color.White
        Me.IncrementRelatedObjectsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.IncrementRelatedObjectsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncrementRelatedObjectsList.Location = New System.Drawing.Point(3, 16)
        Me.IncrementRelatedObjectsList.Name = "IncrementRelatedObjectsList"
        Me.IncrementRelatedObjectsList.ReadOnly = True
        Me.IncrementRelatedObjectsList.RowHeadersVisible = False
        Me.IncrementRelatedObjectsList.RowTemplate.Height = 17
        Me.IncrementRelatedObjectsList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.IncrementRelatedObjectsList.Size = New System.Drawing.Size(687, 298)
        Me.IncrementRelatedObjectsList.StandardTab = True
        Me.IncrementRelatedObjectsList.TabIndex = 0
        '
        'IncrementsLayout
        '
        Me.IncrementsLayout.ColumnCount = 1
        Me.IncrementsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementsLayout.Controls.Add(Me.ReferenceList, 0, 3)
        Me.IncrementsLayout.Controls.Add(Me.IncrementsFormulaLayout, 0, 2)
        Me.IncrementsLayout.Controls.Add(Me.IncrementsNavigator, 0, 0)
        Me.IncrementsLayout.Controls.Add(Me.IncrementIDGroup, 0, 1)
        Me.IncrementsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncrementsLayout.Location = New System.Drawing.Point(0, 0)
        Me.IncrementsLayout.Name = "IncrementsLayout"
        Me.IncrementsLayout.RowCount = 4
        Me.IncrementsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.IncrementsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.IncrementsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 145.0!))
        Me.IncrementsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IncrementsLayout.Size = New System.Drawing.Size(699, 573)
        Me.IncrementsLayout.TabIndex = 5
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'IncrementsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.IncrementsLayout)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "IncrementsControl"
        Me.Size = New System.Drawing.Size(699, 573)
        CType(Me.IncrementsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.IncrementsNavigator.ResumeLayout(False)
        Me.IncrementsNavigator.PerformLayout()
        Me.IncrementsFormulaLayout.ResumeLayout(False)
        Me.Increment_formula_data_group.ResumeLayout(False)
        Me.IncrementFormulaPreviewLayout.ResumeLayout(False)
        Me.PanelIncrementParameters.ResumeLayout(False)
        Me.IncrementFormulaLayout.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel34.ResumeLayout(False)
        Me.Panel34.PerformLayout()
        Me.Panel32.ResumeLayout(False)
        Me.Panel30.ResumeLayout(False)
        Me.Panel30.PerformLayout()
        Me.Panel28.ResumeLayout(False)
        Me.PanelIncrementType.ResumeLayout(False)
        Me.PanelIncrementType.PerformLayout()
        Me.IncrementIDGroup.ResumeLayout(False)
        Me.IncrementIDNameLayout.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel55.ResumeLayout(False)
        Me.Panel56.ResumeLayout(False)
        Me.ReferenceList.ResumeLayout(False)
        CType(Me.IncrementRelatedObjectsList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.IncrementsLayout.ResumeLayout(False)
        Me.IncrementsLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Increment_formula_data_group As System.Windows.Forms.GroupBox
    Friend WithEvents IncrementFormulaLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel34 As System.Windows.Forms.Panel
    Friend WithEvents Increment_PSI As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel32 As System.Windows.Forms.Panel
    Friend WithEvents Increment_PLI As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel30 As System.Windows.Forms.Panel
    Friend WithEvents Increment_ASI As System.Windows.Forms.TextBox
    Friend WithEvents LabelAsi As System.Windows.Forms.Label
    Friend WithEvents Panel28 As System.Windows.Forms.Panel
    Friend WithEvents Increment_ALI As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents IncrementsNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Increments_Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Increments_Navigator_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents Increments_Navigator_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents IncrementIDGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IncrementIDNameLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents INCREMENT_ID As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel55 As System.Windows.Forms.Panel
    Friend WithEvents labeltype As System.Windows.Forms.Label
    Friend WithEvents Panel56 As System.Windows.Forms.Panel
    Friend WithEvents INCREMENT_TYPE As System.Windows.Forms.Label
    Friend WithEvents ReferenceList As System.Windows.Forms.GroupBox
    Friend WithEvents IncrementsFormulaLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Increment As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BUTTON_CHANGEIncrementNAME As System.Windows.Forms.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents IncrementFormulaPreviewLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelIncrementParameters As System.Windows.Forms.Panel
    Friend WithEvents IncrementRelatedObjectsList As System.Windows.Forms.DataGridView
    Friend WithEvents Increments_Navigator_EliminaInutilizzati As System.Windows.Forms.ToolStripButton
    Friend WithEvents IncrementsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PanelIncrementType As System.Windows.Forms.Panel
    Friend WithEvents PercentageIncrement As System.Windows.Forms.RadioButton
    Friend WithEvents AlgebraicIncrement As System.Windows.Forms.RadioButton
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

End Class
End Namespace
