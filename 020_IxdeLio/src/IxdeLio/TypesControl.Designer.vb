Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TypesControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TypesControl))
        Me.CalibrationDataGroup = New System.Windows.Forms.GroupBox()
        Me.TypesVarsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutCategoriaEstensione = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TYPE_CATEGORY_TRANSLATION = New System.Windows.Forms.Label()
        Me.customCalibrationExtensionLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.customCalibrationExtensionLabel = New System.Windows.Forms.Label()
        Me.TYPE_RELATEDEXTENSION = New System.Windows.Forms.TextBox()
        Me.LabelNotes = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TYPE_CATEGORY = New System.Windows.Forms.TextBox()
        Me.LabelCategory = New System.Windows.Forms.Label()
        Me.LabelID = New System.Windows.Forms.Label()
        Me.LabelAddress = New System.Windows.Forms.Label()
        Me.TYPE_MAXSIZE = New System.Windows.Forms.TextBox()
        Me.LayoutNomeDescrittore = New System.Windows.Forms.TableLayoutPanel()
        Me.RenameDescriptor = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TYPE_CODE = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TYPE_VARIABLENAME = New System.Windows.Forms.Label()
        Me.TYPE_ADDRESS = New System.Windows.Forms.Label()
        Me.AddressRangeError = New System.Windows.Forms.Label()
        Me.TYPE_NOTES = New System.Windows.Forms.TextBox()
        Me.LabelDescSelector = New System.Windows.Forms.Label()
        Me.selectordata = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelSelectorValue = New System.Windows.Forms.Label()
        Me.LabelSelectorSize = New System.Windows.Forms.Label()
        Me.LabelSelectorAddress = New System.Windows.Forms.Label()
        Me.TextSelectorSize = New System.Windows.Forms.ComboBox()
        Me.TextSelectorValue = New System.Windows.Forms.NumericUpDown()
        Me.TextSelectorAddress = New System.Windows.Forms.TextBox()
        Me.CalibrationSizeCalculatorLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CalibrationSizeCalculator = New System.Windows.Forms.Button()
        Me.UnreferencedVariablesLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.UnreferencedItemsWarning = New System.Windows.Forms.Label()
        Me.UnreferencedVariablesList = New System.Windows.Forms.Button()
        Me.LabelMaxSize = New System.Windows.Forms.Label()
        Me.LabelCalibrationSizeCalculator = New System.Windows.Forms.Label()
        Me.TypesNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Types_Navigator_Text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AggiungiNuovoDescrittore = New System.Windows.Forms.ToolStripButton()
        Me.DeleteDescriptor = New System.Windows.Forms.ToolStripButton()
        Me.FactoryNameButton = New System.Windows.Forms.ToolStripButton()
        Me.FactoryNameButton_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportaA2L = New System.Windows.Forms.ToolStripButton()
        Me.ImportDescriptor = New System.Windows.Forms.ToolStripButton()
        Me.EsportaADES = New System.Windows.Forms.ToolStripButton()
        Me.ExportDescriptorToCSVFile = New System.Windows.Forms.ToolStripButton()
        Me.TypesLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.DescriptorValidationStatusGroup = New System.Windows.Forms.GroupBox()
        Me.Descriptors = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.STATUS = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CalibrationDataGroup.SuspendLayout()
        Me.TypesVarsLayout.SuspendLayout()
        Me.LayoutCategoriaEstensione.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.customCalibrationExtensionLayout.SuspendLayout()
        Me.LayoutNomeDescrittore.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.selectordata.SuspendLayout()
        CType(Me.TextSelectorValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CalibrationSizeCalculatorLayout.SuspendLayout()
        Me.UnreferencedVariablesLayout.SuspendLayout()
        CType(Me.TypesNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TypesNavigator.SuspendLayout()
        Me.TypesLayout.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.DescriptorValidationStatusGroup.SuspendLayout()
        CType(Me.Descriptors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CalibrationDataGroup
        '
        Me.CalibrationDataGroup.Controls.Add(Me.TypesVarsLayout)
        Me.CalibrationDataGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationDataGroup.Location = New System.Drawing.Point(4, 40)
        Me.CalibrationDataGroup.Name = "CalibrationDataGroup"
        Me.CalibrationDataGroup.Size = New System.Drawing.Size(952, 379)
        Me.CalibrationDataGroup.TabIndex = 2
        Me.CalibrationDataGroup.TabStop = False
        '
        'TypesVarsLayout
        '
        Me.TypesVarsLayout.BackColor = System.Drawing.Color.Transparent
        Me.TypesVarsLayout.ColumnCount = 2
        Me.TypesVarsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.78996!))
        Me.TypesVarsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.21004!))
        Me.TypesVarsLayout.Controls.Add(Me.LayoutCategoriaEstensione, 1, 1)
        Me.TypesVarsLayout.Controls.Add(Me.LabelNotes, 0, 6)
        Me.TypesVarsLayout.Controls.Add(Me.Label1, 0, 10)
        Me.TypesVarsLayout.Controls.Add(Me.TYPE_CATEGORY, 1, 10)
        Me.TypesVarsLayout.Controls.Add(Me.LabelCategory, 0, 1)
        Me.TypesVarsLayout.Controls.Add(Me.LabelID, 0, 0)
        Me.TypesVarsLayout.Controls.Add(Me.LabelAddress, 0, 2)
        Me.TypesVarsLayout.Controls.Add(Me.TYPE_MAXSIZE, 1, 4)
        Me.TypesVarsLayout.Controls.Add(Me.LayoutNomeDescrittore, 1, 0)
        Me.TypesVarsLayout.Controls.Add(Me.TableLayoutPanel1, 1, 2)
        Me.TypesVarsLayout.Controls.Add(Me.AddressRangeError, 1, 7)
        Me.TypesVarsLayout.Controls.Add(Me.TYPE_NOTES, 1, 6)
        Me.TypesVarsLayout.Controls.Add(Me.LabelDescSelector, 0, 5)
        Me.TypesVarsLayout.Controls.Add(Me.selectordata, 1, 5)
        Me.TypesVarsLayout.Controls.Add(Me.CalibrationSizeCalculatorLayout, 1, 3)
        Me.TypesVarsLayout.Controls.Add(Me.UnreferencedVariablesLayout, 1, 8)
        Me.TypesVarsLayout.Controls.Add(Me.LabelMaxSize, 0, 4)
        Me.TypesVarsLayout.Controls.Add(Me.LabelCalibrationSizeCalculator, 0, 3)
        Me.TypesVarsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TypesVarsLayout.Location = New System.Drawing.Point(3, 16)
        Me.TypesVarsLayout.Name = "TypesVarsLayout"
        Me.TypesVarsLayout.RowCount = 11
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 98.0!))
        Me.TypesVarsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 12.0!))
        Me.TypesVarsLayout.Size = New System.Drawing.Size(946, 360)
        Me.TypesVarsLayout.TabIndex = 0
        '
        'LayoutCategoriaEstensione
        '
        Me.LayoutCategoriaEstensione.ColumnCount = 3
        Me.LayoutCategoriaEstensione.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutCategoriaEstensione.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 3.0!))
        Me.LayoutCategoriaEstensione.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.LayoutCategoriaEstensione.Controls.Add(Me.Panel3, 0, 0)
        Me.LayoutCategoriaEstensione.Controls.Add(Me.customCalibrationExtensionLayout, 2, 0)
        Me.LayoutCategoriaEstensione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutCategoriaEstensione.Location = New System.Drawing.Point(319, 30)
        Me.LayoutCategoriaEstensione.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutCategoriaEstensione.Name = "LayoutCategoriaEstensione"
        Me.LayoutCategoriaEstensione.RowCount = 1
        Me.LayoutCategoriaEstensione.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutCategoriaEstensione.Size = New System.Drawing.Size(627, 30)
        Me.LayoutCategoriaEstensione.TabIndex = 33
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TYPE_CATEGORY_TRANSLATION)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(374, 30)
        Me.Panel3.TabIndex = 11
        '
        'TYPE_CATEGORY_TRANSLATION
        '
        Me.TYPE_CATEGORY_TRANSLATION.BackColor = System.Drawing.SystemColors.Control
        Me.TYPE_CATEGORY_TRANSLATION.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TYPE_CATEGORY_TRANSLATION.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TYPE_CATEGORY_TRANSLATION.Location = New System.Drawing.Point(0, 0)
        Me.TYPE_CATEGORY_TRANSLATION.Margin = New System.Windows.Forms.Padding(0)
        Me.TYPE_CATEGORY_TRANSLATION.Name = "TYPE_CATEGORY_TRANSLATION"
        Me.TYPE_CATEGORY_TRANSLATION.Size = New System.Drawing.Size(374, 30)
        Me.TYPE_CATEGORY_TRANSLATION.TabIndex = 2
        Me.TYPE_CATEGORY_TRANSLATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'customCalibrationExtensionLayout
        '
        Me.customCalibrationExtensionLayout.ColumnCount = 2
        Me.customCalibrationExtensionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.customCalibrationExtensionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.customCalibrationExtensionLayout.Controls.Add(Me.customCalibrationExtensionLabel, 0, 0)
        Me.customCalibrationExtensionLayout.Controls.Add(Me.TYPE_RELATEDEXTENSION, 1, 0)
        Me.customCalibrationExtensionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.customCalibrationExtensionLayout.Location = New System.Drawing.Point(377, 0)
        Me.customCalibrationExtensionLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.customCalibrationExtensionLayout.Name = "customCalibrationExtensionLayout"
        Me.customCalibrationExtensionLayout.RowCount = 1
        Me.customCalibrationExtensionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.customCalibrationExtensionLayout.Size = New System.Drawing.Size(250, 30)
        Me.customCalibrationExtensionLayout.TabIndex = 12
        '
        'customCalibrationExtensionLabel
        '
        Me.customCalibrationExtensionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.customCalibrationExtensionLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.customCalibrationExtensionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.customCalibrationExtensionLabel.Location = New System.Drawing.Point(0, 0)
        Me.customCalibrationExtensionLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.customCalibrationExtensionLabel.Name = "customCalibrationExtensionLabel"
        Me.customCalibrationExtensionLabel.Size = New System.Drawing.Size(190, 30)
        Me.customCalibrationExtensionLabel.TabIndex = 13
        Me.customCalibrationExtensionLabel.Tag = "LABEL_C_CUSTOMCALIBRATIONEXTENSION"
        Me.customCalibrationExtensionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TYPE_RELATEDEXTENSION
        '
        Me.TYPE_RELATEDEXTENSION.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TYPE_RELATEDEXTENSION.BackColor = System.Drawing.SystemColors.Control
        Me.TYPE_RELATEDEXTENSION.Enabled = False
        Me.TYPE_RELATEDEXTENSION.Location = New System.Drawing.Point(193, 5)
        Me.TYPE_RELATEDEXTENSION.Name = "TYPE_RELATEDEXTENSION"
        Me.TYPE_RELATEDEXTENSION.ReadOnly = True
        Me.TYPE_RELATEDEXTENSION.Size = New System.Drawing.Size(54, 20)
        Me.TYPE_RELATEDEXTENSION.TabIndex = 12
        '
        'LabelNotes
        '
        Me.LabelNotes.AutoSize = True
        Me.LabelNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelNotes.Location = New System.Drawing.Point(3, 195)
        Me.LabelNotes.Name = "LabelNotes"
        Me.LabelNotes.Size = New System.Drawing.Size(313, 50)
        Me.LabelNotes.TabIndex = 7
        Me.LabelNotes.Tag = "LABEL_C_NOTES"
        Me.LabelNotes.Text = "TYPE_NOTES"
        Me.LabelNotes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(3, 459)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(313, 12)
        Me.Label1.TabIndex = 11
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TYPE_CATEGORY
        '
        Me.TYPE_CATEGORY.Location = New System.Drawing.Point(322, 462)
        Me.TYPE_CATEGORY.Name = "TYPE_CATEGORY"
        Me.TYPE_CATEGORY.ReadOnly = True
        Me.TYPE_CATEGORY.Size = New System.Drawing.Size(455, 20)
        Me.TYPE_CATEGORY.TabIndex = 12
        Me.TYPE_CATEGORY.TabStop = False
        '
        'LabelCategory
        '
        Me.LabelCategory.AutoSize = True
        Me.LabelCategory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelCategory.Location = New System.Drawing.Point(3, 30)
        Me.LabelCategory.Name = "LabelCategory"
        Me.LabelCategory.Size = New System.Drawing.Size(313, 30)
        Me.LabelCategory.TabIndex = 0
        Me.LabelCategory.Tag = "LABEL_C_CATEGORY"
        Me.LabelCategory.Text = "TYPE_CATEGORY"
        Me.LabelCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelID
        '
        Me.LabelID.AutoSize = True
        Me.LabelID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelID.Location = New System.Drawing.Point(3, 0)
        Me.LabelID.Name = "LabelID"
        Me.LabelID.Size = New System.Drawing.Size(313, 30)
        Me.LabelID.TabIndex = 0
        Me.LabelID.Tag = "LABEL_C_CALIBTYPEID"
        Me.LabelID.Text = "TYPE_ID"
        Me.LabelID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelAddress
        '
        Me.LabelAddress.AutoSize = True
        Me.LabelAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelAddress.Location = New System.Drawing.Point(3, 60)
        Me.LabelAddress.Name = "LabelAddress"
        Me.LabelAddress.Size = New System.Drawing.Size(313, 30)
        Me.LabelAddress.TabIndex = 2
        Me.LabelAddress.Tag = "LABEL_C_STARTADDRESS"
        Me.LabelAddress.Text = "TYPE_ADDRESS"
        Me.LabelAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TYPE_MAXSIZE
        '
        Me.TYPE_MAXSIZE.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TYPE_MAXSIZE.BackColor = System.Drawing.SystemColors.Window
        Me.TYPE_MAXSIZE.Location = New System.Drawing.Point(319, 132)
        Me.TYPE_MAXSIZE.Margin = New System.Windows.Forms.Padding(0)
        Me.TYPE_MAXSIZE.Name = "TYPE_MAXSIZE"
        Me.TYPE_MAXSIZE.Size = New System.Drawing.Size(627, 20)
        Me.TYPE_MAXSIZE.TabIndex = 5
        '
        'LayoutNomeDescrittore
        '
        Me.LayoutNomeDescrittore.ColumnCount = 3
        Me.LayoutNomeDescrittore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutNomeDescrittore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 3.0!))
        Me.LayoutNomeDescrittore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.LayoutNomeDescrittore.Controls.Add(Me.RenameDescriptor, 2, 0)
        Me.LayoutNomeDescrittore.Controls.Add(Me.Panel1, 0, 0)
        Me.LayoutNomeDescrittore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutNomeDescrittore.Location = New System.Drawing.Point(319, 0)
        Me.LayoutNomeDescrittore.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutNomeDescrittore.Name = "LayoutNomeDescrittore"
        Me.LayoutNomeDescrittore.RowCount = 1
        Me.LayoutNomeDescrittore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutNomeDescrittore.Size = New System.Drawing.Size(627, 30)
        Me.LayoutNomeDescrittore.TabIndex = 19
        '
        'RenameDescriptor
        '
        Me.RenameDescriptor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RenameDescriptor.Location = New System.Drawing.Point(377, 0)
        Me.RenameDescriptor.Margin = New System.Windows.Forms.Padding(0)
        Me.RenameDescriptor.Name = "RenameDescriptor"
        Me.RenameDescriptor.Size = New System.Drawing.Size(250, 30)
        Me.RenameDescriptor.TabIndex = 0
        Me.RenameDescriptor.Tag = "BUTTON_CHANGEDESCRIPTORNAME"
        Me.RenameDescriptor.Text = "changecalibrationname"
        Me.RenameDescriptor.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TYPE_CODE)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(374, 30)
        Me.Panel1.TabIndex = 11
        '
        'TYPE_CODE
        '
        Me.TYPE_CODE.BackColor = System.Drawing.SystemColors.Control
        Me.TYPE_CODE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TYPE_CODE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TYPE_CODE.Location = New System.Drawing.Point(0, 0)
        Me.TYPE_CODE.Name = "TYPE_CODE"
        Me.TYPE_CODE.Size = New System.Drawing.Size(374, 30)
        Me.TYPE_CODE.TabIndex = 0
        Me.TYPE_CODE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TYPE_VARIABLENAME, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TYPE_ADDRESS, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(319, 60)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(627, 30)
        Me.TableLayoutPanel1.TabIndex = 20
        '
        'TYPE_VARIABLENAME
        '
        Me.TYPE_VARIABLENAME.BackColor = System.Drawing.SystemColors.Control
        Me.TYPE_VARIABLENAME.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TYPE_VARIABLENAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TYPE_VARIABLENAME.Location = New System.Drawing.Point(191, 0)
        Me.TYPE_VARIABLENAME.Margin = New System.Windows.Forms.Padding(0)
        Me.TYPE_VARIABLENAME.Name = "TYPE_VARIABLENAME"
        Me.TYPE_VARIABLENAME.Size = New System.Drawing.Size(436, 30)
        Me.TYPE_VARIABLENAME.TabIndex = 1
        Me.TYPE_VARIABLENAME.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TYPE_ADDRESS
        '
        Me.TYPE_ADDRESS.BackColor = System.Drawing.SystemColors.Control
        Me.TYPE_ADDRESS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TYPE_ADDRESS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TYPE_ADDRESS.Location = New System.Drawing.Point(0, 0)
        Me.TYPE_ADDRESS.Margin = New System.Windows.Forms.Padding(0)
        Me.TYPE_ADDRESS.Name = "TYPE_ADDRESS"
        Me.TYPE_ADDRESS.Size = New System.Drawing.Size(186, 30)
        Me.TYPE_ADDRESS.TabIndex = 0
        Me.TYPE_ADDRESS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AddressRangeError
        '
        Me.AddressRangeError.AutoSize = True
        Me.AddressRangeError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AddressRangeError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddressRangeError.ForeColor = System.Drawing.Color.Red
        Me.AddressRangeError.Location = New System.Drawing.Point(322, 245)
        Me.AddressRangeError.Name = "AddressRangeError"
        Me.AddressRangeError.Size = New System.Drawing.Size(621, 58)
        Me.AddressRangeError.TabIndex = 9
        Me.AddressRangeError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TYPE_NOTES
        '
        Me.TYPE_NOTES.BackColor = System.Drawing.SystemColors.Control
        Me.TYPE_NOTES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TYPE_NOTES.Location = New System.Drawing.Point(319, 196)
        Me.TYPE_NOTES.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.TYPE_NOTES.Multiline = True
        Me.TYPE_NOTES.Name = "TYPE_NOTES"
        Me.TYPE_NOTES.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TYPE_NOTES.Size = New System.Drawing.Size(627, 49)
        Me.TYPE_NOTES.TabIndex = 8
        Me.TYPE_NOTES.Tag = ""
        '
        'LabelDescSelector
        '
        Me.LabelDescSelector.AutoSize = True
        Me.LabelDescSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelDescSelector.Location = New System.Drawing.Point(3, 160)
        Me.LabelDescSelector.Name = "LabelDescSelector"
        Me.LabelDescSelector.Size = New System.Drawing.Size(313, 35)
        Me.LabelDescSelector.TabIndex = 6
        Me.LabelDescSelector.Tag = "LABEL_C_SELECTOR"
        Me.LabelDescSelector.Text = "TYPE_SELECTOR"
        Me.LabelDescSelector.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'selectordata
        '
        Me.selectordata.ColumnCount = 6
        Me.selectordata.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.selectordata.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.selectordata.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.selectordata.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.selectordata.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.selectordata.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.selectordata.Controls.Add(Me.LabelSelectorValue, 4, 0)
        Me.selectordata.Controls.Add(Me.LabelSelectorSize, 2, 0)
        Me.selectordata.Controls.Add(Me.LabelSelectorAddress, 0, 0)
        Me.selectordata.Controls.Add(Me.TextSelectorSize, 3, 0)
        Me.selectordata.Controls.Add(Me.TextSelectorValue, 5, 0)
        Me.selectordata.Controls.Add(Me.TextSelectorAddress, 1, 0)
        Me.selectordata.Dock = System.Windows.Forms.DockStyle.Fill
        Me.selectordata.Location = New System.Drawing.Point(319, 160)
        Me.selectordata.Margin = New System.Windows.Forms.Padding(0)
        Me.selectordata.Name = "selectordata"
        Me.selectordata.RowCount = 1
        Me.selectordata.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.selectordata.Size = New System.Drawing.Size(627, 35)
        Me.selectordata.TabIndex = 26
        '
        'LabelSelectorValue
        '
        Me.LabelSelectorValue.AutoSize = True
        Me.LabelSelectorValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSelectorValue.Location = New System.Drawing.Point(441, 0)
        Me.LabelSelectorValue.Name = "LabelSelectorValue"
        Me.LabelSelectorValue.Size = New System.Drawing.Size(88, 35)
        Me.LabelSelectorValue.TabIndex = 4
        Me.LabelSelectorValue.Tag = "LABEL_C_VALUE"
        Me.LabelSelectorValue.Text = "VALUE"
        Me.LabelSelectorValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelSelectorSize
        '
        Me.LabelSelectorSize.AutoSize = True
        Me.LabelSelectorSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSelectorSize.Location = New System.Drawing.Point(253, 0)
        Me.LabelSelectorSize.Name = "LabelSelectorSize"
        Me.LabelSelectorSize.Size = New System.Drawing.Size(88, 35)
        Me.LabelSelectorSize.TabIndex = 2
        Me.LabelSelectorSize.Tag = "LABEL_C_SIZE"
        Me.LabelSelectorSize.Text = "SIZE"
        Me.LabelSelectorSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelSelectorAddress
        '
        Me.LabelSelectorAddress.AutoSize = True
        Me.LabelSelectorAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSelectorAddress.Location = New System.Drawing.Point(3, 0)
        Me.LabelSelectorAddress.Name = "LabelSelectorAddress"
        Me.LabelSelectorAddress.Size = New System.Drawing.Size(150, 35)
        Me.LabelSelectorAddress.TabIndex = 0
        Me.LabelSelectorAddress.Tag = "LABEL_C_OFFSETBYTE"
        Me.LabelSelectorAddress.Text = "ADDR"
        Me.LabelSelectorAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextSelectorSize
        '
        Me.TextSelectorSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextSelectorSize.BackColor = System.Drawing.SystemColors.Control
        Me.TextSelectorSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TextSelectorSize.Enabled = False
        Me.TextSelectorSize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TextSelectorSize.FormattingEnabled = True
        Me.TextSelectorSize.Items.AddRange(New Object() {"1", "2", "4"})
        Me.TextSelectorSize.Location = New System.Drawing.Point(344, 7)
        Me.TextSelectorSize.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.TextSelectorSize.Name = "TextSelectorSize"
        Me.TextSelectorSize.Size = New System.Drawing.Size(94, 21)
        Me.TextSelectorSize.TabIndex = 3
        Me.TextSelectorSize.Tag = "SelectorVariableSize"
        '
        'TextSelectorValue
        '
        Me.TextSelectorValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextSelectorValue.BackColor = System.Drawing.SystemColors.Control
        Me.TextSelectorValue.Enabled = False
        Me.TextSelectorValue.Location = New System.Drawing.Point(532, 8)
        Me.TextSelectorValue.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.TextSelectorValue.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.TextSelectorValue.Name = "TextSelectorValue"
        Me.TextSelectorValue.Size = New System.Drawing.Size(95, 20)
        Me.TextSelectorValue.TabIndex = 5
        Me.TextSelectorValue.Tag = "SelectorVariableValue"
        '
        'TextSelectorAddress
        '
        Me.TextSelectorAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextSelectorAddress.BackColor = System.Drawing.SystemColors.Control
        Me.TextSelectorAddress.Location = New System.Drawing.Point(156, 8)
        Me.TextSelectorAddress.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.TextSelectorAddress.Name = "TextSelectorAddress"
        Me.TextSelectorAddress.Size = New System.Drawing.Size(94, 20)
        Me.TextSelectorAddress.TabIndex = 1
        Me.TextSelectorAddress.Tag = "SelectorVariableOffset"
        '
        'CalibrationSizeCalculatorLayout
        '
        Me.CalibrationSizeCalculatorLayout.ColumnCount = 1
        Me.CalibrationSizeCalculatorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CalibrationSizeCalculatorLayout.Controls.Add(Me.CalibrationSizeCalculator, 0, 0)
        Me.CalibrationSizeCalculatorLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationSizeCalculatorLayout.Location = New System.Drawing.Point(319, 90)
        Me.CalibrationSizeCalculatorLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.CalibrationSizeCalculatorLayout.Name = "CalibrationSizeCalculatorLayout"
        Me.CalibrationSizeCalculatorLayout.RowCount = 1
        Me.CalibrationSizeCalculatorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CalibrationSizeCalculatorLayout.Size = New System.Drawing.Size(627, 35)
        Me.CalibrationSizeCalculatorLayout.TabIndex = 29
        '
        'CalibrationSizeCalculator
        '
        Me.CalibrationSizeCalculator.BackColor = System.Drawing.Color.Transparent
        Me.CalibrationSizeCalculator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationSizeCalculator.Location = New System.Drawing.Point(0, 1)
        Me.CalibrationSizeCalculator.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.CalibrationSizeCalculator.Name = "CalibrationSizeCalculator"
        Me.CalibrationSizeCalculator.Size = New System.Drawing.Size(627, 33)
        Me.CalibrationSizeCalculator.TabIndex = 0
        Me.CalibrationSizeCalculator.Tag = "BUTTON_RECALCULATEMAXCALIBRATIONSIZE"
        Me.CalibrationSizeCalculator.Text = "SC"
        Me.CalibrationSizeCalculator.UseVisualStyleBackColor = False
        Me.CalibrationSizeCalculator.Visible = False
        '
        'UnreferencedVariablesLayout
        '
        Me.UnreferencedVariablesLayout.ColumnCount = 2
        Me.UnreferencedVariablesLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.UnreferencedVariablesLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.UnreferencedVariablesLayout.Controls.Add(Me.UnreferencedItemsWarning, 0, 0)
        Me.UnreferencedVariablesLayout.Controls.Add(Me.UnreferencedVariablesList, 1, 0)
        Me.UnreferencedVariablesLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnreferencedVariablesLayout.Location = New System.Drawing.Point(319, 303)
        Me.UnreferencedVariablesLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.UnreferencedVariablesLayout.Name = "UnreferencedVariablesLayout"
        Me.UnreferencedVariablesLayout.RowCount = 1
        Me.UnreferencedVariablesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.UnreferencedVariablesLayout.Size = New System.Drawing.Size(627, 58)
        Me.UnreferencedVariablesLayout.TabIndex = 30
        '
        'UnreferencedItemsWarning
        '
        Me.UnreferencedItemsWarning.AutoSize = True
        Me.UnreferencedItemsWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnreferencedItemsWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.UnreferencedItemsWarning.Location = New System.Drawing.Point(3, 0)
        Me.UnreferencedItemsWarning.Name = "UnreferencedItemsWarning"
        Me.UnreferencedItemsWarning.Size = New System.Drawing.Size(501, 58)
        Me.UnreferencedItemsWarning.TabIndex = 10
        Me.UnreferencedItemsWarning.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UnreferencedVariablesList
        '
        Me.UnreferencedVariablesList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnreferencedVariablesList.Location = New System.Drawing.Point(510, 3)
        Me.UnreferencedVariablesList.Name = "UnreferencedVariablesList"
        Me.UnreferencedVariablesList.Size = New System.Drawing.Size(114, 52)
        Me.UnreferencedVariablesList.TabIndex = 11
        Me.UnreferencedVariablesList.Tag = "BUTTON_UNREFERENCEDVARIABLESDETAILS"
        Me.UnreferencedVariablesList.Text = "details"
        Me.UnreferencedVariablesList.UseVisualStyleBackColor = True
        '
        'LabelMaxSize
        '
        Me.LabelMaxSize.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelMaxSize.Location = New System.Drawing.Point(3, 125)
        Me.LabelMaxSize.Name = "LabelMaxSize"
        Me.LabelMaxSize.Size = New System.Drawing.Size(313, 25)
        Me.LabelMaxSize.TabIndex = 31
        Me.LabelMaxSize.Tag = "LABEL_C_DESCRIPTORMAXSIZE"
        Me.LabelMaxSize.Text = "TYPE_MAXSIZE"
        Me.LabelMaxSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelCalibrationSizeCalculator
        '
        Me.LabelCalibrationSizeCalculator.AutoSize = True
        Me.LabelCalibrationSizeCalculator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelCalibrationSizeCalculator.Location = New System.Drawing.Point(3, 90)
        Me.LabelCalibrationSizeCalculator.Name = "LabelCalibrationSizeCalculator"
        Me.LabelCalibrationSizeCalculator.Size = New System.Drawing.Size(313, 35)
        Me.LabelCalibrationSizeCalculator.TabIndex = 32
        Me.LabelCalibrationSizeCalculator.Text = "!"
        Me.LabelCalibrationSizeCalculator.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TypesNavigator
        '
        Me.TypesNavigator.AddNewItem = Nothing
        Me.TypesNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.TypesNavigator.DeleteItem = Nothing
        Me.TypesNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TypesNavigator.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.TypesNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.Types_Navigator_Text, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.AggiungiNuovoDescrittore, Me.DeleteDescriptor, Me.FactoryNameButton, Me.FactoryNameButton_Separator, Me.ImportaA2L, Me.ImportDescriptor, Me.EsportaADES, Me.ExportDescriptorToCSVFile})
        Me.TypesNavigator.Location = New System.Drawing.Point(1, 1)
        Me.TypesNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.TypesNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.TypesNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.TypesNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.TypesNavigator.Name = "TypesNavigator"
        Me.TypesNavigator.PositionItem = Me.Types_Navigator_Text
        Me.TypesNavigator.Size = New System.Drawing.Size(958, 25)
        Me.TypesNavigator.TabIndex = 0
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(35, 22)
        Me.BindingNavigatorCountItem.Text = "of {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'Types_Navigator_Text
        '
        Me.Types_Navigator_Text.AccessibleName = "Position"
        Me.Types_Navigator_Text.AutoSize = False
        Me.Types_Navigator_Text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Types_Navigator_Text.Name = "Types_Navigator_Text"
        Me.Types_Navigator_Text.Size = New System.Drawing.Size(50, 23)
        Me.Types_Navigator_Text.Text = "0"
        Me.Types_Navigator_Text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'AggiungiNuovoDescrittore
        '
        Me.AggiungiNuovoDescrittore.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AggiungiNuovoDescrittore.Image = My.Resources.Resources.aggiunta1
        Me.AggiungiNuovoDescrittore.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AggiungiNuovoDescrittore.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AggiungiNuovoDescrittore.Name = "AggiungiNuovoDescrittore"
        Me.AggiungiNuovoDescrittore.Size = New System.Drawing.Size(23, 22)
        '
        'DeleteDescriptor
        '
        Me.DeleteDescriptor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DeleteDescriptor.Image = CType(resources.GetObject("DeleteDescriptor.Image"), System.Drawing.Image)
        Me.DeleteDescriptor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DeleteDescriptor.Name = "DeleteDescriptor"
        Me.DeleteDescriptor.RightToLeftAutoMirrorImage = True
        Me.DeleteDescriptor.Size = New System.Drawing.Size(23, 22)
        Me.DeleteDescriptor.Text = "Delete"
        '
        'FactoryNameButton
        '
        Me.FactoryNameButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FactoryNameButton.Image = CType(resources.GetObject("FactoryNameButton.Image"), System.Drawing.Image)
        Me.FactoryNameButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FactoryNameButton.Name = "FactoryNameButton"
        Me.FactoryNameButton.Size = New System.Drawing.Size(26, 22)
        Me.FactoryNameButton.Tag = "CMD41"
        Me.FactoryNameButton.Text = "FN"
        Me.FactoryNameButton.Visible = False
        '
        'FactoryNameButton_Separator
        '
        Me.FactoryNameButton_Separator.Name = "FactoryNameButton_Separator"
        Me.FactoryNameButton_Separator.Size = New System.Drawing.Size(6, 25)
        Me.FactoryNameButton_Separator.Visible = False
        '
        'ImportaA2L
        '
        Me.ImportaA2L.Image = My.Resources.Resources.ASAM_16
        Me.ImportaA2L.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ImportaA2L.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ImportaA2L.Name = "ImportaA2L"
        Me.ImportaA2L.Size = New System.Drawing.Size(111, 22)
        Me.ImportaA2L.Text = "ImportFromA2L"
        '
        'ImportDescriptor
        '
        Me.ImportDescriptor.Image = My.Resources.Resources.openHS
        Me.ImportDescriptor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ImportDescriptor.Name = "ImportDescriptor"
        Me.ImportDescriptor.RightToLeftAutoMirrorImage = True
        Me.ImportDescriptor.Size = New System.Drawing.Size(116, 22)
        Me.ImportDescriptor.Text = "Import from .des"
        '
        'EsportaADES
        '
        Me.EsportaADES.Image = My.Resources.Resources.Salva2
        Me.EsportaADES.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EsportaADES.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EsportaADES.Name = "EsportaADES"
        Me.EsportaADES.Size = New System.Drawing.Size(91, 22)
        Me.EsportaADES.Tag = "CMD40"
        Me.EsportaADES.Text = "Save to .DES"
        Me.EsportaADES.Visible = False
        '
        'ExportDescriptorToCSVFile
        '
        Me.ExportDescriptorToCSVFile.Image = My.Resources.Resources.export_icon_16
        Me.ExportDescriptorToCSVFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ExportDescriptorToCSVFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportDescriptorToCSVFile.Name = "ExportDescriptorToCSVFile"
        Me.ExportDescriptorToCSVFile.Size = New System.Drawing.Size(92, 22)
        Me.ExportDescriptorToCSVFile.Tag = "CMD49"
        Me.ExportDescriptorToCSVFile.Text = "Save to .CSV"
        Me.ExportDescriptorToCSVFile.Visible = False
        '
        'TypesLayout
        '
        Me.TypesLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TypesLayout.ColumnCount = 1
        Me.TypesLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TypesLayout.Controls.Add(Me.CalibrationDataGroup, 0, 1)
        Me.TypesLayout.Controls.Add(Me.TypesNavigator, 0, 0)
        Me.TypesLayout.Controls.Add(Me.Panel2, 0, 2)
        Me.TypesLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TypesLayout.Location = New System.Drawing.Point(0, 0)
        Me.TypesLayout.Name = "TypesLayout"
        Me.TypesLayout.RowCount = 3
        Me.TypesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TypesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 385.0!))
        Me.TypesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TypesLayout.Size = New System.Drawing.Size(960, 746)
        Me.TypesLayout.TabIndex = 10
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.DescriptorValidationStatusGroup)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(4, 426)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(952, 316)
        Me.Panel2.TabIndex = 12
        '
        'DescriptorValidationStatusGroup
        '
        Me.DescriptorValidationStatusGroup.Controls.Add(Me.Descriptors)
        Me.DescriptorValidationStatusGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorValidationStatusGroup.Location = New System.Drawing.Point(0, 0)
        Me.DescriptorValidationStatusGroup.Name = "DescriptorValidationStatusGroup"
        Me.DescriptorValidationStatusGroup.Size = New System.Drawing.Size(952, 316)
        Me.DescriptorValidationStatusGroup.TabIndex = 0
        Me.DescriptorValidationStatusGroup.TabStop = False
        Me.DescriptorValidationStatusGroup.Tag = "LABEL_C_DESCRIPTORVALIDATIONSTATUS"
        Me.DescriptorValidationStatusGroup.Text = "d"
        '
        'Descriptors
        '
        Me.Descriptors.AllowUserToAddRows = False
        Me.Descriptors.AllowUserToDeleteRows = False
        Me.Descriptors.AllowUserToResizeColumns = False
        Me.Descriptors.AllowUserToResizeRows = False
        Me.Descriptors.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.Descriptors.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.Descriptors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Descriptors.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.STATUS})
        Me.Descriptors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Descriptors.Location = New System.Drawing.Point(3, 16)
        Me.Descriptors.MultiSelect = False
        Me.Descriptors.Name = "Descriptors"
        Me.Descriptors.ReadOnly = True
        Me.Descriptors.RowHeadersVisible = False
        Me.Descriptors.RowHeadersWidth = 62
        Me.Descriptors.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Descriptors.Size = New System.Drawing.Size(946, 297)
        Me.Descriptors.StandardTab = True
        Me.Descriptors.TabIndex = 0
        '
        'ID
        '
        Me.ID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ID.HeaderText = "id"
        Me.ID.MinimumWidth = 8
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'STATUS
        '
        Me.STATUS.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.STATUS.HeaderText = "s"
        Me.STATUS.MinimumWidth = 100
        Me.STATUS.Name = "STATUS"
        Me.STATUS.ReadOnly = True
        Me.STATUS.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.HeaderText = "id"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TypesControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.TypesLayout)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "TypesControl"
        Me.Size = New System.Drawing.Size(960, 746)
        Me.CalibrationDataGroup.ResumeLayout(False)
        Me.TypesVarsLayout.ResumeLayout(False)
        Me.TypesVarsLayout.PerformLayout()
        Me.LayoutCategoriaEstensione.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.customCalibrationExtensionLayout.ResumeLayout(False)
        Me.customCalibrationExtensionLayout.PerformLayout()
        Me.LayoutNomeDescrittore.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.selectordata.ResumeLayout(False)
        Me.selectordata.PerformLayout()
        CType(Me.TextSelectorValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CalibrationSizeCalculatorLayout.ResumeLayout(False)
        Me.UnreferencedVariablesLayout.ResumeLayout(False)
        Me.UnreferencedVariablesLayout.PerformLayout()
        CType(Me.TypesNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TypesNavigator.ResumeLayout(False)
        Me.TypesNavigator.PerformLayout()
        Me.TypesLayout.ResumeLayout(False)
        Me.TypesLayout.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.DescriptorValidationStatusGroup.ResumeLayout(False)
        CType(Me.Descriptors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CalibrationDataGroup As GroupBox
    Friend WithEvents TypesVarsLayout As TableLayoutPanel
    Friend WithEvents LabelAddress As Label
    Friend WithEvents LabelID As Label
    Friend WithEvents TYPE_CODE As Label
    Friend WithEvents TYPE_ADDRESS As Label
    Friend WithEvents TypesNavigator As BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As ToolStripSeparator
    Friend WithEvents Types_Navigator_Text As ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As ToolStripSeparator
    Friend WithEvents ImportDescriptor As ToolStripButton
    Friend WithEvents DeleteDescriptor As ToolStripButton
    Friend WithEvents FactoryNameButton As ToolStripButton
    Friend WithEvents EsportaADES As ToolStripButton
    Friend WithEvents TypesLayout As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents RenameDescriptor As Button
    Friend WithEvents AggiungiNuovoDescrittore As ToolStripButton
    Friend WithEvents FactoryNameButton_Separator As ToolStripSeparator
    Friend WithEvents LabelCategory As Label
    Friend WithEvents TYPE_MAXSIZE As TextBox
    Friend WithEvents LayoutNomeDescrittore As TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TYPE_VARIABLENAME As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents AddressRangeError As Label
    Friend WithEvents ExportDescriptorToCSVFile As ToolStripButton
    Friend WithEvents TYPE_CATEGORY As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents UnreferencedItemsWarning As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents DescriptorValidationStatusGroup As GroupBox
    Friend WithEvents Descriptors As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents STATUS As DataGridViewImageColumn
    Friend WithEvents LabelNotes As Label
    Friend WithEvents TYPE_NOTES As TextBox
    Friend WithEvents LabelDescSelector As Label
    Friend WithEvents selectordata As TableLayoutPanel
    Friend WithEvents LabelSelectorValue As Label
    Friend WithEvents LabelSelectorSize As Label
    Friend WithEvents LabelSelectorAddress As Label
    Friend WithEvents TextSelectorAddress As TextBox
    Friend WithEvents TextSelectorSize As ComboBox
    Friend WithEvents TextSelectorValue As NumericUpDown
    Friend WithEvents CalibrationSizeCalculator As Button
    Friend WithEvents CalibrationSizeCalculatorLayout As TableLayoutPanel
    Friend WithEvents UnreferencedVariablesList As Button
    Public WithEvents UnreferencedVariablesLayout As TableLayoutPanel
    Friend WithEvents LabelMaxSize As Label
    Friend WithEvents LabelCalibrationSizeCalculator As Label
    Friend WithEvents ImportaA2L As ToolStripButton
    Friend WithEvents LayoutCategoriaEstensione As TableLayoutPanel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents TYPE_CATEGORY_TRANSLATION As Label
    Friend WithEvents TYPE_RELATEDEXTENSION As TextBox
    Friend WithEvents customCalibrationExtensionLayout As TableLayoutPanel
    Friend WithEvents customCalibrationExtensionLabel As Label
End Class
End Namespace
