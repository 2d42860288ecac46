Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LimitsControl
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LimitsControl))
        Me.LayOut_Main = New System.Windows.Forms.TableLayoutPanel()
        Me.LIMITS_NameAndDescriptionLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.panel200 = New System.Windows.Forms.Panel()
        Me.LIMITS_DESCRIPTION = New System.Windows.Forms.TextBox()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.LABEL_C_NAMES = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.LIMITS_NAME = New System.Windows.Forms.TextBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.LABEL_C_DESCRIPTIONS = New System.Windows.Forms.Label()
        Me.LimitsIDSLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel62 = New System.Windows.Forms.Panel()
        Me.LIMITS_TYPES_LIST = New System.Windows.Forms.ComboBox()
        Me.Panel59 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel60 = New System.Windows.Forms.Panel()
        Me.LIMITS_FACTORYNAME = New System.Windows.Forms.TextBox()
        Me.Panel61 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.OpenVarLabel = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.OpenVariable = New System.Windows.Forms.CheckBox()
        Me.LimitsCoordLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel63 = New System.Windows.Forms.Panel()
        Me.Panel64 = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Panel65 = New System.Windows.Forms.Panel()
        Me.LIMITS_ADDRESS = New System.Windows.Forms.TextBox()
        Me.Panel66 = New System.Windows.Forms.Panel()
        Me.Panel69 = New System.Windows.Forms.Panel()
        Me.OffsetLabel = New System.Windows.Forms.Label()
        Me.Panel70 = New System.Windows.Forms.Panel()
        Me.LIMITS_OFFSETBYTES = New System.Windows.Forms.TextBox()
        Me.Panel71 = New System.Windows.Forms.Panel()
        Me.ByteLabel = New System.Windows.Forms.Label()
        Me.Panel72 = New System.Windows.Forms.Panel()
        Me.LIMITS_NBYTE = New System.Windows.Forms.TextBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Limits_GroupsLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel81 = New System.Windows.Forms.Panel()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Panel79 = New System.Windows.Forms.Panel()
        Me.LIMITS_AggiungiLinkAGruppo = New System.Windows.Forms.Button()
        Me.LIMITS_EliminaLinkAGruppo = New System.Windows.Forms.Button()
        Me.Panel80 = New System.Windows.Forms.Panel()
        Me.Limits_AvailableGroups = New System.Windows.Forms.DataGridView()
        Me.Panel82 = New System.Windows.Forms.Panel()
        Me.Limits_Groups = New System.Windows.Forms.DataGridView()
        Me.Panel83 = New System.Windows.Forms.Panel()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Panel84 = New System.Windows.Forms.Panel()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.LimitsFormatLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel94 = New System.Windows.Forms.Panel()
        Me.LIMITS_UNIT = New System.Windows.Forms.TextBox()
        Me.Panel95 = New System.Windows.Forms.Panel()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Panel96 = New System.Windows.Forms.Panel()
        Me.LIMITS_FORMAT = New System.Windows.Forms.TextBox()
        Me.Panel97 = New System.Windows.Forms.Panel()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.LimitsMinMaxLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel86 = New System.Windows.Forms.Panel()
        Me.LIMITS_MAXEDIT = New System.Windows.Forms.TextBox()
        Me.Panel87 = New System.Windows.Forms.Panel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Panel88 = New System.Windows.Forms.Panel()
        Me.LIMITS_MINEDIT = New System.Windows.Forms.TextBox()
        Me.Panel89 = New System.Windows.Forms.Panel()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.LimitsCoeffLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel85 = New System.Windows.Forms.Panel()
        Me.LIMITS_ZNUM2 = New System.Windows.Forms.TextBox()
        Me.Panel78 = New System.Windows.Forms.Panel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Panel77 = New System.Windows.Forms.Panel()
        Me.LIMITS_ZNUM1 = New System.Windows.Forms.TextBox()
        Me.Panel76 = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Panel75 = New System.Windows.Forms.Panel()
        Me.LIMITS_XDEN2 = New System.Windows.Forms.TextBox()
        Me.Panel74 = New System.Windows.Forms.Panel()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Panel73 = New System.Windows.Forms.Panel()
        Me.LIMITS_XDEN1 = New System.Windows.Forms.TextBox()
        Me.Panel68 = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Limits_Navigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem3 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem3 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem3 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.Limits_navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem3 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem3 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.Limits_Pulsante_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Limits_pulsante_Esporta = New System.Windows.Forms.ToolStripButton()
        Me.DeleteLimitsButton = New System.Windows.Forms.ToolStripButton()
        Me.Limits_Pulsante_validazione = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Limit = New System.Windows.Forms.ToolStripTextBox()
        Me.tuttiGB = New System.Windows.Forms.GroupBox()
        Me.LIMITS_ALL = New System.Windows.Forms.DataGridView()
        Me.LayOut_Main.SuspendLayout()
        Me.LIMITS_NameAndDescriptionLayout.SuspendLayout()
        Me.panel200.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.LimitsIDSLayout.SuspendLayout()
        Me.Panel62.SuspendLayout()
        Me.Panel59.SuspendLayout()
        Me.Panel60.SuspendLayout()
        Me.Panel61.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.LimitsCoordLayout.SuspendLayout()
        Me.Panel64.SuspendLayout()
        Me.Panel65.SuspendLayout()
        Me.Panel69.SuspendLayout()
        Me.Panel70.SuspendLayout()
        Me.Panel71.SuspendLayout()
        Me.Panel72.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.Limits_GroupsLayOut.SuspendLayout()
        Me.Panel81.SuspendLayout()
        Me.Panel79.SuspendLayout()
        Me.Panel80.SuspendLayout()
        CType(Me.Limits_AvailableGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel82.SuspendLayout()
        CType(Me.Limits_Groups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel83.SuspendLayout()
        Me.Panel84.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.LimitsFormatLayout.SuspendLayout()
        Me.Panel94.SuspendLayout()
        Me.Panel95.SuspendLayout()
        Me.Panel96.SuspendLayout()
        Me.Panel97.SuspendLayout()
        Me.LimitsMinMaxLayout.SuspendLayout()
        Me.Panel86.SuspendLayout()
        Me.Panel87.SuspendLayout()
        Me.Panel88.SuspendLayout()
        Me.Panel89.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.LimitsCoeffLayout.SuspendLayout()
        Me.Panel85.SuspendLayout()
        Me.Panel78.SuspendLayout()
        Me.Panel77.SuspendLayout()
        Me.Panel76.SuspendLayout()
        Me.Panel75.SuspendLayout()
        Me.Panel74.SuspendLayout()
        Me.Panel73.SuspendLayout()
        Me.Panel68.SuspendLayout()
        CType(Me.Limits_Navigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Limits_Navigator.SuspendLayout()
        Me.tuttiGB.SuspendLayout()
        CType(Me.LIMITS_ALL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayOut_Main
        '
        Me.LayOut_Main.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.LayOut_Main.ColumnCount = 1
        Me.LayOut_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOut_Main.Controls.Add(Me.LIMITS_NameAndDescriptionLayout, 0, 3)
        Me.LayOut_Main.Controls.Add(Me.LimitsIDSLayout, 0, 2)
        Me.LayOut_Main.Controls.Add(Me.LimitsCoordLayout, 0, 4)
        Me.LayOut_Main.Controls.Add(Me.GroupBox8, 0, 5)
        Me.LayOut_Main.Controls.Add(Me.GroupBox9, 0, 6)
        Me.LayOut_Main.Controls.Add(Me.GroupBox10, 0, 7)
        Me.LayOut_Main.Controls.Add(Me.Limits_Navigator, 0, 0)
        Me.LayOut_Main.Controls.Add(Me.tuttiGB, 0, 1)
        Me.LayOut_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOut_Main.Location = New System.Drawing.Point(0, 0)
        Me.LayOut_Main.Name = "LayOut_Main"
        Me.LayOut_Main.RowCount = 8
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.LayOut_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.LayOut_Main.Size = New System.Drawing.Size(682, 562)
        Me.LayOut_Main.TabIndex = 3
        '
        'LIMITS_NameAndDescriptionLayout
        '
        Me.LIMITS_NameAndDescriptionLayout.ColumnCount = 4
        Me.LIMITS_NameAndDescriptionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LIMITS_NameAndDescriptionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.LIMITS_NameAndDescriptionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LIMITS_NameAndDescriptionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LIMITS_NameAndDescriptionLayout.Controls.Add(Me.panel200, 3, 0)
        Me.LIMITS_NameAndDescriptionLayout.Controls.Add(Me.Panel10, 0, 0)
        Me.LIMITS_NameAndDescriptionLayout.Controls.Add(Me.Panel11, 1, 0)
        Me.LIMITS_NameAndDescriptionLayout.Controls.Add(Me.Panel12, 2, 0)
        Me.LIMITS_NameAndDescriptionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_NameAndDescriptionLayout.Location = New System.Drawing.Point(3, 219)
        Me.LIMITS_NameAndDescriptionLayout.Margin = New System.Windows.Forms.Padding(2)
        Me.LIMITS_NameAndDescriptionLayout.Name = "LIMITS_NameAndDescriptionLayout"
        Me.LIMITS_NameAndDescriptionLayout.RowCount = 1
        Me.LIMITS_NameAndDescriptionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LIMITS_NameAndDescriptionLayout.Size = New System.Drawing.Size(676, 26)
        Me.LIMITS_NameAndDescriptionLayout.TabIndex = 14
        '
        'panel200
        '
        Me.panel200.Controls.Add(Me.LIMITS_DESCRIPTION)
        Me.panel200.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel200.Location = New System.Drawing.Point(337, 0)
        Me.panel200.Margin = New System.Windows.Forms.Padding(0)
        Me.panel200.Name = "panel200"
        Me.panel200.Size = New System.Drawing.Size(339, 26)
        Me.panel200.TabIndex = 3
        '
        'LIMITS_DESCRIPTION
        '
        Me.LIMITS_DESCRIPTION.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_DESCRIPTION.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_DESCRIPTION.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_DESCRIPTION.Name = "LIMITS_DESCRIPTION"
        Me.LIMITS_DESCRIPTION.Size = New System.Drawing.Size(339, 20)
        Me.LIMITS_DESCRIPTION.TabIndex = 1
        Me.LIMITS_DESCRIPTION.TabStop = False
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.LABEL_C_NAMES)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(0, 0)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(84, 26)
        Me.Panel10.TabIndex = 0
        '
        'LABEL_C_NAMES
        '
        Me.LABEL_C_NAMES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_C_NAMES.Location = New System.Drawing.Point(0, 0)
        Me.LABEL_C_NAMES.Name = "LABEL_C_NAMES"
        Me.LABEL_C_NAMES.Size = New System.Drawing.Size(84, 26)
        Me.LABEL_C_NAMES.TabIndex = 0
        Me.LABEL_C_NAMES.Tag = "LABEL_C_NAMES"
        Me.LABEL_C_NAMES.Text = "LABEL_C_NAMES"
        Me.LABEL_C_NAMES.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.LIMITS_NAME)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Location = New System.Drawing.Point(84, 0)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(169, 26)
        Me.Panel11.TabIndex = 1
        '
        'LIMITS_NAME
        '
        Me.LIMITS_NAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_NAME.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_NAME.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_NAME.Name = "LIMITS_NAME"
        Me.LIMITS_NAME.Size = New System.Drawing.Size(169, 20)
        Me.LIMITS_NAME.TabIndex = 0
        Me.LIMITS_NAME.TabStop = False
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.LABEL_C_DESCRIPTIONS)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(253, 0)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(84, 26)
        Me.Panel12.TabIndex = 2
        '
        'LABEL_C_DESCRIPTIONS
        '
        Me.LABEL_C_DESCRIPTIONS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_C_DESCRIPTIONS.Location = New System.Drawing.Point(0, 0)
        Me.LABEL_C_DESCRIPTIONS.Name = "LABEL_C_DESCRIPTIONS"
        Me.LABEL_C_DESCRIPTIONS.Size = New System.Drawing.Size(84, 26)
        Me.LABEL_C_DESCRIPTIONS.TabIndex = 1
        Me.LABEL_C_DESCRIPTIONS.Tag = "LABEL_C_DESCRIPTIONS"
        Me.LABEL_C_DESCRIPTIONS.Text = "LABEL_C_DESCRIPTIONS"
        Me.LABEL_C_DESCRIPTIONS.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LimitsIDSLayout
        '
        Me.LimitsIDSLayout.ColumnCount = 6
        Me.LimitsIDSLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsIDSLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.LimitsIDSLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsIDSLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.LimitsIDSLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsIDSLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsIDSLayout.Controls.Add(Me.Panel62, 3, 0)
        Me.LimitsIDSLayout.Controls.Add(Me.Panel59, 0, 0)
        Me.LimitsIDSLayout.Controls.Add(Me.Panel60, 1, 0)
        Me.LimitsIDSLayout.Controls.Add(Me.Panel61, 2, 0)
        Me.LimitsIDSLayout.Controls.Add(Me.Panel1, 4, 0)
        Me.LimitsIDSLayout.Controls.Add(Me.Panel2, 5, 0)
        Me.LimitsIDSLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LimitsIDSLayout.Location = New System.Drawing.Point(3, 188)
        Me.LimitsIDSLayout.Margin = New System.Windows.Forms.Padding(2)
        Me.LimitsIDSLayout.Name = "LimitsIDSLayout"
        Me.LimitsIDSLayout.RowCount = 1
        Me.LimitsIDSLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LimitsIDSLayout.Size = New System.Drawing.Size(676, 26)
        Me.LimitsIDSLayout.TabIndex = 1
        '
        'Panel62
        '
        Me.Panel62.Controls.Add(Me.LIMITS_TYPES_LIST)
        Me.Panel62.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel62.Location = New System.Drawing.Point(337, 0)
        Me.Panel62.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel62.Name = "Panel62"
        Me.Panel62.Size = New System.Drawing.Size(169, 26)
        Me.Panel62.TabIndex = 3
        '
        'LIMITS_TYPES_LIST
        '
        Me.LIMITS_TYPES_LIST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_TYPES_LIST.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LIMITS_TYPES_LIST.Enabled = False
        Me.LIMITS_TYPES_LIST.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LIMITS_TYPES_LIST.FormattingEnabled = True
        Me.LIMITS_TYPES_LIST.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_TYPES_LIST.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_TYPES_LIST.Name = "LIMITS_TYPES_LIST"
        Me.LIMITS_TYPES_LIST.Size = New System.Drawing.Size(169, 21)
        Me.LIMITS_TYPES_LIST.TabIndex = 1
        '
        'Panel59
        '
        Me.Panel59.Controls.Add(Me.Label11)
        Me.Panel59.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel59.Location = New System.Drawing.Point(0, 0)
        Me.Panel59.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel59.Name = "Panel59"
        Me.Panel59.Size = New System.Drawing.Size(84, 26)
        Me.Panel59.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(84, 26)
        Me.Label11.TabIndex = 0
        Me.Label11.Tag = "LABEL_C_FACTORYNAME"
        Me.Label11.Text = "FactoryName"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel60
        '
        Me.Panel60.Controls.Add(Me.LIMITS_FACTORYNAME)
        Me.Panel60.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel60.Location = New System.Drawing.Point(84, 0)
        Me.Panel60.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel60.Name = "Panel60"
        Me.Panel60.Size = New System.Drawing.Size(169, 26)
        Me.Panel60.TabIndex = 1
        '
        'LIMITS_FACTORYNAME
        '
        Me.LIMITS_FACTORYNAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_FACTORYNAME.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_FACTORYNAME.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_FACTORYNAME.Name = "LIMITS_FACTORYNAME"
        Me.LIMITS_FACTORYNAME.ReadOnly = True
        Me.LIMITS_FACTORYNAME.Size = New System.Drawing.Size(169, 20)
        Me.LIMITS_FACTORYNAME.TabIndex = 0
        Me.LIMITS_FACTORYNAME.TabStop = False
        '
        'Panel61
        '
        Me.Panel61.Controls.Add(Me.Label18)
        Me.Panel61.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel61.Location = New System.Drawing.Point(253, 0)
        Me.Panel61.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel61.Name = "Panel61"
        Me.Panel61.Size = New System.Drawing.Size(84, 26)
        Me.Panel61.TabIndex = 2
        '
        'Label18
        '
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label18.Location = New System.Drawing.Point(0, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(84, 26)
        Me.Label18.TabIndex = 1
        Me.Label18.Tag = "LABEL_C_TYPE"
        Me.Label18.Text = "TYPE"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.OpenVarLabel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(506, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(84, 26)
        Me.Panel1.TabIndex = 4
        '
        'OpenVarLabel
        '
        Me.OpenVarLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OpenVarLabel.Location = New System.Drawing.Point(0, 0)
        Me.OpenVarLabel.Name = "OpenVarLabel"
        Me.OpenVarLabel.Size = New System.Drawing.Size(84, 26)
        Me.OpenVarLabel.TabIndex = 2
        Me.OpenVarLabel.Tag = "LABEL_C_OPENVARIABLE"
        Me.OpenVarLabel.Text = "open"
        Me.OpenVarLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.OpenVariable)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(590, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(86, 26)
        Me.Panel2.TabIndex = 5
        '
        'OpenVariable
        '
        Me.OpenVariable.AutoSize = True
        Me.OpenVariable.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.OpenVariable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OpenVariable.Location = New System.Drawing.Point(0, 0)
        Me.OpenVariable.Name = "OpenVariable"
        Me.OpenVariable.Size = New System.Drawing.Size(86, 26)
        Me.OpenVariable.TabIndex = 3
        Me.OpenVariable.Tag = "Open"
        Me.OpenVariable.UseVisualStyleBackColor = True
        '
        'LimitsCoordLayout
        '
        Me.LimitsCoordLayout.ColumnCount = 8
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoordLayout.Controls.Add(Me.Panel63, 3, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel64, 0, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel65, 1, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel66, 2, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel69, 4, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel70, 5, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel71, 6, 0)
        Me.LimitsCoordLayout.Controls.Add(Me.Panel72, 7, 0)
        Me.LimitsCoordLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LimitsCoordLayout.Location = New System.Drawing.Point(3, 250)
        Me.LimitsCoordLayout.Margin = New System.Windows.Forms.Padding(2)
        Me.LimitsCoordLayout.Name = "LimitsCoordLayout"
        Me.LimitsCoordLayout.RowCount = 1
        Me.LimitsCoordLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LimitsCoordLayout.Size = New System.Drawing.Size(676, 26)
        Me.LimitsCoordLayout.TabIndex = 2
        '
        'Panel63
        '
        Me.Panel63.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel63.Location = New System.Drawing.Point(252, 0)
        Me.Panel63.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel63.Name = "Panel63"
        Me.Panel63.Size = New System.Drawing.Size(84, 26)
        Me.Panel63.TabIndex = 3
        '
        'Panel64
        '
        Me.Panel64.Controls.Add(Me.Label20)
        Me.Panel64.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel64.Location = New System.Drawing.Point(0, 0)
        Me.Panel64.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel64.Name = "Panel64"
        Me.Panel64.Size = New System.Drawing.Size(84, 26)
        Me.Panel64.TabIndex = 0
        '
        'Label20
        '
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Location = New System.Drawing.Point(0, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(84, 26)
        Me.Label20.TabIndex = 0
        Me.Label20.Tag = "LABEL_C_ADDRESS"
        Me.Label20.Text = "ADDRESS"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel65
        '
        Me.Panel65.Controls.Add(Me.LIMITS_ADDRESS)
        Me.Panel65.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel65.Location = New System.Drawing.Point(84, 0)
        Me.Panel65.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel65.Name = "Panel65"
        Me.Panel65.Size = New System.Drawing.Size(84, 26)
        Me.Panel65.TabIndex = 1
        '
        'LIMITS_ADDRESS
        '
        Me.LIMITS_ADDRESS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_ADDRESS.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_ADDRESS.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_ADDRESS.Name = "LIMITS_ADDRESS"
        Me.LIMITS_ADDRESS.ReadOnly = True
        Me.LIMITS_ADDRESS.Size = New System.Drawing.Size(84, 20)
        Me.LIMITS_ADDRESS.TabIndex = 0
        Me.LIMITS_ADDRESS.TabStop = False
        '
        'Panel66
        '
        Me.Panel66.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel66.Location = New System.Drawing.Point(168, 0)
        Me.Panel66.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel66.Name = "Panel66"
        Me.Panel66.Size = New System.Drawing.Size(84, 26)
        Me.Panel66.TabIndex = 2
        '
        'Panel69
        '
        Me.Panel69.Controls.Add(Me.OffsetLabel)
        Me.Panel69.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel69.Location = New System.Drawing.Point(336, 0)
        Me.Panel69.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel69.Name = "Panel69"
        Me.Panel69.Size = New System.Drawing.Size(84, 26)
        Me.Panel69.TabIndex = 14
        '
        'OffsetLabel
        '
        Me.OffsetLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OffsetLabel.Location = New System.Drawing.Point(0, 0)
        Me.OffsetLabel.Name = "OffsetLabel"
        Me.OffsetLabel.Size = New System.Drawing.Size(84, 26)
        Me.OffsetLabel.TabIndex = 1
        Me.OffsetLabel.Tag = "LABEL_C_OFFSETBYTE"
        Me.OffsetLabel.Text = "OFFSET"
        Me.OffsetLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel70
        '
        Me.Panel70.Controls.Add(Me.LIMITS_OFFSETBYTES)
        Me.Panel70.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel70.Location = New System.Drawing.Point(420, 0)
        Me.Panel70.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel70.Name = "Panel70"
        Me.Panel70.Size = New System.Drawing.Size(84, 26)
        Me.Panel70.TabIndex = 15
        '
        'LIMITS_OFFSETBYTES
        '
        Me.LIMITS_OFFSETBYTES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_OFFSETBYTES.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_OFFSETBYTES.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_OFFSETBYTES.Name = "LIMITS_OFFSETBYTES"
        Me.LIMITS_OFFSETBYTES.ReadOnly = True
        Me.LIMITS_OFFSETBYTES.Size = New System.Drawing.Size(84, 20)
        Me.LIMITS_OFFSETBYTES.TabIndex = 1
        Me.LIMITS_OFFSETBYTES.TabStop = False
        '
        'Panel71
        '
        Me.Panel71.Controls.Add(Me.ByteLabel)
        Me.Panel71.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel71.Location = New System.Drawing.Point(504, 0)
        Me.Panel71.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel71.Name = "Panel71"
        Me.Panel71.Size = New System.Drawing.Size(84, 26)
        Me.Panel71.TabIndex = 16
        '
        'ByteLabel
        '
        Me.ByteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ByteLabel.Location = New System.Drawing.Point(0, 0)
        Me.ByteLabel.Name = "ByteLabel"
        Me.ByteLabel.Size = New System.Drawing.Size(84, 26)
        Me.ByteLabel.TabIndex = 1
        Me.ByteLabel.Tag = "LABEL_C_NBYTE"
        Me.ByteLabel.Text = "BYTE"
        Me.ByteLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel72
        '
        Me.Panel72.Controls.Add(Me.LIMITS_NBYTE)
        Me.Panel72.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel72.Location = New System.Drawing.Point(588, 0)
        Me.Panel72.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel72.Name = "Panel72"
        Me.Panel72.Size = New System.Drawing.Size(88, 26)
        Me.Panel72.TabIndex = 17
        '
        'LIMITS_NBYTE
        '
        Me.LIMITS_NBYTE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_NBYTE.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_NBYTE.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_NBYTE.Name = "LIMITS_NBYTE"
        Me.LIMITS_NBYTE.ReadOnly = True
        Me.LIMITS_NBYTE.Size = New System.Drawing.Size(88, 20)
        Me.LIMITS_NBYTE.TabIndex = 2
        Me.LIMITS_NBYTE.TabStop = False
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Limits_GroupsLayOut)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox8.Location = New System.Drawing.Point(4, 282)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(674, 114)
        Me.GroupBox8.TabIndex = 4
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Tag = "LABEL_C_GROUPS"
        Me.GroupBox8.Text = "GRUPPI"
        '
        'Limits_GroupsLayOut
        '
        Me.Limits_GroupsLayOut.ColumnCount = 3
        Me.Limits_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Limits_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.Limits_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Limits_GroupsLayOut.Controls.Add(Me.Panel81, 1, 0)
        Me.Limits_GroupsLayOut.Controls.Add(Me.Panel79, 1, 1)
        Me.Limits_GroupsLayOut.Controls.Add(Me.Panel80, 2, 1)
        Me.Limits_GroupsLayOut.Controls.Add(Me.Panel82, 0, 1)
        Me.Limits_GroupsLayOut.Controls.Add(Me.Panel83, 2, 0)
        Me.Limits_GroupsLayOut.Controls.Add(Me.Panel84, 0, 0)
        Me.Limits_GroupsLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Limits_GroupsLayOut.Location = New System.Drawing.Point(3, 16)
        Me.Limits_GroupsLayOut.Name = "Limits_GroupsLayOut"
        Me.Limits_GroupsLayOut.RowCount = 2
        Me.Limits_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.Limits_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Limits_GroupsLayOut.Size = New System.Drawing.Size(668, 95)
        Me.Limits_GroupsLayOut.TabIndex = 0
        '
        'Panel81
        '
        Me.Panel81.Controls.Add(Me.Label22)
        Me.Panel81.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel81.Location = New System.Drawing.Point(299, 0)
        Me.Panel81.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel81.Name = "Panel81"
        Me.Panel81.Size = New System.Drawing.Size(70, 27)
        Me.Panel81.TabIndex = 5
        '
        'Label22
        '
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label22.Location = New System.Drawing.Point(0, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(70, 27)
        Me.Label22.TabIndex = 0
        Me.Label22.Tag = "LABEL_C_COMMANDS"
        Me.Label22.Text = "Comandi"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel79
        '
        Me.Panel79.Controls.Add(Me.LIMITS_AggiungiLinkAGruppo)
        Me.Panel79.Controls.Add(Me.LIMITS_EliminaLinkAGruppo)
        Me.Panel79.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel79.Location = New System.Drawing.Point(299, 27)
        Me.Panel79.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel79.Name = "Panel79"
        Me.Panel79.Size = New System.Drawing.Size(70, 68)
        Me.Panel79.TabIndex = 2
        '
        'LIMITS_AggiungiLinkAGruppo
        '
        Me.LIMITS_AggiungiLinkAGruppo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LIMITS_AggiungiLinkAGruppo.Image = My.Resources.Resources.DataContainer_MovePreviousHS
        Me.LIMITS_AggiungiLinkAGruppo.Location = New System.Drawing.Point(30, 44)
        Me.LIMITS_AggiungiLinkAGruppo.Name = "LIMITS_AggiungiLinkAGruppo"
        Me.LIMITS_AggiungiLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.LIMITS_AggiungiLinkAGruppo.TabIndex = 1
        Me.LIMITS_AggiungiLinkAGruppo.UseVisualStyleBackColor = True
        '
        'LIMITS_EliminaLinkAGruppo
        '
        Me.LIMITS_EliminaLinkAGruppo.Image = My.Resources.Resources.DataContainer_MoveNextHS1
        Me.LIMITS_EliminaLinkAGruppo.Location = New System.Drawing.Point(3, 3)
        Me.LIMITS_EliminaLinkAGruppo.Name = "LIMITS_EliminaLinkAGruppo"
        Me.LIMITS_EliminaLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.LIMITS_EliminaLinkAGruppo.TabIndex = 0
        Me.LIMITS_EliminaLinkAGruppo.UseVisualStyleBackColor = True
        '
        'Panel80
        '
        Me.Panel80.Controls.Add(Me.Limits_AvailableGroups)
        Me.Panel80.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel80.Location = New System.Drawing.Point(369, 27)
        Me.Panel80.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel80.Name = "Panel80"
        Me.Panel80.Size = New System.Drawing.Size(299, 68)
        Me.Panel80.TabIndex = 2
        '
        'Limits_AvailableGroups
        '
        Me.Limits_AvailableGroups.AllowUserToAddRows = False
        Me.Limits_AvailableGroups.AllowUserToDeleteRows = False
        Me.Limits_AvailableGroups.AllowUserToResizeColumns = False
        Me.Limits_AvailableGroups.AllowUserToResizeRows = False
        Me.Limits_AvailableGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Limits_AvailableGroups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.Limits_AvailableGroups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.Limits_AvailableGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Limits_AvailableGroups.ColumnHeadersVisible = False
        Me.Limits_AvailableGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Limits_AvailableGroups.Location = New System.Drawing.Point(0, 0)
        Me.Limits_AvailableGroups.MultiSelect = False
        Me.Limits_AvailableGroups.Name = "Limits_AvailableGroups"
        Me.Limits_AvailableGroups.ReadOnly = True
        Me.Limits_AvailableGroups.RowHeadersVisible = False
        Me.Limits_AvailableGroups.RowTemplate.Height = 17
        Me.Limits_AvailableGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Limits_AvailableGroups.Size = New System.Drawing.Size(299, 68)
        Me.Limits_AvailableGroups.StandardTab = True
        Me.Limits_AvailableGroups.TabIndex = 1
        '
        'Panel82
        '
        Me.Panel82.Controls.Add(Me.Limits_Groups)
        Me.Panel82.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel82.Location = New System.Drawing.Point(0, 27)
        Me.Panel82.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel82.Name = "Panel82"
        Me.Panel82.Size = New System.Drawing.Size(299, 68)
        Me.Panel82.TabIndex = 0
        '
        'Limits_Groups
        '
        Me.Limits_Groups.AllowUserToAddRows = False
        Me.Limits_Groups.AllowUserToDeleteRows = False
        Me.Limits_Groups.AllowUserToResizeColumns = False
        Me.Limits_Groups.AllowUserToResizeRows = False
        Me.Limits_Groups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Limits_Groups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.Limits_Groups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.Limits_Groups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Limits_Groups.ColumnHeadersVisible = False
        Me.Limits_Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Limits_Groups.Location = New System.Drawing.Point(0, 0)
        Me.Limits_Groups.MultiSelect = False
        Me.Limits_Groups.Name = "Limits_Groups"
        Me.Limits_Groups.ReadOnly = True
        Me.Limits_Groups.RowHeadersVisible = False
        Me.Limits_Groups.RowTemplate.Height = 17
        Me.Limits_Groups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Limits_Groups.Size = New System.Drawing.Size(299, 68)
        Me.Limits_Groups.StandardTab = True
        Me.Limits_Groups.TabIndex = 2
        '
        'Panel83
        '
        Me.Panel83.Controls.Add(Me.Label23)
        Me.Panel83.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel83.Location = New System.Drawing.Point(369, 0)
        Me.Panel83.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel83.Name = "Panel83"
        Me.Panel83.Size = New System.Drawing.Size(299, 27)
        Me.Panel83.TabIndex = 7
        '
        'Label23
        '
        Me.Label23.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label23.Location = New System.Drawing.Point(0, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(299, 27)
        Me.Label23.TabIndex = 0
        Me.Label23.Tag = "LABEL_C_AVAILABLE"
        Me.Label23.Text = "Disponibili"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel84
        '
        Me.Panel84.Controls.Add(Me.Label21)
        Me.Panel84.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel84.Location = New System.Drawing.Point(0, 0)
        Me.Panel84.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel84.Name = "Panel84"
        Me.Panel84.Size = New System.Drawing.Size(299, 27)
        Me.Panel84.TabIndex = 8
        '
        'Label21
        '
        Me.Label21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label21.Location = New System.Drawing.Point(0, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(299, 27)
        Me.Label21.TabIndex = 0
        Me.Label21.Tag = "LABEL_C_CURRENT"
        Me.Label21.Text = "Correnti"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.LimitsFormatLayout)
        Me.GroupBox9.Controls.Add(Me.LimitsMinMaxLayout)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox9.Location = New System.Drawing.Point(4, 403)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(674, 89)
        Me.GroupBox9.TabIndex = 5
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Tag = "LABEL_C_VISUAL"
        Me.GroupBox9.Text = "min max"
        '
        'LimitsFormatLayout
        '
        Me.LimitsFormatLayout.ColumnCount = 4
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.5!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LimitsFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LimitsFormatLayout.Controls.Add(Me.Panel94, 3, 0)
        Me.LimitsFormatLayout.Controls.Add(Me.Panel95, 2, 0)
        Me.LimitsFormatLayout.Controls.Add(Me.Panel96, 1, 0)
        Me.LimitsFormatLayout.Controls.Add(Me.Panel97, 0, 0)
        Me.LimitsFormatLayout.Location = New System.Drawing.Point(2, 49)
        Me.LimitsFormatLayout.Name = "LimitsFormatLayout"
        Me.LimitsFormatLayout.RowCount = 1
        Me.LimitsFormatLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LimitsFormatLayout.Size = New System.Drawing.Size(668, 30)
        Me.LimitsFormatLayout.TabIndex = 2
        '
        'Panel94
        '
        Me.Panel94.Controls.Add(Me.LIMITS_UNIT)
        Me.Panel94.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel94.Location = New System.Drawing.Point(583, 0)
        Me.Panel94.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel94.Name = "Panel94"
        Me.Panel94.Size = New System.Drawing.Size(85, 30)
        Me.Panel94.TabIndex = 7
        '
        'LIMITS_UNIT
        '
        Me.LIMITS_UNIT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_UNIT.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_UNIT.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_UNIT.Name = "LIMITS_UNIT"
        Me.LIMITS_UNIT.Size = New System.Drawing.Size(85, 20)
        Me.LIMITS_UNIT.TabIndex = 3
        Me.LIMITS_UNIT.Tag = "Unit"
        '
        'Panel95
        '
        Me.Panel95.Controls.Add(Me.Label30)
        Me.Panel95.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel95.Location = New System.Drawing.Point(500, 0)
        Me.Panel95.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel95.Name = "Panel95"
        Me.Panel95.Size = New System.Drawing.Size(83, 30)
        Me.Panel95.TabIndex = 6
        '
        'Label30
        '
        Me.Label30.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label30.Location = New System.Drawing.Point(0, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(83, 30)
        Me.Label30.TabIndex = 4
        Me.Label30.Tag = "LABEL_C_UNIT"
        Me.Label30.Text = "Unit"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel96
        '
        Me.Panel96.Controls.Add(Me.LIMITS_FORMAT)
        Me.Panel96.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel96.Location = New System.Drawing.Point(83, 0)
        Me.Panel96.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel96.Name = "Panel96"
        Me.Panel96.Size = New System.Drawing.Size(417, 30)
        Me.Panel96.TabIndex = 5
        '
        'LIMITS_FORMAT
        '
        Me.LIMITS_FORMAT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_FORMAT.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_FORMAT.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_FORMAT.Name = "LIMITS_FORMAT"
        Me.LIMITS_FORMAT.Size = New System.Drawing.Size(417, 20)
        Me.LIMITS_FORMAT.TabIndex = 2
        Me.LIMITS_FORMAT.Tag = "Format"
        '
        'Panel97
        '
        Me.Panel97.Controls.Add(Me.Label31)
        Me.Panel97.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel97.Location = New System.Drawing.Point(0, 0)
        Me.Panel97.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel97.Name = "Panel97"
        Me.Panel97.Size = New System.Drawing.Size(83, 30)
        Me.Panel97.TabIndex = 4
        '
        'Label31
        '
        Me.Label31.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label31.Location = New System.Drawing.Point(0, 0)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(83, 30)
        Me.Label31.TabIndex = 3
        Me.Label31.Tag = "LABEL_C_FORMAT"
        Me.Label31.Text = "Format"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LimitsMinMaxLayout
        '
        Me.LimitsMinMaxLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LimitsMinMaxLayout.BackColor = System.Drawing.Color.Transparent
        Me.LimitsMinMaxLayout.ColumnCount = 8
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsMinMaxLayout.Controls.Add(Me.Panel86, 7, 0)
        Me.LimitsMinMaxLayout.Controls.Add(Me.Panel87, 6, 0)
        Me.LimitsMinMaxLayout.Controls.Add(Me.Panel88, 5, 0)
        Me.LimitsMinMaxLayout.Controls.Add(Me.Panel89, 4, 0)
        Me.LimitsMinMaxLayout.Location = New System.Drawing.Point(3, 16)
        Me.LimitsMinMaxLayout.Name = "LimitsMinMaxLayout"
        Me.LimitsMinMaxLayout.RowCount = 1
        Me.LimitsMinMaxLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LimitsMinMaxLayout.Size = New System.Drawing.Size(668, 30)
        Me.LimitsMinMaxLayout.TabIndex = 1
        '
        'Panel86
        '
        Me.Panel86.Controls.Add(Me.LIMITS_MAXEDIT)
        Me.Panel86.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel86.Location = New System.Drawing.Point(581, 0)
        Me.Panel86.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel86.Name = "Panel86"
        Me.Panel86.Size = New System.Drawing.Size(87, 30)
        Me.Panel86.TabIndex = 7
        '
        'LIMITS_MAXEDIT
        '
        Me.LIMITS_MAXEDIT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_MAXEDIT.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_MAXEDIT.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_MAXEDIT.Name = "LIMITS_MAXEDIT"
        Me.LIMITS_MAXEDIT.Size = New System.Drawing.Size(87, 20)
        Me.LIMITS_MAXEDIT.TabIndex = 1
        Me.LIMITS_MAXEDIT.Tag = "MaxEdit"
        '
        'Panel87
        '
        Me.Panel87.Controls.Add(Me.Label28)
        Me.Panel87.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel87.Location = New System.Drawing.Point(498, 0)
        Me.Panel87.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel87.Name = "Panel87"
        Me.Panel87.Size = New System.Drawing.Size(83, 30)
        Me.Panel87.TabIndex = 6
        '
        'Label28
        '
        Me.Label28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label28.Location = New System.Drawing.Point(0, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(83, 30)
        Me.Label28.TabIndex = 4
        Me.Label28.Tag = "LABEL_C_MAXEDIT"
        Me.Label28.Text = "MaxEdit"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel88
        '
        Me.Panel88.Controls.Add(Me.LIMITS_MINEDIT)
        Me.Panel88.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel88.Location = New System.Drawing.Point(415, 0)
        Me.Panel88.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel88.Name = "Panel88"
        Me.Panel88.Size = New System.Drawing.Size(83, 30)
        Me.Panel88.TabIndex = 5
        '
        'LIMITS_MINEDIT
        '
        Me.LIMITS_MINEDIT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_MINEDIT.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_MINEDIT.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_MINEDIT.Name = "LIMITS_MINEDIT"
        Me.LIMITS_MINEDIT.Size = New System.Drawing.Size(83, 20)
        Me.LIMITS_MINEDIT.TabIndex = 0
        Me.LIMITS_MINEDIT.Tag = "MinEdit"
        '
        'Panel89
        '
        Me.Panel89.Controls.Add(Me.Label29)
        Me.Panel89.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel89.Location = New System.Drawing.Point(332, 0)
        Me.Panel89.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel89.Name = "Panel89"
        Me.Panel89.Size = New System.Drawing.Size(83, 30)
        Me.Panel89.TabIndex = 4
        '
        'Label29
        '
        Me.Label29.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label29.Location = New System.Drawing.Point(0, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(83, 30)
        Me.Label29.TabIndex = 3
        Me.Label29.Tag = "LABEL_C_MINEDIT"
        Me.Label29.Text = "MinEdit"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.LimitsCoeffLayout)
        Me.GroupBox10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox10.Location = New System.Drawing.Point(4, 499)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(674, 59)
        Me.GroupBox10.TabIndex = 6
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Tag = "LABEL_C_LIMITCOEFFICIENTS"
        Me.GroupBox10.Text = "Coefficienti"
        '
        'LimitsCoeffLayout
        '
        Me.LimitsCoeffLayout.ColumnCount = 8
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel85, 7, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel78, 6, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel77, 5, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel76, 4, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel75, 3, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel74, 2, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel73, 1, 0)
        Me.LimitsCoeffLayout.Controls.Add(Me.Panel68, 0, 0)
        Me.LimitsCoeffLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.LimitsCoeffLayout.Location = New System.Drawing.Point(3, 16)
        Me.LimitsCoeffLayout.Name = "LimitsCoeffLayout"
        Me.LimitsCoeffLayout.RowCount = 1
        Me.LimitsCoeffLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LimitsCoeffLayout.Size = New System.Drawing.Size(668, 22)
        Me.LimitsCoeffLayout.TabIndex = 0
        '
        'Panel85
        '
        Me.Panel85.Controls.Add(Me.LIMITS_ZNUM2)
        Me.Panel85.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel85.Location = New System.Drawing.Point(581, 0)
        Me.Panel85.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel85.Name = "Panel85"
        Me.Panel85.Size = New System.Drawing.Size(87, 22)
        Me.Panel85.TabIndex = 7
        '
        'LIMITS_ZNUM2
        '
        Me.LIMITS_ZNUM2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_ZNUM2.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_ZNUM2.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_ZNUM2.Name = "LIMITS_ZNUM2"
        Me.LIMITS_ZNUM2.ReadOnly = True
        Me.LIMITS_ZNUM2.Size = New System.Drawing.Size(87, 20)
        Me.LIMITS_ZNUM2.TabIndex = 4
        Me.LIMITS_ZNUM2.TabStop = False
        '
        'Panel78
        '
        Me.Panel78.Controls.Add(Me.Label26)
        Me.Panel78.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel78.Location = New System.Drawing.Point(498, 0)
        Me.Panel78.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel78.Name = "Panel78"
        Me.Panel78.Size = New System.Drawing.Size(83, 22)
        Me.Panel78.TabIndex = 6
        '
        'Label26
        '
        Me.Label26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label26.Location = New System.Drawing.Point(0, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(83, 22)
        Me.Label26.TabIndex = 4
        Me.Label26.Tag = "LABEL_C_LIMITCOEFF_ZN2"
        Me.Label26.Text = "ZN2"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel77
        '
        Me.Panel77.Controls.Add(Me.LIMITS_ZNUM1)
        Me.Panel77.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel77.Location = New System.Drawing.Point(415, 0)
        Me.Panel77.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel77.Name = "Panel77"
        Me.Panel77.Size = New System.Drawing.Size(83, 22)
        Me.Panel77.TabIndex = 5
        '
        'LIMITS_ZNUM1
        '
        Me.LIMITS_ZNUM1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_ZNUM1.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_ZNUM1.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_ZNUM1.Name = "LIMITS_ZNUM1"
        Me.LIMITS_ZNUM1.ReadOnly = True
        Me.LIMITS_ZNUM1.Size = New System.Drawing.Size(83, 20)
        Me.LIMITS_ZNUM1.TabIndex = 3
        Me.LIMITS_ZNUM1.TabStop = False
        '
        'Panel76
        '
        Me.Panel76.Controls.Add(Me.Label27)
        Me.Panel76.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel76.Location = New System.Drawing.Point(332, 0)
        Me.Panel76.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel76.Name = "Panel76"
        Me.Panel76.Size = New System.Drawing.Size(83, 22)
        Me.Panel76.TabIndex = 4
        '
        'Label27
        '
        Me.Label27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label27.Location = New System.Drawing.Point(0, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(83, 22)
        Me.Label27.TabIndex = 3
        Me.Label27.Tag = "LABEL_C_LIMITCOEFF_ZN1"
        Me.Label27.Text = "ZN1"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel75
        '
        Me.Panel75.Controls.Add(Me.LIMITS_XDEN2)
        Me.Panel75.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel75.Location = New System.Drawing.Point(249, 0)
        Me.Panel75.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel75.Name = "Panel75"
        Me.Panel75.Size = New System.Drawing.Size(83, 22)
        Me.Panel75.TabIndex = 3
        '
        'LIMITS_XDEN2
        '
        Me.LIMITS_XDEN2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_XDEN2.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_XDEN2.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_XDEN2.Name = "LIMITS_XDEN2"
        Me.LIMITS_XDEN2.ReadOnly = True
        Me.LIMITS_XDEN2.Size = New System.Drawing.Size(83, 20)
        Me.LIMITS_XDEN2.TabIndex = 2
        Me.LIMITS_XDEN2.TabStop = False
        '
        'Panel74
        '
        Me.Panel74.Controls.Add(Me.Label25)
        Me.Panel74.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel74.Location = New System.Drawing.Point(166, 0)
        Me.Panel74.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel74.Name = "Panel74"
        Me.Panel74.Size = New System.Drawing.Size(83, 22)
        Me.Panel74.TabIndex = 2
        '
        'Label25
        '
        Me.Label25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label25.Location = New System.Drawing.Point(0, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(83, 22)
        Me.Label25.TabIndex = 2
        Me.Label25.Tag = "LABEL_C_LIMITCOEFF_XD2"
        Me.Label25.Text = "XD2"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel73
        '
        Me.Panel73.Controls.Add(Me.LIMITS_XDEN1)
        Me.Panel73.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel73.Location = New System.Drawing.Point(83, 0)
        Me.Panel73.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel73.Name = "Panel73"
        Me.Panel73.Size = New System.Drawing.Size(83, 22)
        Me.Panel73.TabIndex = 1
        '
        'LIMITS_XDEN1
        '
        Me.LIMITS_XDEN1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_XDEN1.Location = New System.Drawing.Point(0, 0)
        Me.LIMITS_XDEN1.Margin = New System.Windows.Forms.Padding(0)
        Me.LIMITS_XDEN1.Name = "LIMITS_XDEN1"
        Me.LIMITS_XDEN1.ReadOnly = True
        Me.LIMITS_XDEN1.Size = New System.Drawing.Size(83, 20)
        Me.LIMITS_XDEN1.TabIndex = 1
        Me.LIMITS_XDEN1.TabStop = False
        '
        'Panel68
        '
        Me.Panel68.Controls.Add(Me.Label24)
        Me.Panel68.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel68.Location = New System.Drawing.Point(0, 0)
        Me.Panel68.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel68.Name = "Panel68"
        Me.Panel68.Size = New System.Drawing.Size(83, 22)
        Me.Panel68.TabIndex = 0
        '
        'Label24
        '
        Me.Label24.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label24.Location = New System.Drawing.Point(0, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(83, 22)
        Me.Label24.TabIndex = 1
        Me.Label24.Tag = "LABEL_C_LIMITCOEFF_XD1"
        Me.Label24.Text = "XD1"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Limits_Navigator
        '
        Me.Limits_Navigator.AddNewItem = Nothing
        Me.Limits_Navigator.CountItem = Me.BindingNavigatorCountItem3
        Me.Limits_Navigator.DeleteItem = Nothing
        Me.Limits_Navigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Limits_Navigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Limits_Navigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem3, Me.BindingNavigatorMovePreviousItem3, Me.BindingNavigatorSeparator9, Me.Limits_navigator_text, Me.BindingNavigatorCountItem3, Me.BindingNavigatorSeparator10, Me.BindingNavigatorMoveNextItem3, Me.BindingNavigatorMoveLastItem3, Me.BindingNavigatorSeparator11, Me.Limits_Pulsante_Aggiungi, Me.Limits_pulsante_Esporta, Me.DeleteLimitsButton, Me.Limits_Pulsante_validazione, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Limit})
        Me.Limits_Navigator.Location = New System.Drawing.Point(1, 1)
        Me.Limits_Navigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem3
        Me.Limits_Navigator.MoveLastItem = Me.BindingNavigatorMoveLastItem3
        Me.Limits_Navigator.MoveNextItem = Me.BindingNavigatorMoveNextItem3
        Me.Limits_Navigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem3
        Me.Limits_Navigator.Name = "Limits_Navigator"
        Me.Limits_Navigator.PositionItem = Me.Limits_navigator_text
        Me.Limits_Navigator.Size = New System.Drawing.Size(680, 35)
        Me.Limits_Navigator.TabIndex = 0
        Me.Limits_Navigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem3
        '
        Me.BindingNavigatorCountItem3.Name = "BindingNavigatorCountItem3"
        Me.BindingNavigatorCountItem3.Size = New System.Drawing.Size(35, 32)
        Me.BindingNavigatorCountItem3.Text = "of {0}"
        Me.BindingNavigatorCountItem3.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem3
        '
        Me.BindingNavigatorMoveFirstItem3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem3.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem3.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveFirstItem3.Name = "BindingNavigatorMoveFirstItem3"
        Me.BindingNavigatorMoveFirstItem3.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem3.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMovePreviousItem3
        '
        Me.BindingNavigatorMovePreviousItem3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem3.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem3.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMovePreviousItem3.Name = "BindingNavigatorMovePreviousItem3"
        Me.BindingNavigatorMovePreviousItem3.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem3.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator9
        '
        Me.BindingNavigatorSeparator9.Name = "BindingNavigatorSeparator9"
        Me.BindingNavigatorSeparator9.Size = New System.Drawing.Size(6, 35)
        '
        'Limits_navigator_text
        '
        Me.Limits_navigator_text.AccessibleName = "Position"
        Me.Limits_navigator_text.AutoSize = False
        Me.Limits_navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Limits_navigator_text.Name = "Limits_navigator_text"
        Me.Limits_navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Limits_navigator_text.Text = "0"
        Me.Limits_navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator10
        '
        Me.BindingNavigatorSeparator10.Name = "BindingNavigatorSeparator10"
        Me.BindingNavigatorSeparator10.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorMoveNextItem3
        '
        Me.BindingNavigatorMoveNextItem3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem3.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem3.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveNextItem3.Name = "BindingNavigatorMoveNextItem3"
        Me.BindingNavigatorMoveNextItem3.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem3.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMoveLastItem3
        '
        Me.BindingNavigatorMoveLastItem3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem3.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem3.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveLastItem3.Name = "BindingNavigatorMoveLastItem3"
        Me.BindingNavigatorMoveLastItem3.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem3.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator11
        '
        Me.BindingNavigatorSeparator11.Name = "BindingNavigatorSeparator11"
        Me.BindingNavigatorSeparator11.Size = New System.Drawing.Size(6, 35)
        '
        'Limits_Pulsante_Aggiungi
        '
        Me.Limits_Pulsante_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Limits_Pulsante_Aggiungi.Image = CType(resources.GetObject("Limits_Pulsante_Aggiungi.Image"), System.Drawing.Image)
        Me.Limits_Pulsante_Aggiungi.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Limits_Pulsante_Aggiungi.Name = "Limits_Pulsante_Aggiungi"
        Me.Limits_Pulsante_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Limits_Pulsante_Aggiungi.Size = New System.Drawing.Size(23, 32)
        Me.Limits_Pulsante_Aggiungi.Text = "Add new"
        Me.Limits_Pulsante_Aggiungi.Visible = False
        '
        'Limits_pulsante_Esporta
        '
        Me.Limits_pulsante_Esporta.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Limits_pulsante_Esporta.Image = My.Resources.Resources.export_icon_16
        Me.Limits_pulsante_Esporta.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Limits_pulsante_Esporta.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Limits_pulsante_Esporta.Name = "Limits_pulsante_Esporta"
        Me.Limits_pulsante_Esporta.Size = New System.Drawing.Size(23, 32)
        Me.Limits_pulsante_Esporta.Text = "ToolStripButton1"
        '
        'DeleteLimitsButton
        '
        Me.DeleteLimitsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DeleteLimitsButton.Image = CType(resources.GetObject("DeleteLimitsButton.Image"), System.Drawing.Image)
        Me.DeleteLimitsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteLimitsButton.Name = "DeleteLimitsButton"
        Me.DeleteLimitsButton.Size = New System.Drawing.Size(41, 32)
        Me.DeleteLimitsButton.Tag = "CMD39"
        Me.DeleteLimitsButton.Text = "d Lim"
        '
        'Limits_Pulsante_validazione
        '
        Me.Limits_Pulsante_validazione.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Limits_Pulsante_validazione.Image = My.Resources.Resources.Maybe
        Me.Limits_Pulsante_validazione.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Limits_Pulsante_validazione.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Limits_Pulsante_validazione.Name = "Limits_Pulsante_validazione"
        Me.Limits_Pulsante_validazione.Size = New System.Drawing.Size(23, 32)
        Me.Limits_Pulsante_validazione.Text = "ToolStripButton1"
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
        Me.cerca.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 32)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Limit
        '
        Me.RICERCATO_Limit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Limit.Name = "RICERCATO_Limit"
        Me.RICERCATO_Limit.Size = New System.Drawing.Size(250, 35)
        '
        'tuttiGB
        '
        Me.tuttiGB.Controls.Add(Me.LIMITS_ALL)
        Me.tuttiGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tuttiGB.Location = New System.Drawing.Point(4, 40)
        Me.tuttiGB.Name = "tuttiGB"
        Me.tuttiGB.Size = New System.Drawing.Size(674, 142)
        Me.tuttiGB.TabIndex = 7
        Me.tuttiGB.TabStop = False
        Me.tuttiGB.Tag = "LABEL_C_ALL"
        Me.tuttiGB.Text = "listaCompleta"
        '
        'LIMITS_ALL
        '
        Me.LIMITS_ALL.AllowUserToAddRows = False
        Me.LIMITS_ALL.AllowUserToDeleteRows = False
        Me.LIMITS_ALL.AllowUserToResizeColumns = False
        Me.LIMITS_ALL.AllowUserToResizeRows = False
        Me.LIMITS_ALL.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.LIMITS_ALL.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.LIMITS_ALL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.LIMITS_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITS_ALL.Location = New System.Drawing.Point(3, 16)
        Me.LIMITS_ALL.Name = "LIMITS_ALL"
        Me.LIMITS_ALL.RowHeadersVisible = False
        Me.LIMITS_ALL.RowTemplate.Height = 17
        Me.LIMITS_ALL.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.LIMITS_ALL.Size = New System.Drawing.Size(668, 123)
        Me.LIMITS_ALL.StandardTab = True
        Me.LIMITS_ALL.TabIndex = 1
        '
        'LimitsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.LayOut_Main)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LimitsControl"
        Me.Size = New System.Drawing.Size(682, 562)
        Me.LayOut_Main.ResumeLayout(False)
        Me.LayOut_Main.PerformLayout()
        Me.LIMITS_NameAndDescriptionLayout.ResumeLayout(False)
        Me.panel200.ResumeLayout(False)
        Me.panel200.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.LimitsIDSLayout.ResumeLayout(False)
        Me.Panel62.ResumeLayout(False)
        Me.Panel59.ResumeLayout(False)
        Me.Panel60.ResumeLayout(False)
        Me.Panel60.PerformLayout()
        Me.Panel61.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.LimitsCoordLayout.ResumeLayout(False)
        Me.Panel64.ResumeLayout(False)
        Me.Panel65.ResumeLayout(False)
        Me.Panel65.PerformLayout()
        Me.Panel69.ResumeLayout(False)
        Me.Panel70.ResumeLayout(False)
        Me.Panel70.PerformLayout()
        Me.Panel71.ResumeLayout(False)
        Me.Panel72.ResumeLayout(False)
        Me.Panel72.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.Limits_GroupsLayOut.ResumeLayout(False)
        Me.Panel81.ResumeLayout(False)
        Me.Panel79.ResumeLayout(False)
        Me.Panel80.ResumeLayout(False)
        CType(Me.Limits_AvailableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel82.ResumeLayout(False)
        CType(Me.Limits_Groups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel83.ResumeLayout(False)
        Me.Panel84.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.LimitsFormatLayout.ResumeLayout(False)
        Me.Panel94.ResumeLayout(False)
        Me.Panel94.PerformLayout()
        Me.Panel95.ResumeLayout(False)
        Me.Panel96.ResumeLayout(False)
        Me.Panel96.PerformLayout()
        Me.Panel97.ResumeLayout(False)
        Me.LimitsMinMaxLayout.ResumeLayout(False)
        Me.Panel86.ResumeLayout(False)
        Me.Panel86.PerformLayout()
        Me.Panel87.ResumeLayout(False)
        Me.Panel88.ResumeLayout(False)
        Me.Panel88.PerformLayout()
        Me.Panel89.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.LimitsCoeffLayout.ResumeLayout(False)
        Me.Panel85.ResumeLayout(False)
        Me.Panel85.PerformLayout()
        Me.Panel78.ResumeLayout(False)
        Me.Panel77.ResumeLayout(False)
        Me.Panel77.PerformLayout()
        Me.Panel76.ResumeLayout(False)
        Me.Panel75.ResumeLayout(False)
        Me.Panel75.PerformLayout()
        Me.Panel74.ResumeLayout(False)
        Me.Panel73.ResumeLayout(False)
        Me.Panel73.PerformLayout()
        Me.Panel68.ResumeLayout(False)
        CType(Me.Limits_Navigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Limits_Navigator.ResumeLayout(False)
        Me.Limits_Navigator.PerformLayout()
        Me.tuttiGB.ResumeLayout(False)
        CType(Me.LIMITS_ALL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayOut_Main As TableLayoutPanel
    Friend WithEvents LimitsIDSLayout As TableLayoutPanel
    Friend WithEvents Panel62 As Panel
    Friend WithEvents LIMITS_TYPES_LIST As ComboBox
    Friend WithEvents Panel59 As Panel
    Friend WithEvents Label11 As Label
    Friend WithEvents Panel60 As Panel
    Friend WithEvents LIMITS_FACTORYNAME As TextBox
    Friend WithEvents Panel61 As Panel
    Friend WithEvents Label18 As Label
    Friend WithEvents LimitsCoordLayout As TableLayoutPanel
    Friend WithEvents Panel63 As Panel
    Friend WithEvents LIMITS_OFFSETBYTES As TextBox
    Friend WithEvents Panel64 As Panel
    Friend WithEvents Label20 As Label
    Friend WithEvents Panel65 As Panel
    Friend WithEvents LIMITS_ADDRESS As TextBox
    Friend WithEvents Panel66 As Panel
    Friend WithEvents OffsetLabel As Label
    Friend WithEvents Panel69 As Panel
    Friend WithEvents ByteLabel As Label
    Friend WithEvents Panel70 As Panel
    Friend WithEvents LIMITS_NBYTE As TextBox
    Friend WithEvents Panel71 As Panel
    Friend WithEvents Panel72 As Panel
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents Limits_GroupsLayOut As TableLayoutPanel
    Friend WithEvents Panel81 As Panel
    Friend WithEvents Label22 As Label
    Friend WithEvents Panel79 As Panel
    Friend WithEvents LIMITS_AggiungiLinkAGruppo As Button
    Friend WithEvents LIMITS_EliminaLinkAGruppo As Button
    Friend WithEvents Panel80 As Panel
    Friend WithEvents Panel82 As Panel
    Friend WithEvents Panel83 As Panel
    Friend WithEvents Label23 As Label
    Friend WithEvents Panel84 As Panel
    Friend WithEvents Label21 As Label
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents LimitsFormatLayout As TableLayoutPanel
    Friend WithEvents Panel94 As Panel
    Friend WithEvents LIMITS_UNIT As TextBox
    Friend WithEvents Panel95 As Panel
    Friend WithEvents Label30 As Label
    Friend WithEvents Panel96 As Panel
    Friend WithEvents LIMITS_FORMAT As TextBox
    Friend WithEvents Panel97 As Panel
    Friend WithEvents Label31 As Label
    Friend WithEvents LimitsMinMaxLayout As TableLayoutPanel
    Friend WithEvents Panel86 As Panel
    Friend WithEvents LIMITS_MAXEDIT As TextBox
    Friend WithEvents Panel87 As Panel
    Friend WithEvents Label28 As Label
    Friend WithEvents Panel88 As Panel
    Friend WithEvents LIMITS_MINEDIT As TextBox
    Friend WithEvents Panel89 As Panel
    Friend WithEvents Label29 As Label
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents LimitsCoeffLayout As TableLayoutPanel
    Friend WithEvents Panel85 As Panel
    Friend WithEvents LIMITS_ZNUM2 As TextBox
    Friend WithEvents Panel78 As Panel
    Friend WithEvents Label26 As Label
    Friend WithEvents Panel77 As Panel
    Friend WithEvents LIMITS_ZNUM1 As TextBox
    Friend WithEvents Panel76 As Panel
    Friend WithEvents Label27 As Label
    Friend WithEvents Panel75 As Panel
    Friend WithEvents LIMITS_XDEN2 As TextBox
    Friend WithEvents Panel74 As Panel
    Friend WithEvents Label25 As Label
    Friend WithEvents Panel73 As Panel
    Friend WithEvents LIMITS_XDEN1 As TextBox
    Friend WithEvents Panel68 As Panel
    Friend WithEvents Label24 As Label
    Friend WithEvents Limits_Navigator As BindingNavigator
    Friend WithEvents BindingNavigatorCountItem3 As ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem3 As ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem3 As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator9 As ToolStripSeparator
    Friend WithEvents Limits_navigator_text As ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator10 As ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem3 As ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem3 As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator11 As ToolStripSeparator
    Friend WithEvents Limits_Pulsante_Aggiungi As ToolStripButton
    Friend WithEvents DeleteLimitsButton As ToolStripButton
    Friend WithEvents Limits_Pulsante_validazione As ToolStripButton
    Friend WithEvents Limits_AvailableGroups As DataGridView
    Friend WithEvents tuttiGB As GroupBox
    Friend WithEvents LIMITS_ALL As DataGridView
    Friend WithEvents LIMITS_NameAndDescriptionLayout As TableLayoutPanel
    Friend WithEvents panel200 As Panel
    Friend WithEvents LIMITS_DESCRIPTION As TextBox
    Friend WithEvents Panel10 As Panel
    Friend WithEvents LABEL_C_NAMES As Label
    Friend WithEvents Panel11 As Panel
    Friend WithEvents LIMITS_NAME As TextBox
    Friend WithEvents Panel12 As Panel
    Friend WithEvents LABEL_C_DESCRIPTIONS As Label
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents cerca As ToolStripLabel
    Friend WithEvents RICERCATO_Limit As ToolStripTextBox
    Friend WithEvents Limits_Groups As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents OpenVarLabel As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents OpenVariable As CheckBox
    Friend WithEvents Limits_pulsante_Esporta As ToolStripButton
End Class
End Namespace
