Namespace IxdeLio
Partial Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nella finestra di modifica del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChannelsControl))
        Me.ContenitoreCanali_EX = New System.Windows.Forms.TableLayoutPanel()
        Me.ChannelsMainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ContenitoreCanali_split = New System.Windows.Forms.SplitContainer()
        Me.tuttiGB = New System.Windows.Forms.GroupBox()
        Me.CanDatiO2 = New System.Windows.Forms.TextBox()
        Me.CanDatiDefault = New System.Windows.Forms.TextBox()
        Me.CanDatiG2 = New System.Windows.Forms.TextBox()
        Me.CanDatiO1 = New System.Windows.Forms.TextBox()
        Me.CanDatiG1 = New System.Windows.Forms.TextBox()
        Me.CanDatiLoggerNBytes = New System.Windows.Forms.TextBox()
        Me.DTBSCROLL = New System.Windows.Forms.HScrollBar()
        Me.CHANNELS_ALL = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.GroupBoxGruppi = New System.Windows.Forms.GroupBox()
        Me.Channels_Values_GroupsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel110 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Panel111 = New System.Windows.Forms.Panel()
        Me.CHANNELS_AggiungiLinkAGruppo = New System.Windows.Forms.Button()
        Me.CHANNELS_eliminaLinkAGruppo = New System.Windows.Forms.Button()
        Me.Panel112 = New System.Windows.Forms.Panel()
        Me.CHANNELS_AvailableGroups = New System.Windows.Forms.DataGridView()
        Me.Panel113 = New System.Windows.Forms.Panel()
        Me.CHANNELS_Groups = New System.Windows.Forms.DataGridView()
        Me.Panel114 = New System.Windows.Forms.Panel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Panel115 = New System.Windows.Forms.Panel()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.ExplorerLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ChannelsBar = New ValnoTix.PropertyControl()
        Me.PanelBarra = New System.Windows.Forms.Panel()
        Me.ChannelsNavigator = New System.Windows.Forms.BindingNavigator(Me._components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChannelsNavigator_AddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_Inherits = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_CompleteWithDevice = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_ImportFromA2l = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_DeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_Links = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_TSSizeChecker = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_GestioneVariabiliELF = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Channel = New System.Windows.Forms.ToolStripTextBox()
        Me.Filterlabel = New System.Windows.Forms.ToolStripLabel()
        Me.Filtrato = New System.Windows.Forms.ToolStripTextBox()
        Me.SetContextMenuStrip(New System.Windows.Forms.ContextMenuStrip(Me._components))
        Me.SetToolTip(New System.Windows.Forms.ToolTip(Me._components))
        Me.ContenitoreCanali_EX.SuspendLayout()
        CType(Me.ChannelsMainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChannelsMainSplitContainer.Panel1.SuspendLayout()
        Me.ChannelsMainSplitContainer.Panel2.SuspendLayout()
        Me.ChannelsMainSplitContainer.SuspendLayout()
        CType(Me.ContenitoreCanali_split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContenitoreCanali_split.Panel1.SuspendLayout()
        Me.ContenitoreCanali_split.Panel2.SuspendLayout()
        Me.ContenitoreCanali_split.SuspendLayout()
        Me.tuttiGB.SuspendLayout()
        Me.GroupBoxGruppi.SuspendLayout()
        Me.Channels_Values_GroupsLayout.SuspendLayout()
        Me.Panel110.SuspendLayout()
        Me.Panel111.SuspendLayout()
        Me.Panel112.SuspendLayout()
        CType(Me.CHANNELS_AvailableGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel113.SuspendLayout()
        CType(Me.CHANNELS_Groups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel114.SuspendLayout()
        Me.Panel115.SuspendLayout()
        Me.ExplorerLayout.SuspendLayout()
        Me.PanelBarra.SuspendLayout()
        CType(Me.ChannelsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChannelsNavigator.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContenitoreCanali_EX
        '
        Me.ContenitoreCanali_EX.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.ContenitoreCanali_EX.ColumnCount = 1
        Me.ContenitoreCanali_EX.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCanali_EX.Controls.Add(Me.ChannelsMainSplitContainer, 0, 1)
        Me.ContenitoreCanali_EX.Controls.Add(Me.PanelBarra, 0, 0)
        Me.ContenitoreCanali_EX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreCanali_EX.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreCanali_EX.Name = "ContenitoreCanali_EX"
        Me.ContenitoreCanali_EX.RowCount = 2
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ContenitoreCanali_EX.Size = New System.Drawing.Size(739, 579)
        Me.ContenitoreCanali_EX.TabIndex = 34
        '
        'ChannelsMainSplitContainer
        '
        Me.ChannelsMainSplitContainer.BackColor = System.Drawing.Color.Transparent
        Me.ChannelsMainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelsMainSplitContainer.Location = New System.Drawing.Point(4, 40)
        Me.ChannelsMainSplitContainer.Name = "ChannelsMainSplitContainer"
        '
        'ChannelsMainSplitContainer.Panel1
        '
        Me.ChannelsMainSplitContainer.Panel1.Controls.Add(Me.ContenitoreCanali_split)
        '
        'ChannelsMainSplitContainer.Panel2
        '
        Me.ChannelsMainSplitContainer.Panel2.Controls.Add(Me.ExplorerLayout)
        Me.ChannelsMainSplitContainer.Size = New System.Drawing.Size(731, 535)
        Me.ChannelsMainSplitContainer.SplitterDistance = 368
        Me.ChannelsMainSplitContainer.TabIndex = 1
        '
        'ContenitoreCanali_split
        '
        Me.ContenitoreCanali_split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreCanali_split.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreCanali_split.Name = "ContenitoreCanali_split"
        Me.ContenitoreCanali_split.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ContenitoreCanali_split.Panel1
        '
        Me.ContenitoreCanali_split.Panel1.Controls.Add(Me.tuttiGB)
        Me.ContenitoreCanali_split.Panel1MinSize = 100
        '
        'ContenitoreCanali_split.Panel2
        '
        Me.ContenitoreCanali_split.Panel2.Controls.Add(Me.GroupBoxGruppi)
        Me.ContenitoreCanali_split.Panel2MinSize = 100
        Me.ContenitoreCanali_split.Size = New System.Drawing.Size(368, 535)
        Me.ContenitoreCanali_split.SplitterDistance = 413
        Me.ContenitoreCanali_split.TabIndex = 1
        '
        'tuttiGB
        '
        Me.tuttiGB.BackColor = System.Drawing.Color.Transparent
        Me.tuttiGB.Controls.Add(Me.CanDatiO2)
        Me.tuttiGB.Controls.Add(Me.CanDatiDefault)
        Me.tuttiGB.Controls.Add(Me.CanDatiG2)
        Me.tuttiGB.Controls.Add(Me.CanDatiO1)
        Me.tuttiGB.Controls.Add(Me.CanDatiG1)
        Me.tuttiGB.Controls.Add(Me.CanDatiLoggerNBytes)
        Me.tuttiGB.Controls.Add(Me.DTBSCROLL)
        Me.tuttiGB.Controls.Add(Me.CHANNELS_ALL)
        Me.tuttiGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tuttiGB.Location = New System.Drawing.Point(0, 0)
        Me.tuttiGB.Name = "tuttiGB"
        Me.tuttiGB.Size = New System.Drawing.Size(368, 413)
        Me.tuttiGB.TabIndex = 1
        Me.tuttiGB.TabStop = False
        Me.tuttiGB.Tag = "LABEL_C_ALL"
        Me.tuttiGB.Text = "listaCompleta"
        '
        'CanDatiO2
        '
        Me.CanDatiO2.AcceptsReturn = True
        Me.CanDatiO2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiO2.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiO2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiO2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiO2.Location = New System.Drawing.Point(181, 446)
        Me.CanDatiO2.MaxLength = 0
        Me.CanDatiO2.Name = "CanDatiO2"
        Me.CanDatiO2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiO2.Size = New System.Drawing.Size(142, 26)
        Me.CanDatiO2.TabIndex = 123
        Me.CanDatiO2.Tag = "O2"
        Me.CanDatiO2.Text = "CanDatiO2"
        Me.CanDatiO2.Visible = False
        '
        'CanDatiDefault
        '
        Me.CanDatiDefault.AcceptsReturn = True
        Me.CanDatiDefault.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CanDatiDefault.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiDefault.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiDefault.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiDefault.Location = New System.Drawing.Point(312, -3)
        Me.CanDatiDefault.Margin = New System.Windows.Forms.Padding(0)
        Me.CanDatiDefault.MaxLength = 0
        Me.CanDatiDefault.Name = "CanDatiDefault"
        Me.CanDatiDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiDefault.Size = New System.Drawing.Size(45, 26)
        Me.CanDatiDefault.TabIndex = 1
        Me.CanDatiDefault.Tag = "Default"
        Me.CanDatiDefault.Visible = False
        '
        'CanDatiG2
        '
        Me.CanDatiG2.AcceptsReturn = True
        Me.CanDatiG2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiG2.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiG2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiG2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiG2.Location = New System.Drawing.Point(122, 446)
        Me.CanDatiG2.MaxLength = 0
        Me.CanDatiG2.Name = "CanDatiG2"
        Me.CanDatiG2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiG2.Size = New System.Drawing.Size(142, 26)
        Me.CanDatiG2.TabIndex = 122
        Me.CanDatiG2.Tag = "G2"
        Me.CanDatiG2.Text = "CanDatiG2"
        Me.CanDatiG2.Visible = False
        '
        'CanDatiO1
        '
        Me.CanDatiO1.AcceptsReturn = True
        Me.CanDatiO1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiO1.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiO1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiO1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiO1.Location = New System.Drawing.Point(67, 446)
        Me.CanDatiO1.MaxLength = 0
        Me.CanDatiO1.Name = "CanDatiO1"
        Me.CanDatiO1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiO1.Size = New System.Drawing.Size(142, 26)
        Me.CanDatiO1.TabIndex = 0
        Me.CanDatiO1.Tag = "O1"
        Me.CanDatiO1.Text = "CanDatiO1"
        Me.CanDatiO1.Visible = False
        '
        'CanDatiG1
        '
        Me.CanDatiG1.AcceptsReturn = True
        Me.CanDatiG1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiG1.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiG1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiG1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiG1.Location = New System.Drawing.Point(6, 446)
        Me.CanDatiG1.MaxLength = 0
        Me.CanDatiG1.Name = "CanDatiG1"
        Me.CanDatiG1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiG1.Size = New System.Drawing.Size(142, 26)
        Me.CanDatiG1.TabIndex = 0
        Me.CanDatiG1.Tag = "G1"
        Me.CanDatiG1.Text = "CanDatiG1"
        Me.CanDatiG1.Visible = False
        '
        'CanDatiLoggerNBytes
        '
        Me.CanDatiLoggerNBytes.AcceptsReturn = True
        Me.CanDatiLoggerNBytes.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CanDatiLoggerNBytes.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiLoggerNBytes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiLoggerNBytes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiLoggerNBytes.Location = New System.Drawing.Point(123, -28)
        Me.CanDatiLoggerNBytes.MaxLength = 0
        Me.CanDatiLoggerNBytes.Name = "CanDatiLoggerNBytes"
        Me.CanDatiLoggerNBytes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiLoggerNBytes.Size = New System.Drawing.Size(47, 26)
        Me.CanDatiLoggerNBytes.TabIndex = 121
        Me.CanDatiLoggerNBytes.Tag = "LoggerNBytes"
        Me.CanDatiLoggerNBytes.Text = "CanDatiLoggerNBytes"
        Me.CanDatiLoggerNBytes.Visible = False
        '
        'DTBSCROLL
        '
        Me.DTBSCROLL.LargeChange = 1
        Me.DTBSCROLL.Location = New System.Drawing.Point(162, -3)
        Me.DTBSCROLL.Maximum = 32776
        Me.DTBSCROLL.Name = "DTBSCROLL"
        Me.DTBSCROLL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DTBSCROLL.Size = New System.Drawing.Size(77, 20)
        Me.DTBSCROLL.TabIndex = 0
        Me.DTBSCROLL.TabStop = True
        Me.DTBSCROLL.Visible = False
        '
        'CHANNELS_ALL
        '
        Me.CHANNELS_ALL.BackColor = System.Drawing.Color.White
        Me.CHANNELS_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHANNELS_ALL.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.CHANNELS_ALL.ForeColor = System.Drawing.Color.Black
        Me.CHANNELS_ALL.LicenseKey = "YOUR-LICENSE-KEY"
        Me.CHANNELS_ALL.Location = New System.Drawing.Point(3, 22)
        Me.CHANNELS_ALL.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.CHANNELS_ALL.Name = "CHANNELS_ALL"
        '
        '
        '
        Me.CHANNELS_ALL.PrimaryGrid.CellMergeMode = CType(1, DevComponents.DotNetBar.SuperGrid.CellMergeMode)
        Me.CHANNELS_ALL.PrimaryGrid.ColumnHeader.FilterImageVisibility = CType(2, DevComponents.DotNetBar.SuperGrid.ImageVisibility)
        Me.CHANNELS_ALL.PrimaryGrid.ColumnHeader.ShowFilterToolTips = False
        Me.CHANNELS_ALL.PrimaryGrid.ColumnHeaderClickBehavior = CType(0, DevComponents.DotNetBar.SuperGrid.ColumnHeaderClickBehavior)
        Me.CHANNELS_ALL.PrimaryGrid.EnableCellMerging = True
        Me.CHANNELS_ALL.PrimaryGrid.EnableColumnFiltering = True
        Me.CHANNELS_ALL.PrimaryGrid.EnableFiltering = True
        Me.CHANNELS_ALL.PrimaryGrid.EnableRowFiltering = True
        Me.CHANNELS_ALL.PrimaryGrid.Filter.RowHeight = 20
        Me.CHANNELS_ALL.PrimaryGrid.Filter.ShowPanelFilterExpr = True
        Me.CHANNELS_ALL.PrimaryGrid.Filter.ShowToolTips = False
        Me.CHANNELS_ALL.PrimaryGrid.InitialSelection = CType(2, DevComponents.DotNetBar.SuperGrid.RelativeSelection)
        Me.CHANNELS_ALL.ShowCustomFilterHelp = False
        Me.CHANNELS_ALL.Size = New System.Drawing.Size(362, 388)
        Me.CHANNELS_ALL.TabIndex = 124
        Me.CHANNELS_ALL.TabSelection = CType(2, DevComponents.DotNetBar.SuperGrid.TabSelection)
        '
        'GroupBoxGruppi
        '
        Me.GroupBoxGruppi.Controls.Add(Me.Channels_Values_GroupsLayout)
        Me.GroupBoxGruppi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxGruppi.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxGruppi.Name = "GroupBoxGruppi"
        Me.GroupBoxGruppi.Size = New System.Drawing.Size(368, 118)
        Me.GroupBoxGruppi.TabIndex = 2
        Me.GroupBoxGruppi.TabStop = False
        Me.GroupBoxGruppi.Tag = "LABEL_C_GROUPS"
        Me.GroupBoxGruppi.Text = "GRUPPI"
        '
        'Channels_Values_GroupsLayout
        '
        Me.Channels_Values_GroupsLayout.ColumnCount = 3
        Me.Channels_Values_GroupsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Channels_Values_GroupsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.Channels_Values_GroupsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Channels_Values_GroupsLayout.Controls.Add(Me.Panel110, 1, 0)
        Me.Channels_Values_GroupsLayout.Controls.Add(Me.Panel111, 1, 1)
        Me.Channels_Values_GroupsLayout.Controls.Add(Me.Panel112, 2, 1)
        Me.Channels_Values_GroupsLayout.Controls.Add(Me.Panel113, 0, 1)
        Me.Channels_Values_GroupsLayout.Controls.Add(Me.Panel114, 2, 0)
        Me.Channels_Values_GroupsLayout.Controls.Add(Me.Panel115, 0, 0)
        Me.Channels_Values_GroupsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Channels_Values_GroupsLayout.Location = New System.Drawing.Point(3, 22)
        Me.Channels_Values_GroupsLayout.Name = "Channels_Values_GroupsLayout"
        Me.Channels_Values_GroupsLayout.RowCount = 2
        Me.Channels_Values_GroupsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Channels_Values_GroupsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Channels_Values_GroupsLayout.Size = New System.Drawing.Size(362, 93)
        Me.Channels_Values_GroupsLayout.TabIndex = 0
        '
        'Panel110
        '
        Me.Panel110.Controls.Add(Me.Label38)
        Me.Panel110.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel110.Location = New System.Drawing.Point(136, 0)
        Me.Panel110.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel110.Name = "Panel110"
        Me.Panel110.Size = New System.Drawing.Size(90, 24)
        Me.Panel110.TabIndex = 5
        '
        'Label38
        '
        Me.Label38.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label38.Location = New System.Drawing.Point(0, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(90, 24)
        Me.Label38.TabIndex = 0
        Me.Label38.Tag = "LABEL_C_COMMANDS"
        Me.Label38.Text = "Comandi"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel111
        '
        Me.Panel111.Controls.Add(Me.CHANNELS_AggiungiLinkAGruppo)
        Me.Panel111.Controls.Add(Me.CHANNELS_eliminaLinkAGruppo)
        Me.Panel111.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel111.Location = New System.Drawing.Point(136, 24)
        Me.Panel111.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel111.Name = "Panel111"
        Me.Panel111.Size = New System.Drawing.Size(90, 69)
        Me.Panel111.TabIndex = 1
        '
        'CHANNELS_AggiungiLinkAGruppo
        '
        Me.CHANNELS_AggiungiLinkAGruppo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHANNELS_AggiungiLinkAGruppo.Image = My.Resources.Resources.DataContainer_MovePreviousHS
        Me.CHANNELS_AggiungiLinkAGruppo.Location = New System.Drawing.Point(46, 30)
        Me.CHANNELS_AggiungiLinkAGruppo.Name = "CHANNELS_AggiungiLinkAGruppo"
        Me.CHANNELS_AggiungiLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.CHANNELS_AggiungiLinkAGruppo.TabIndex = 1
        Me.CHANNELS_AggiungiLinkAGruppo.UseVisualStyleBackColor = True
        '
        'CHANNELS_eliminaLinkAGruppo
        '
        Me.CHANNELS_eliminaLinkAGruppo.Image = My.Resources.Resources.DataContainer_MoveNextHS1
        Me.CHANNELS_eliminaLinkAGruppo.Location = New System.Drawing.Point(3, 3)
        Me.CHANNELS_eliminaLinkAGruppo.Name = "CHANNELS_eliminaLinkAGruppo"
        Me.CHANNELS_eliminaLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.CHANNELS_eliminaLinkAGruppo.TabIndex = 0
        Me.CHANNELS_eliminaLinkAGruppo.UseVisualStyleBackColor = True
        '
        'Panel112
        '
        Me.Panel112.Controls.Add(Me.CHANNELS_AvailableGroups)
        Me.Panel112.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel112.Location = New System.Drawing.Point(226, 24)
        Me.Panel112.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel112.Name = "Panel112"
        Me.Panel112.Size = New System.Drawing.Size(136, 69)
        Me.Panel112.TabIndex = 2
        '
        'CHANNELS_AvailableGroups
        '
        Me.CHANNELS_AvailableGroups.AllowUserToAddRows = False
        Me.CHANNELS_AvailableGroups.AllowUserToDeleteRows = False
        Me.CHANNELS_AvailableGroups.AllowUserToResizeColumns = False
        Me.CHANNELS_AvailableGroups.AllowUserToResizeRows = False
        Me.CHANNELS_AvailableGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CHANNELS_AvailableGroups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.CHANNELS_AvailableGroups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.CHANNELS_AvailableGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CHANNELS_AvailableGroups.ColumnHeadersVisible = False
        Me.CHANNELS_AvailableGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHANNELS_AvailableGroups.Location = New System.Drawing.Point(0, 0)
        Me.CHANNELS_AvailableGroups.MultiSelect = False
        Me.CHANNELS_AvailableGroups.Name = "CHANNELS_AvailableGroups"
        Me.CHANNELS_AvailableGroups.ReadOnly = True
        Me.CHANNELS_AvailableGroups.RowHeadersVisible = False
        Me.CHANNELS_AvailableGroups.RowHeadersWidth = 62
        Me.CHANNELS_AvailableGroups.RowTemplate.Height = 17
        Me.CHANNELS_AvailableGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CHANNELS_AvailableGroups.Size = New System.Drawing.Size(136, 69)
        Me.CHANNELS_AvailableGroups.StandardTab = True
        Me.CHANNELS_AvailableGroups.TabIndex = 0
        '
        'Panel113
        '
        Me.Panel113.Controls.Add(Me.CHANNELS_Groups)
        Me.Panel113.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel113.Location = New System.Drawing.Point(0, 24)
        Me.Panel113.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel113.Name = "Panel113"
        Me.Panel113.Size = New System.Drawing.Size(136, 69)
        Me.Panel113.TabIndex = 0
        '
        'CHANNELS_Groups
        '
        Me.CHANNELS_Groups.AllowUserToAddRows = False
        Me.CHANNELS_Groups.AllowUserToDeleteRows = False
        Me.CHANNELS_Groups.AllowUserToResizeColumns = False
        Me.CHANNELS_Groups.AllowUserToResizeRows = False
        Me.CHANNELS_Groups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CHANNELS_Groups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.CHANNELS_Groups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.CHANNELS_Groups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CHANNELS_Groups.ColumnHeadersVisible = False
        Me.CHANNELS_Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHANNELS_Groups.Location = New System.Drawing.Point(0, 0)
        Me.CHANNELS_Groups.MultiSelect = False
        Me.CHANNELS_Groups.Name = "CHANNELS_Groups"
        Me.CHANNELS_Groups.ReadOnly = True
        Me.CHANNELS_Groups.RowHeadersVisible = False
        Me.CHANNELS_Groups.RowHeadersWidth = 62
        Me.CHANNELS_Groups.RowTemplate.Height = 17
        Me.CHANNELS_Groups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CHANNELS_Groups.Size = New System.Drawing.Size(136, 69)
        Me.CHANNELS_Groups.StandardTab = True
        Me.CHANNELS_Groups.TabIndex = 0
        '
        'Panel114
        '
        Me.Panel114.Controls.Add(Me.Label39)
        Me.Panel114.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel114.Location = New System.Drawing.Point(226, 0)
        Me.Panel114.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel114.Name = "Panel114"
        Me.Panel114.Size = New System.Drawing.Size(136, 24)
        Me.Panel114.TabIndex = 7
        '
        'Label39
        '
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(0, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(136, 24)
        Me.Label39.TabIndex = 0
        Me.Label39.Tag = "LABEL_C_AVAILABLE"
        Me.Label39.Text = "Disponibili"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel115
        '
        Me.Panel115.Controls.Add(Me.Label40)
        Me.Panel115.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel115.Location = New System.Drawing.Point(0, 0)
        Me.Panel115.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel115.Name = "Panel115"
        Me.Panel115.Size = New System.Drawing.Size(136, 24)
        Me.Panel115.TabIndex = 8
        '
        'Label40
        '
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Location = New System.Drawing.Point(0, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(136, 24)
        Me.Label40.TabIndex = 0
        Me.Label40.Tag = "LABEL_C_CURRENT"
        Me.Label40.Text = "Correnti"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ExplorerLayout
        '
        Me.ExplorerLayout.ColumnCount = 1
        Me.ExplorerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExplorerLayout.Controls.Add(Me.ChannelsBar, 0, 0)
        Me.ExplorerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExplorerLayout.Location = New System.Drawing.Point(0, 0)
        Me.ExplorerLayout.Name = "ExplorerLayout"
        Me.ExplorerLayout.RowCount = 2
        Me.ExplorerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExplorerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.ExplorerLayout.Size = New System.Drawing.Size(359, 535)
        Me.ExplorerLayout.TabIndex = 1
        '
        'ChannelsBar
        '
        Me.ChannelsBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelsBar.Location = New System.Drawing.Point(4, 4)
        Me.ChannelsBar.Margin = New System.Windows.Forms.Padding(4)
        Me.ChannelsBar.Name = "ChannelsBar"
        Me.ChannelsBar.Size = New System.Drawing.Size(351, 527)
        Me.ChannelsBar.TabIndex = 1
        '
        'PanelBarra
        '
        Me.PanelBarra.Controls.Add(Me.ChannelsNavigator)
        Me.PanelBarra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBarra.Location = New System.Drawing.Point(1, 1)
        Me.PanelBarra.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBarra.Name = "PanelBarra"
        Me.PanelBarra.Size = New System.Drawing.Size(737, 35)
        Me.PanelBarra.TabIndex = 0
        '
        'ChannelsNavigator
        '
        Me.ChannelsNavigator.AddNewItem = Nothing
        Me.ChannelsNavigator.AutoSize = False
        Me.ChannelsNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.ChannelsNavigator.CountItemFormat = "{0}"
        Me.ChannelsNavigator.DeleteItem = Nothing
        Me.ChannelsNavigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelsNavigator.Enabled = False
        Me.ChannelsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ChannelsNavigator.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ChannelsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.ChannelsNavigator_AddNewItem, Me.ChannelsNavigator_Inherits, Me.ChannelsNavigator_CompleteWithDevice, Me.ChannelsNavigator_ImportFromA2l, Me.ChannelsNavigator_DeleteItem, Me.ChannelsNavigator_Links, Me.ChannelsNavigator_TSSizeChecker, Me.ChannelsNavigator_GestioneVariabiliELF, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Channel, Me.Filterlabel, Me.Filtrato})
        Me.ChannelsNavigator.Location = New System.Drawing.Point(0, 0)
        Me.ChannelsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.ChannelsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.ChannelsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.ChannelsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.ChannelsNavigator.Name = "ChannelsNavigator"
        Me.ChannelsNavigator.PositionItem = Me.BindingNavigatorPositionItem
        Me.ChannelsNavigator.Size = New System.Drawing.Size(737, 35)
        Me.ChannelsNavigator.TabIndex = 0
        Me.ChannelsNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(32, 30)
        Me.BindingNavigatorCountItem.Text = "{0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(34, 30)
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(34, 30)
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Position"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 23)
        Me.BindingNavigatorPositionItem.Text = "0"
        Me.BindingNavigatorPositionItem.ToolTipText = "Current position"
        Me.BindingNavigatorPositionItem.Visible = False
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(34, 30)
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(34, 30)
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 35)
        '
        'ChannelsNavigator_AddNewItem
        '
        Me.ChannelsNavigator_AddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_AddNewItem.Image = CType(resources.GetObject("ChannelsNavigator_AddNewItem.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_AddNewItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_AddNewItem.Name = "ChannelsNavigator_AddNewItem"
        Me.ChannelsNavigator_AddNewItem.RightToLeftAutoMirrorImage = True
        Me.ChannelsNavigator_AddNewItem.Size = New System.Drawing.Size(34, 30)
        '
        'ChannelsNavigator_Inherits
        '
        Me.ChannelsNavigator_Inherits.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_Inherits.Image = My.Resources.Resources.CopyHS
        Me.ChannelsNavigator_Inherits.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_Inherits.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_Inherits.Name = "ChannelsNavigator_Inherits"
        Me.ChannelsNavigator_Inherits.Size = New System.Drawing.Size(34, 30)
        '
        'ChannelsNavigator_CompleteWithDevice
        '
        Me.ChannelsNavigator_CompleteWithDevice.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_CompleteWithDevice.Image = CType(resources.GetObject("ChannelsNavigator_CompleteWithDevice.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_CompleteWithDevice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_CompleteWithDevice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_CompleteWithDevice.Name = "ChannelsNavigator_CompleteWithDevice"
        Me.ChannelsNavigator_CompleteWithDevice.Size = New System.Drawing.Size(34, 30)
        '
        'ChannelsNavigator_ImportFromA2l
        '
        Me.ChannelsNavigator_ImportFromA2l.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_ImportFromA2l.Image = My.Resources.Resources.ASAM_16
        Me.ChannelsNavigator_ImportFromA2l.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_ImportFromA2l.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_ImportFromA2l.Name = "ChannelsNavigator_ImportFromA2l"
        Me.ChannelsNavigator_ImportFromA2l.Size = New System.Drawing.Size(34, 30)
        Me.ChannelsNavigator_ImportFromA2l.Text = "A2L"
        '
        'ChannelsNavigator_DeleteItem
        '
        Me.ChannelsNavigator_DeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_DeleteItem.Enabled = False
        Me.ChannelsNavigator_DeleteItem.Image = CType(resources.GetObject("ChannelsNavigator_DeleteItem.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_DeleteItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_DeleteItem.Name = "ChannelsNavigator_DeleteItem"
        Me.ChannelsNavigator_DeleteItem.RightToLeftAutoMirrorImage = True
        Me.ChannelsNavigator_DeleteItem.Size = New System.Drawing.Size(34, 30)
        '
        'ChannelsNavigator_Links
        '
        Me.ChannelsNavigator_Links.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_Links.Image = CType(resources.GetObject("ChannelsNavigator_Links.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_Links.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_Links.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_Links.Name = "ChannelsNavigator_Links"
        Me.ChannelsNavigator_Links.Size = New System.Drawing.Size(34, 30)
        '
        'ChannelsNavigator_TSSizeChecker
        '
        Me.ChannelsNavigator_TSSizeChecker.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_TSSizeChecker.Image = CType(resources.GetObject("ChannelsNavigator_TSSizeChecker.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_TSSizeChecker.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_TSSizeChecker.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_TSSizeChecker.Name = "ChannelsNavigator_TSSizeChecker"
        Me.ChannelsNavigator_TSSizeChecker.Size = New System.Drawing.Size(34, 30)
        Me.ChannelsNavigator_TSSizeChecker.Visible = False
        '
        'ChannelsNavigator_GestioneVariabiliELF
        '
        Me.ChannelsNavigator_GestioneVariabiliELF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_GestioneVariabiliELF.Image = My.Resources.Resources.elfhat
        Me.ChannelsNavigator_GestioneVariabiliELF.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_GestioneVariabiliELF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_GestioneVariabiliELF.Name = "ChannelsNavigator_GestioneVariabiliELF"
        Me.ChannelsNavigator_GestioneVariabiliELF.Size = New System.Drawing.Size(34, 30)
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
        Me.cerca.Size = New System.Drawing.Size(16, 30)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Channel
        '
        Me.RICERCATO_Channel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Channel.Name = "RICERCATO_Channel"
        Me.RICERCATO_Channel.Size = New System.Drawing.Size(250, 35)
        '
        'Filterlabel
        '
        Me.Filterlabel.Image = My.Resources.Resources.Filter161
        Me.Filterlabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Filterlabel.Name = "Filterlabel"
        Me.Filterlabel.Size = New System.Drawing.Size(16, 16)
        '
        'Filtrato
        '
        Me.Filtrato.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Filtrato.Name = "Filtrato"
        Me.Filtrato.Size = New System.Drawing.Size(250, 31)
        '
        'ContextMenuStrip1
        '
        Me.GetContextMenuStrip().ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.GetContextMenuStrip().Name = "ContextMenuStrip1"
        Me.GetContextMenuStrip().Size = New System.Drawing.Size(61, 4)
        '
        'ChannelsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ContenitoreCanali_EX)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ChannelsControl"
        Me.Size = New System.Drawing.Size(739, 579)
        Me.ContenitoreCanali_EX.ResumeLayout(False)
        Me.ChannelsMainSplitContainer.Panel1.ResumeLayout(False)
        Me.ChannelsMainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.ChannelsMainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ChannelsMainSplitContainer.ResumeLayout(False)
        Me.ContenitoreCanali_split.Panel1.ResumeLayout(False)
        Me.ContenitoreCanali_split.Panel2.ResumeLayout(False)
        CType(Me.ContenitoreCanali_split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContenitoreCanali_split.ResumeLayout(False)
        Me.tuttiGB.ResumeLayout(False)
        Me.tuttiGB.PerformLayout()
        Me.GroupBoxGruppi.ResumeLayout(False)
        Me.Channels_Values_GroupsLayout.ResumeLayout(False)
        Me.Panel110.ResumeLayout(False)
        Me.Panel111.ResumeLayout(False)
        Me.Panel112.ResumeLayout(False)
        CType(Me.CHANNELS_AvailableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel113.ResumeLayout(False)
        CType(Me.CHANNELS_Groups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel114.ResumeLayout(False)
        Me.Panel115.ResumeLayout(False)
        Me.ExplorerLayout.ResumeLayout(False)
        Me.PanelBarra.ResumeLayout(False)
        CType(Me.ChannelsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ChannelsNavigator.ResumeLayout(False)
        Me.ChannelsNavigator.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
