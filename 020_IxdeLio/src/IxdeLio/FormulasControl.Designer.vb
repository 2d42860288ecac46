Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormulasControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormulasControl))
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Addvariable = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.AvailableVariables = New System.Windows.Forms.ComboBox()
        Me.Label_Formula = New System.Windows.Forms.Label()
        Me.Label_AvailableVariables = New System.Windows.Forms.Label()
        Me.Label_FormulaInversa = New System.Windows.Forms.Label()
        Me.Label_AvailableVariables2 = New System.Windows.Forms.Label()
        Me.INVERSEFORMULA_CONTENT = New System.Windows.Forms.TextBox()
        Me.AvailableVariablesI = New System.Windows.Forms.ComboBox()
        Me.AddvariableI = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.FORMULA_CONTENT = New System.Windows.Forms.TextBox()
        Me.ReferenceList = New System.Windows.Forms.GroupBox()
        Me.FormulaRelatedObjectsList = New System.Windows.Forms.DataGridView()
        Me.Formula_Help_Group = New System.Windows.Forms.GroupBox()
        Me.Formula_Help = New System.Windows.Forms.Label()
        Me.Formulas_Navigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem1 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Formulas_Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Formulas_Navigator_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Formulas_Navigator_Elimina = New System.Windows.Forms.ToolStripButton()
        Me.Formulas_Navigator_EliminaInutilizzati = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Formula = New System.Windows.Forms.ToolStripTextBox()
        Me.Formula_DATAGRID = New System.Windows.Forms.DataGridView()
        Me.FormulaIDGroup = New System.Windows.Forms.GroupBox()
        Me.FormulaIDNameLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.BUTTON_CHANGEFormulaNAME = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.FORMULA_ID = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.FORMULA_NOTES = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainLayout.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.ReferenceList.SuspendLayout()
        CType(Me.FormulaRelatedObjectsList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Formula_Help_Group.SuspendLayout()
        CType(Me.Formulas_Navigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Formulas_Navigator.SuspendLayout()
        CType(Me.Formula_DATAGRID, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FormulaIDGroup.SuspendLayout()
        Me.FormulaIDNameLayout.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainLayout
        '
        Me.MainLayout.BackColor = System.Drawing.Color.White
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.TableLayoutPanel1, 0, 4)
        Me.MainLayout.Controls.Add(Me.ReferenceList, 0, 6)
        Me.MainLayout.Controls.Add(Me.Formula_Help_Group, 0, 3)
        Me.MainLayout.Controls.Add(Me.Formulas_Navigator, 0, 0)
        Me.MainLayout.Controls.Add(Me.Formula_DATAGRID, 0, 1)
        Me.MainLayout.Controls.Add(Me.FormulaIDGroup, 0, 2)
        Me.MainLayout.Controls.Add(Me.GroupBox2, 0, 5)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 7
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Size = New System.Drawing.Size(912, 555)
        Me.MainLayout.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel5, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_Formula, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_AvailableVariables, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_FormulaInversa, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_AvailableVariables2, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.INVERSEFORMULA_CONTENT, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.AvailableVariablesI, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.AddvariableI, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel6, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 250)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 1.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(906, 74)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Addvariable)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(423, 38)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(60, 35)
        Me.Panel2.TabIndex = 1
        '
        'Addvariable
        '
        Me.Addvariable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Addvariable.Location = New System.Drawing.Point(0, 0)
        Me.Addvariable.Margin = New System.Windows.Forms.Padding(1)
        Me.Addvariable.Name = "Addvariable"
        Me.Addvariable.Size = New System.Drawing.Size(60, 35)
        Me.Addvariable.TabIndex = 1
        Me.Addvariable.Text = "<-"
        Me.Addvariable.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.AvailableVariables)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(483, 38)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(423, 35)
        Me.Panel5.TabIndex = 2
        '
        'AvailableVariables
        '
        Me.AvailableVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AvailableVariables.FormattingEnabled = True
        Me.AvailableVariables.Location = New System.Drawing.Point(0, 0)
        Me.AvailableVariables.Name = "AvailableVariables"
        Me.AvailableVariables.Size = New System.Drawing.Size(423, 21)
        Me.AvailableVariables.Sorted = True
        Me.AvailableVariables.TabIndex = 2
        '
        'Label_Formula
        '
        Me.Label_Formula.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_Formula.Location = New System.Drawing.Point(3, 8)
        Me.Label_Formula.Name = "Label_Formula"
        Me.Label_Formula.Size = New System.Drawing.Size(417, 30)
        Me.Label_Formula.TabIndex = 0
        Me.Label_Formula.Tag = "LABEL_F_FORMULA"
        Me.Label_Formula.Text = "lf"
        Me.Label_Formula.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label_AvailableVariables
        '
        Me.Label_AvailableVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_AvailableVariables.Location = New System.Drawing.Point(486, 8)
        Me.Label_AvailableVariables.Name = "Label_AvailableVariables"
        Me.Label_AvailableVariables.Size = New System.Drawing.Size(417, 30)
        Me.Label_AvailableVariables.TabIndex = 1
        Me.Label_AvailableVariables.Tag = "LABEL_F_AVAILABLEVARIABLES"
        Me.Label_AvailableVariables.Text = "av"
        Me.Label_AvailableVariables.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label_FormulaInversa
        '
        Me.Label_FormulaInversa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_FormulaInversa.Location = New System.Drawing.Point(3, 74)
        Me.Label_FormulaInversa.Name = "Label_FormulaInversa"
        Me.Label_FormulaInversa.Size = New System.Drawing.Size(417, 1)
        Me.Label_FormulaInversa.TabIndex = 3
        Me.Label_FormulaInversa.Tag = "LABEL_C_INVERSEFORMULA"
        Me.Label_FormulaInversa.Text = "lf"
        Me.Label_FormulaInversa.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label_AvailableVariables2
        '
        Me.Label_AvailableVariables2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_AvailableVariables2.Location = New System.Drawing.Point(486, 74)
        Me.Label_AvailableVariables2.Name = "Label_AvailableVariables2"
        Me.Label_AvailableVariables2.Size = New System.Drawing.Size(417, 1)
        Me.Label_AvailableVariables2.TabIndex = 4
        Me.Label_AvailableVariables2.Tag = "LABEL_F_AVAILABLEVARIABLES"
        Me.Label_AvailableVariables2.Text = "av"
        Me.Label_AvailableVariables2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'INVERSEFORMULA_CONTENT
        '
        Me.INVERSEFORMULA_CONTENT.BackColor = System.Drawing.Color.White
        Me.INVERSEFORMULA_CONTENT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.INVERSEFORMULA_CONTENT.Location = New System.Drawing.Point(0, 76)
        Me.INVERSEFORMULA_CONTENT.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.INVERSEFORMULA_CONTENT.Name = "INVERSEFORMULA_CONTENT"
        Me.INVERSEFORMULA_CONTENT.Size = New System.Drawing.Size(423, 20)
        Me.INVERSEFORMULA_CONTENT.TabIndex = 5
        '
        'AvailableVariablesI
        '
        Me.AvailableVariablesI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AvailableVariablesI.FormattingEnabled = True
        Me.AvailableVariablesI.Location = New System.Drawing.Point(486, 77)
        Me.AvailableVariablesI.Name = "AvailableVariablesI"
        Me.AvailableVariablesI.Size = New System.Drawing.Size(417, 21)
        Me.AvailableVariablesI.Sorted = True
        Me.AvailableVariablesI.TabIndex = 7
        '
        'AddvariableI
        '
        Me.AddvariableI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AddvariableI.Location = New System.Drawing.Point(424, 75)
        Me.AddvariableI.Margin = New System.Windows.Forms.Padding(1)
        Me.AddvariableI.Name = "AddvariableI"
        Me.AddvariableI.Size = New System.Drawing.Size(58, 1)
        Me.AddvariableI.TabIndex = 6
        Me.AddvariableI.Text = "<-"
        Me.AddvariableI.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.FORMULA_CONTENT)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 38)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(423, 35)
        Me.Panel6.TabIndex = 0
        '
        'FORMULA_CONTENT
        '
        Me.FORMULA_CONTENT.BackColor = System.Drawing.Color.White
        Me.FORMULA_CONTENT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FORMULA_CONTENT.Location = New System.Drawing.Point(0, 0)
        Me.FORMULA_CONTENT.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.FORMULA_CONTENT.Name = "FORMULA_CONTENT"
        Me.FORMULA_CONTENT.Size = New System.Drawing.Size(423, 20)
        Me.FORMULA_CONTENT.TabIndex = 0
        '
        'ReferenceList
        '
        Me.ReferenceList.Controls.Add(Me.FormulaRelatedObjectsList)
        Me.ReferenceList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReferenceList.Location = New System.Drawing.Point(3, 410)
        Me.ReferenceList.Name = "ReferenceList"
        Me.ReferenceList.Size = New System.Drawing.Size(906, 142)
        Me.ReferenceList.TabIndex = 6
        Me.ReferenceList.TabStop = False
        Me.ReferenceList.Tag = "LABEL_C_FORMULARELATEDOBJECTS"
        Me.ReferenceList.Text = "REL OBJ"
        '
        'FormulaRelatedObjectsList
        '
        Me.FormulaRelatedObjectsList.AllowUserToAddRows = False
        Me.FormulaRelatedObjectsList.AllowUserToDeleteRows = False
        Me.FormulaRelatedObjectsList.AllowUserToResizeColumns = False
        Me.FormulaRelatedObjectsList.AllowUserToResizeRows = False
        Me.FormulaRelatedObjectsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.FormulaRelatedObjectsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.FormulaRelatedObjectsList.BackgroundColor = System.Drawing.Color.White
        Me.FormulaRelatedObjectsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.FormulaRelatedObjectsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FormulaRelatedObjectsList.Location = New System.Drawing.Point(3, 16)
        Me.FormulaRelatedObjectsList.Name = "FormulaRelatedObjectsList"
        Me.FormulaRelatedObjectsList.ReadOnly = True
        Me.FormulaRelatedObjectsList.RowHeadersVisible = False
        Me.FormulaRelatedObjectsList.RowTemplate.Height = 17
        Me.FormulaRelatedObjectsList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.FormulaRelatedObjectsList.Size = New System.Drawing.Size(900, 123)
        Me.FormulaRelatedObjectsList.StandardTab = True
        Me.FormulaRelatedObjectsList.TabIndex = 0
        '
        'Formula_Help_Group
        '
        Me.Formula_Help_Group.Controls.Add(Me.Formula_Help)
        Me.Formula_Help_Group.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Formula_Help_Group.Location = New System.Drawing.Point(3, 110)
        Me.Formula_Help_Group.Name = "Formula_Help_Group"
        Me.Formula_Help_Group.Size = New System.Drawing.Size(906, 134)
        Me.Formula_Help_Group.TabIndex = 4
        Me.Formula_Help_Group.TabStop = False
        Me.Formula_Help_Group.Tag = "LABEL_C_FORMULACONTENT"
        Me.Formula_Help_Group.Text = "FORMULACONTENT"
        '
        'Formula_Help
        '
        Me.Formula_Help.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Formula_Help.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Formula_Help.Location = New System.Drawing.Point(3, 16)
        Me.Formula_Help.Name = "Formula_Help"
        Me.Formula_Help.Size = New System.Drawing.Size(900, 115)
        Me.Formula_Help.TabIndex = 0
        '
        'Formulas_Navigator
        '
        Me.Formulas_Navigator.AddNewItem = Nothing
        Me.Formulas_Navigator.CountItem = Me.BindingNavigatorCountItem1
        Me.Formulas_Navigator.DeleteItem = Nothing
        Me.Formulas_Navigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Formulas_Navigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Formulas_Navigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem1, Me.BindingNavigatorMovePreviousItem1, Me.BindingNavigatorSeparator3, Me.Formulas_Navigator_text, Me.BindingNavigatorCountItem1, Me.BindingNavigatorSeparator4, Me.BindingNavigatorMoveNextItem1, Me.BindingNavigatorMoveLastItem1, Me.BindingNavigatorSeparator5, Me.Formulas_Navigator_Aggiungi, Me.Formulas_Navigator_Elimina, Me.Formulas_Navigator_EliminaInutilizzati, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Formula})
        Me.Formulas_Navigator.Location = New System.Drawing.Point(0, 0)
        Me.Formulas_Navigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem1
        Me.Formulas_Navigator.MoveLastItem = Me.BindingNavigatorMoveLastItem1
        Me.Formulas_Navigator.MoveNextItem = Me.BindingNavigatorMoveNextItem1
        Me.Formulas_Navigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem1
        Me.Formulas_Navigator.Name = "Formulas_Navigator"
        Me.Formulas_Navigator.PositionItem = Me.Formulas_Navigator_text
        Me.Formulas_Navigator.Size = New System.Drawing.Size(912, 35)
        Me.Formulas_Navigator.TabIndex = 1
        '
        'BindingNavigatorCountItem1
        '
        Me.BindingNavigatorCountItem1.Name = "BindingNavigatorCountItem1"
        Me.BindingNavigatorCountItem1.Size = New System.Drawing.Size(35, 32)
        Me.BindingNavigatorCountItem1.Text = "of {0}"
        Me.BindingNavigatorCountItem1.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem1
        '
        Me.BindingNavigatorMoveFirstItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem1.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem1.Name = "BindingNavigatorMoveFirstItem1"
        Me.BindingNavigatorMoveFirstItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMovePreviousItem1
        '
        Me.BindingNavigatorMovePreviousItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem1.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem1.Name = "BindingNavigatorMovePreviousItem1"
        Me.BindingNavigatorMovePreviousItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator3
        '
        Me.BindingNavigatorSeparator3.Name = "BindingNavigatorSeparator3"
        Me.BindingNavigatorSeparator3.Size = New System.Drawing.Size(6, 35)
        '
        'Formulas_Navigator_text
        '
        Me.Formulas_Navigator_text.AccessibleName = "Position"
        Me.Formulas_Navigator_text.AutoSize = False
        Me.Formulas_Navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Formulas_Navigator_text.Name = "Formulas_Navigator_text"
        Me.Formulas_Navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Formulas_Navigator_text.Text = "0"
        Me.Formulas_Navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator4
        '
        Me.BindingNavigatorSeparator4.Name = "BindingNavigatorSeparator4"
        Me.BindingNavigatorSeparator4.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorMoveNextItem1
        '
        Me.BindingNavigatorMoveNextItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem1.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem1.Name = "BindingNavigatorMoveNextItem1"
        Me.BindingNavigatorMoveNextItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMoveLastItem1
        '
        Me.BindingNavigatorMoveLastItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem1.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem1.Name = "BindingNavigatorMoveLastItem1"
        Me.BindingNavigatorMoveLastItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator5
        '
        Me.BindingNavigatorSeparator5.Name = "BindingNavigatorSeparator5"
        Me.BindingNavigatorSeparator5.Size = New System.Drawing.Size(6, 35)
        '
        'Formulas_Navigator_Aggiungi
        '
        Me.Formulas_Navigator_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Formulas_Navigator_Aggiungi.Image = CType(resources.GetObject("Formulas_Navigator_Aggiungi.Image"), System.Drawing.Image)
        Me.Formulas_Navigator_Aggiungi.Name = "Formulas_Navigator_Aggiungi"
        Me.Formulas_Navigator_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Formulas_Navigator_Aggiungi.Size = New System.Drawing.Size(23, 32)
        Me.Formulas_Navigator_Aggiungi.Text = "Add new"
        '
        'Formulas_Navigator_Elimina
        '
        Me.Formulas_Navigator_Elimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Formulas_Navigator_Elimina.Image = CType(resources.GetObject("Formulas_Navigator_Elimina.Image"), System.Drawing.Image)
        Me.Formulas_Navigator_Elimina.Name = "Formulas_Navigator_Elimina"
        Me.Formulas_Navigator_Elimina.RightToLeftAutoMirrorImage = True
        Me.Formulas_Navigator_Elimina.Size = New System.Drawing.Size(23, 32)
        Me.Formulas_Navigator_Elimina.Text = "Delete"
        '
        'Formulas_Navigator_EliminaInutilizzati
        '
        Me.Formulas_Navigator_EliminaInutilizzati.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Formulas_Navigator_EliminaInutilizzati.Image = CType(resources.GetObject("Formulas_Navigator_EliminaInutilizzati.Image"), System.Drawing.Image)
        Me.Formulas_Navigator_EliminaInutilizzati.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Formulas_Navigator_EliminaInutilizzati.Name = "Formulas_Navigator_EliminaInutilizzati"
        Me.Formulas_Navigator_EliminaInutilizzati.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = My.Resources.Resources.find_1196_16
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 32)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Formula
        '
        Me.RICERCATO_Formula.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Formula.Name = "RICERCATO_Formula"
        Me.RICERCATO_Formula.Size = New System.Drawing.Size(250, 35)
        '
        'Formula_DATAGRID
        '
        Me.Formula_DATAGRID.AllowUserToAddRows = False
        Me.Formula_DATAGRID.AllowUserToDeleteRows = False
        Me.Formula_DATAGRID.AllowUserToResizeColumns = False
        Me.Formula_DATAGRID.AllowUserToResizeRows = False
        Me.Formula_DATAGRID.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Formula_DATAGRID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Formula_DATAGRID.Location = New System.Drawing.Point(3, 38)
        Me.Formula_DATAGRID.Name = "Formula_DATAGRID"
        Me.Formula_DATAGRID.RowHeadersVisible = False
        Me.Formula_DATAGRID.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Formula_DATAGRID.Size = New System.Drawing.Size(906, 1)
        Me.Formula_DATAGRID.TabIndex = 3
        Me.Formula_DATAGRID.Visible = False
        '
        'FormulaIDGroup
        '
        Me.FormulaIDGroup.Controls.Add(Me.FormulaIDNameLayout)
        Me.FormulaIDGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FormulaIDGroup.Location = New System.Drawing.Point(3, 40)
        Me.FormulaIDGroup.Name = "FormulaIDGroup"
        Me.FormulaIDGroup.Size = New System.Drawing.Size(906, 64)
        Me.FormulaIDGroup.TabIndex = 2
        Me.FormulaIDGroup.TabStop = False
        Me.FormulaIDGroup.Tag = "LABEL_F_FORMULAID"
        Me.FormulaIDGroup.Text = "FORMULAID"
        '
        'FormulaIDNameLayout
        '
        Me.FormulaIDNameLayout.ColumnCount = 6
        Me.FormulaIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.FormulaIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.FormulaIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.FormulaIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.FormulaIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.FormulaIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.FormulaIDNameLayout.Controls.Add(Me.BUTTON_CHANGEFormulaNAME, 4, 0)
        Me.FormulaIDNameLayout.Controls.Add(Me.Panel4, 2, 0)
        Me.FormulaIDNameLayout.Controls.Add(Me.Panel3, 0, 0)
        Me.FormulaIDNameLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.FormulaIDNameLayout.Location = New System.Drawing.Point(3, 16)
        Me.FormulaIDNameLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.FormulaIDNameLayout.Name = "FormulaIDNameLayout"
        Me.FormulaIDNameLayout.RowCount = 1
        Me.FormulaIDNameLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FormulaIDNameLayout.Size = New System.Drawing.Size(900, 35)
        Me.FormulaIDNameLayout.TabIndex = 0
        '
        'BUTTON_CHANGEFormulaNAME
        '
        Me.BUTTON_CHANGEFormulaNAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BUTTON_CHANGEFormulaNAME.Location = New System.Drawing.Point(712, 0)
        Me.BUTTON_CHANGEFormulaNAME.Margin = New System.Windows.Forms.Padding(0)
        Me.BUTTON_CHANGEFormulaNAME.Name = "BUTTON_CHANGEFormulaNAME"
        Me.BUTTON_CHANGEFormulaNAME.Size = New System.Drawing.Size(177, 35)
        Me.BUTTON_CHANGEFormulaNAME.TabIndex = 10
        Me.BUTTON_CHANGEFormulaNAME.Tag = "BUTTON_CHANGEFORMULANAME"
        Me.BUTTON_CHANGEFormulaNAME.Text = "CHANGEFORMULANAME"
        Me.BUTTON_CHANGEFormulaNAME.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.FORMULA_ID)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(179, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(531, 35)
        Me.Panel4.TabIndex = 1
        '
        'FORMULA_ID
        '
        Me.FORMULA_ID.BackColor = System.Drawing.SystemColors.Control
        Me.FORMULA_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FORMULA_ID.Location = New System.Drawing.Point(0, 0)
        Me.FORMULA_ID.Margin = New System.Windows.Forms.Padding(0)
        Me.FORMULA_ID.Name = "FORMULA_ID"
        Me.FORMULA_ID.Size = New System.Drawing.Size(531, 35)
        Me.FORMULA_ID.TabIndex = 0
        Me.FORMULA_ID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(177, 35)
        Me.Panel3.TabIndex = 11
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.FORMULA_NOTES)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 330)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(906, 74)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "LABEL_C_NOTES"
        Me.GroupBox2.Text = "notes"
        '
        'FORMULA_NOTES
        '
        Me.FORMULA_NOTES.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FORMULA_NOTES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FORMULA_NOTES.Location = New System.Drawing.Point(3, 16)
        Me.FORMULA_NOTES.Multiline = True
        Me.FORMULA_NOTES.Name = "FORMULA_NOTES"
        Me.FORMULA_NOTES.Size = New System.Drawing.Size(900, 55)
        Me.FORMULA_NOTES.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(179, 25)
        Me.Panel1.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(0, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(179, 25)
        Me.Label8.TabIndex = 0
        Me.Label8.Tag = "LABEL_C_ID"
        Me.Label8.Text = "ID"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FormulasControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.MainLayout)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FormulasControl"
        Me.Size = New System.Drawing.Size(912, 555)
        Me.MainLayout.ResumeLayout(False)
        Me.MainLayout.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ReferenceList.ResumeLayout(False)
        CType(Me.FormulaRelatedObjectsList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Formula_Help_Group.ResumeLayout(False)
        CType(Me.Formulas_Navigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Formulas_Navigator.ResumeLayout(False)
        Me.Formulas_Navigator.PerformLayout()
        CType(Me.Formula_DATAGRID, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FormulaIDGroup.ResumeLayout(False)
        Me.FormulaIDNameLayout.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Formulas_Navigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Formulas_Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Formulas_Navigator_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents Formulas_Navigator_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents Formulas_Navigator_EliminaInutilizzati As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Formula As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FormulaIDGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FormulaIDNameLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents FORMULA_ID As System.Windows.Forms.Label
    Friend WithEvents BUTTON_CHANGEFormulaNAME As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Formula_Help_Group As System.Windows.Forms.GroupBox
    Friend WithEvents Formula_DATAGRID As System.Windows.Forms.DataGridView
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FORMULA_CONTENT As System.Windows.Forms.TextBox
    Friend WithEvents Addvariable As System.Windows.Forms.Button
    Friend WithEvents AvailableVariables As System.Windows.Forms.ComboBox
    Friend WithEvents Formula_Help As System.Windows.Forms.Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents FORMULA_NOTES As TextBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label_Formula As Label
    Friend WithEvents Label_AvailableVariables As Label
    Friend WithEvents Label_FormulaInversa As Label
    Friend WithEvents Label_AvailableVariables2 As Label
    Friend WithEvents INVERSEFORMULA_CONTENT As TextBox
    Friend WithEvents AvailableVariablesI As ComboBox
    Friend WithEvents AddvariableI As Button
    Friend WithEvents ReferenceList As GroupBox
    Friend WithEvents FormulaRelatedObjectsList As DataGridView
    Friend WithEvents Panel6 As Panel
    Friend WithEvents ToolTip1 As ToolTip
End Class
End Namespace
