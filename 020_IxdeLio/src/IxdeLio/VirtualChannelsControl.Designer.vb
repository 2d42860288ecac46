Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VirtualChannelsControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VirtualChannelsControl))
        Me.ContenitoreCanali_EX = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelBarra = New System.Windows.Forms.Panel()
        Me.VirtualChannelsNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.VirtualChannelsNavigator_AddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.VirtualChannelsNavigator_CompleteWithDevice = New System.Windows.Forms.ToolStripButton()
        Me.VirtualChannelsNavigator_DeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_VirtualChannel = New System.Windows.Forms.ToolStripTextBox()
        Me.Filterlabel = New System.Windows.Forms.ToolStripLabel()
        Me.Filtrato = New System.Windows.Forms.ToolStripTextBox()
        Me.PanelDati = New System.Windows.Forms.Panel()
        Me.VirtualChannelsMainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ContenitoreCanali_split = New System.Windows.Forms.SplitContainer()
        Me.tuttiGB = New System.Windows.Forms.GroupBox()
        Me.VIRTUALCHANNELS_ALL = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.CanDatiO2 = New System.Windows.Forms.TextBox()
        Me.CanDatiG2 = New System.Windows.Forms.TextBox()
        Me.CanDatiTipo = New System.Windows.Forms.TextBox()
        Me.CanDatiO1 = New System.Windows.Forms.TextBox()
        Me.CanDatiG1 = New System.Windows.Forms.TextBox()
        Me.CanDatiLoggerNBytes = New System.Windows.Forms.TextBox()
        Me.DTBSCROLL = New System.Windows.Forms.HScrollBar()
        Me.GroupBoxGruppi = New System.Windows.Forms.GroupBox()
        Me.Values_GroupsLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel110 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Panel111 = New System.Windows.Forms.Panel()
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo = New System.Windows.Forms.Button()
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo = New System.Windows.Forms.Button()
        Me.Panel112 = New System.Windows.Forms.Panel()
        Me.VIRTUALCHANNELS_AvailableGroups = New System.Windows.Forms.DataGridView()
        Me.Panel113 = New System.Windows.Forms.Panel()
        Me.VIRTUALCHANNELS_Groups = New System.Windows.Forms.DataGridView()
        Me.Panel114 = New System.Windows.Forms.Panel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Panel115 = New System.Windows.Forms.Panel()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.NaviLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.VirtualChannelsBar = New ValnoTix.PropertyControl()
        Me.ContextMenuStrip_Channel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContenitoreCanali_EX.SuspendLayout()
        Me.PanelBarra.SuspendLayout()
        CType(Me.VirtualChannelsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VirtualChannelsNavigator.SuspendLayout()
        Me.PanelDati.SuspendLayout()
        CType(Me.VirtualChannelsMainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VirtualChannelsMainSplitContainer.Panel1.SuspendLayout()
        Me.VirtualChannelsMainSplitContainer.Panel2.SuspendLayout()
        Me.VirtualChannelsMainSplitContainer.SuspendLayout()
        CType(Me.ContenitoreCanali_split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContenitoreCanali_split.Panel1.SuspendLayout()
        Me.ContenitoreCanali_split.Panel2.SuspendLayout()
        Me.ContenitoreCanali_split.SuspendLayout()
        Me.tuttiGB.SuspendLayout()
        Me.GroupBoxGruppi.SuspendLayout()
        Me.Values_GroupsLayOut.SuspendLayout()
        Me.Panel110.SuspendLayout()
        Me.Panel111.SuspendLayout()
        Me.Panel112.SuspendLayout()
        CType(Me.VIRTUALCHANNELS_AvailableGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel113.SuspendLayout()
        CType(Me.VIRTUALCHANNELS_Groups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel114.SuspendLayout()
        Me.Panel115.SuspendLayout()
        Me.NaviLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContenitoreCanali_EX
        '
        Me.ContenitoreCanali_EX.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.ContenitoreCanali_EX.ColumnCount = 1
        Me.ContenitoreCanali_EX.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCanali_EX.Controls.Add(Me.PanelBarra, 0, 0)
        Me.ContenitoreCanali_EX.Controls.Add(Me.PanelDati, 0, 1)
        Me.ContenitoreCanali_EX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreCanali_EX.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreCanali_EX.Name = "ContenitoreCanali_EX"
        Me.ContenitoreCanali_EX.RowCount = 2
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCanali_EX.Size = New System.Drawing.Size(777, 616)
        Me.ContenitoreCanali_EX.TabIndex = 34
        '
        'PanelBarra
        '
        Me.PanelBarra.Controls.Add(Me.VirtualChannelsNavigator)
        Me.PanelBarra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBarra.Location = New System.Drawing.Point(1, 1)
        Me.PanelBarra.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBarra.Name = "PanelBarra"
        Me.PanelBarra.Size = New System.Drawing.Size(775, 35)
        Me.PanelBarra.TabIndex = 0
        '
        'VirtualChannelsNavigator
        '
        Me.VirtualChannelsNavigator.AddNewItem = Nothing
        Me.VirtualChannelsNavigator.AutoSize = False
        Me.VirtualChannelsNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.VirtualChannelsNavigator.CountItemFormat = "{0}"
        Me.VirtualChannelsNavigator.DeleteItem = Nothing
        Me.VirtualChannelsNavigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VirtualChannelsNavigator.Enabled = False
        Me.VirtualChannelsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.VirtualChannelsNavigator.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.VirtualChannelsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.VirtualChannelsNavigator_AddNewItem, Me.VirtualChannelsNavigator_CompleteWithDevice, Me.VirtualChannelsNavigator_DeleteItem, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_VirtualChannel, Me.Filterlabel, Me.Filtrato})
        Me.VirtualChannelsNavigator.Location = New System.Drawing.Point(0, 0)
        Me.VirtualChannelsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.VirtualChannelsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.VirtualChannelsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.VirtualChannelsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.VirtualChannelsNavigator.Name = "VirtualChannelsNavigator"
        Me.VirtualChannelsNavigator.PositionItem = Me.BindingNavigatorPositionItem
        Me.VirtualChannelsNavigator.Size = New System.Drawing.Size(775, 35)
        Me.VirtualChannelsNavigator.TabIndex = 0
        Me.VirtualChannelsNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(21, 32)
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
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 32)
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
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 35)
        '
        'VirtualChannelsNavigator_AddNewItem
        '
        Me.VirtualChannelsNavigator_AddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.VirtualChannelsNavigator_AddNewItem.Image = CType(resources.GetObject("VirtualChannelsNavigator_AddNewItem.Image"), System.Drawing.Image)
        Me.VirtualChannelsNavigator_AddNewItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.VirtualChannelsNavigator_AddNewItem.Name = "VirtualChannelsNavigator_AddNewItem"
        Me.VirtualChannelsNavigator_AddNewItem.RightToLeftAutoMirrorImage = True
        Me.VirtualChannelsNavigator_AddNewItem.Size = New System.Drawing.Size(23, 32)
        '
        'VirtualChannelsNavigator_CompleteWithDevice
        '
        Me.VirtualChannelsNavigator_CompleteWithDevice.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.VirtualChannelsNavigator_CompleteWithDevice.Image = CType(resources.GetObject("VirtualChannelsNavigator_CompleteWithDevice.Image"), System.Drawing.Image)
        Me.VirtualChannelsNavigator_CompleteWithDevice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.VirtualChannelsNavigator_CompleteWithDevice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.VirtualChannelsNavigator_CompleteWithDevice.Name = "VirtualChannelsNavigator_CompleteWithDevice"
        Me.VirtualChannelsNavigator_CompleteWithDevice.Size = New System.Drawing.Size(23, 32)
        Me.VirtualChannelsNavigator_CompleteWithDevice.Visible = False
        '
        'VirtualChannelsNavigator_DeleteItem
        '
        Me.VirtualChannelsNavigator_DeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.VirtualChannelsNavigator_DeleteItem.Enabled = False
        Me.VirtualChannelsNavigator_DeleteItem.Image = CType(resources.GetObject("VirtualChannelsNavigator_DeleteItem.Image"), System.Drawing.Image)
        Me.VirtualChannelsNavigator_DeleteItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.VirtualChannelsNavigator_DeleteItem.Name = "VirtualChannelsNavigator_DeleteItem"
        Me.VirtualChannelsNavigator_DeleteItem.RightToLeftAutoMirrorImage = True
        Me.VirtualChannelsNavigator_DeleteItem.Size = New System.Drawing.Size(23, 32)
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
        'RICERCATO_VirtualChannel
        '
        Me.RICERCATO_VirtualChannel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_VirtualChannel.Name = "RICERCATO_VirtualChannel"
        Me.RICERCATO_VirtualChannel.Size = New System.Drawing.Size(250, 35)
        '
        'Filterlabel
        '
        Me.Filterlabel.Image = My.Resources.Resources.Filter161
        Me.Filterlabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Filterlabel.Name = "Filterlabel"
        Me.Filterlabel.Size = New System.Drawing.Size(16, 32)
        '
        'Filtrato
        '
        Me.Filtrato.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Filtrato.Name = "Filtrato"
        Me.Filtrato.Size = New System.Drawing.Size(250, 35)
        '
        'PanelDati
        '
        Me.PanelDati.Controls.Add(Me.VirtualChannelsMainSplitContainer)
        Me.PanelDati.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDati.Location = New System.Drawing.Point(1, 37)
        Me.PanelDati.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelDati.Name = "PanelDati"
        Me.PanelDati.Size = New System.Drawing.Size(775, 578)
        Me.PanelDati.TabIndex = 1
        '
        'VirtualChannelsMainSplitContainer
        '
        Me.VirtualChannelsMainSplitContainer.BackColor = System.Drawing.Color.Transparent
        Me.VirtualChannelsMainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VirtualChannelsMainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.VirtualChannelsMainSplitContainer.Name = "VirtualChannelsMainSplitContainer"
        '
        'VirtualChannelsMainSplitContainer.Panel1
        '
        Me.VirtualChannelsMainSplitContainer.Panel1.Controls.Add(Me.ContenitoreCanali_split)
        '
        'VirtualChannelsMainSplitContainer.Panel2
        '
        Me.VirtualChannelsMainSplitContainer.Panel2.Controls.Add(Me.NaviLayout)
        Me.VirtualChannelsMainSplitContainer.Size = New System.Drawing.Size(775, 578)
        Me.VirtualChannelsMainSplitContainer.SplitterDistance = 391
        Me.VirtualChannelsMainSplitContainer.TabIndex = 1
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
        Me.ContenitoreCanali_split.Size = New System.Drawing.Size(391, 578)
        Me.ContenitoreCanali_split.SplitterDistance = 446
        Me.ContenitoreCanali_split.TabIndex = 1
        '
        'tuttiGB
        '
        Me.tuttiGB.BackColor = System.Drawing.Color.Transparent
        Me.tuttiGB.Controls.Add(Me.VIRTUALCHANNELS_ALL)
        Me.tuttiGB.Controls.Add(Me.CanDatiO2)
        Me.tuttiGB.Controls.Add(Me.CanDatiG2)
        Me.tuttiGB.Controls.Add(Me.CanDatiTipo)
        Me.tuttiGB.Controls.Add(Me.CanDatiO1)
        Me.tuttiGB.Controls.Add(Me.CanDatiG1)
        Me.tuttiGB.Controls.Add(Me.CanDatiLoggerNBytes)
        Me.tuttiGB.Controls.Add(Me.DTBSCROLL)
        Me.tuttiGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tuttiGB.Location = New System.Drawing.Point(0, 0)
        Me.tuttiGB.Name = "tuttiGB"
        Me.tuttiGB.Size = New System.Drawing.Size(391, 446)
        Me.tuttiGB.TabIndex = 1
        Me.tuttiGB.TabStop = False
        Me.tuttiGB.Tag = "LABEL_C_ALL"
        Me.tuttiGB.Text = "listaCompleta"
        '
        'VIRTUALCHANNELS_ALL
        '
        Me.VIRTUALCHANNELS_ALL.BackColor = System.Drawing.Color.White
        Me.VIRTUALCHANNELS_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VIRTUALCHANNELS_ALL.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.VIRTUALCHANNELS_ALL.ForeColor = System.Drawing.Color.Black
        Me.VIRTUALCHANNELS_ALL.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"
        Me.VIRTUALCHANNELS_ALL.Location = New System.Drawing.Point(3, 22)
        Me.VIRTUALCHANNELS_ALL.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.VIRTUALCHANNELS_ALL.Name = "VIRTUALCHANNELS_ALL"
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.CellMergeMode = DevComponents.DotNetBar.SuperGrid.CellMergeMode.VisibleRows
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.ColumnHeader.FilterImageVisibility = DevComponents.DotNetBar.SuperGrid.ImageVisibility.[True]
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.ColumnHeader.ShowFilterToolTips = False
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.ColumnHeaderClickBehavior = DevComponents.DotNetBar.SuperGrid.ColumnHeaderClickBehavior.[Default]
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.EnableCellMerging = True
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.EnableColumnFiltering = True
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.EnableFiltering = True
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.EnableRowFiltering = True
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.Filter.RowHeight = 20
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.Filter.ShowPanelFilterExpr = True
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.Filter.ShowToolTips = False
        Me.VIRTUALCHANNELS_ALL.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.Cell
        Me.VIRTUALCHANNELS_ALL.ShowCustomFilterHelp = False
        Me.VIRTUALCHANNELS_ALL.Size = New System.Drawing.Size(385, 421)
        Me.VIRTUALCHANNELS_ALL.TabIndex = 125
        Me.VIRTUALCHANNELS_ALL.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Cell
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
        Me.CanDatiO2.Size = New System.Drawing.Size(165, 26)
        Me.CanDatiO2.TabIndex = 123
        Me.CanDatiO2.Tag = "O2"
        Me.CanDatiO2.Text = "CanDatiO2"
        Me.CanDatiO2.Visible = False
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
        Me.CanDatiG2.Size = New System.Drawing.Size(165, 26)
        Me.CanDatiG2.TabIndex = 122
        Me.CanDatiG2.Tag = "G2"
        Me.CanDatiG2.Text = "CanDatiG2"
        Me.CanDatiG2.Visible = False
        '
        'CanDatiTipo
        '
        Me.CanDatiTipo.AcceptsReturn = True
        Me.CanDatiTipo.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiTipo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiTipo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiTipo.Location = New System.Drawing.Point(247, -3)
        Me.CanDatiTipo.MaxLength = 0
        Me.CanDatiTipo.Name = "CanDatiTipo"
        Me.CanDatiTipo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiTipo.Size = New System.Drawing.Size(55, 26)
        Me.CanDatiTipo.TabIndex = 38
        Me.CanDatiTipo.Tag = "Type"
        Me.CanDatiTipo.Text = "CanDatiTipo"
        Me.CanDatiTipo.Visible = False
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
        Me.CanDatiO1.Size = New System.Drawing.Size(165, 26)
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
        Me.CanDatiG1.Size = New System.Drawing.Size(165, 26)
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
        Me.CanDatiLoggerNBytes.Location = New System.Drawing.Point(134, -12)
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
        Me.DTBSCROLL.Cursor = System.Windows.Forms.Cursors.Default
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
        'GroupBoxGruppi
        '
        Me.GroupBoxGruppi.Controls.Add(Me.Values_GroupsLayOut)
        Me.GroupBoxGruppi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxGruppi.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxGruppi.Name = "GroupBoxGruppi"
        Me.GroupBoxGruppi.Size = New System.Drawing.Size(391, 128)
        Me.GroupBoxGruppi.TabIndex = 2
        Me.GroupBoxGruppi.TabStop = False
        Me.GroupBoxGruppi.Tag = "LABEL_C_GROUPS"
        Me.GroupBoxGruppi.Text = "GRUPPI"
        '
        'Values_GroupsLayOut
        '
        Me.Values_GroupsLayOut.ColumnCount = 3
        Me.Values_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Values_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.Values_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel110, 1, 0)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel111, 1, 1)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel112, 2, 1)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel113, 0, 1)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel114, 2, 0)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel115, 0, 0)
        Me.Values_GroupsLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Values_GroupsLayOut.Location = New System.Drawing.Point(3, 22)
        Me.Values_GroupsLayOut.Name = "Values_GroupsLayOut"
        Me.Values_GroupsLayOut.RowCount = 2
        Me.Values_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Values_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Values_GroupsLayOut.Size = New System.Drawing.Size(385, 103)
        Me.Values_GroupsLayOut.TabIndex = 0
        '
        'Panel110
        '
        Me.Panel110.Controls.Add(Me.Label38)
        Me.Panel110.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel110.Location = New System.Drawing.Point(147, 0)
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
        Me.Panel111.Controls.Add(Me.VIRTUALCHANNELS_AggiungiLinkAGruppo)
        Me.Panel111.Controls.Add(Me.VIRTUALCHANNELS_eliminaLinkAGruppo)
        Me.Panel111.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel111.Location = New System.Drawing.Point(147, 24)
        Me.Panel111.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel111.Name = "Panel111"
        Me.Panel111.Size = New System.Drawing.Size(90, 79)
        Me.Panel111.TabIndex = 1
        '
        'VIRTUALCHANNELS_AggiungiLinkAGruppo
        '
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.Image = My.Resources.Resources.DataContainer_MovePreviousHS
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.Location = New System.Drawing.Point(46, 30)
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.Name = "VIRTUALCHANNELS_AggiungiLinkAGruppo"
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.TabIndex = 1
        Me.VIRTUALCHANNELS_AggiungiLinkAGruppo.UseVisualStyleBackColor = True
        '
        'VIRTUALCHANNELS_eliminaLinkAGruppo
        '
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.Image = My.Resources.Resources.DataContainer_MoveNextHS1
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.Location = New System.Drawing.Point(3, 3)
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.Name = "VIRTUALCHANNELS_eliminaLinkAGruppo"
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.TabIndex = 0
        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.UseVisualStyleBackColor = True
        '
        'Panel112
        '
        Me.Panel112.Controls.Add(Me.VIRTUALCHANNELS_AvailableGroups)
        Me.Panel112.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel112.Location = New System.Drawing.Point(237, 24)
        Me.Panel112.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel112.Name = "Panel112"
        Me.Panel112.Size = New System.Drawing.Size(148, 79)
        Me.Panel112.TabIndex = 2
        '
        'VIRTUALCHANNELS_AvailableGroups
        '
        Me.VIRTUALCHANNELS_AvailableGroups.AllowUserToAddRows = False
        Me.VIRTUALCHANNELS_AvailableGroups.AllowUserToDeleteRows = False
        Me.VIRTUALCHANNELS_AvailableGroups.AllowUserToResizeColumns = False
        Me.VIRTUALCHANNELS_AvailableGroups.AllowUserToResizeRows = False
        Me.VIRTUALCHANNELS_AvailableGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.VIRTUALCHANNELS_AvailableGroups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.VIRTUALCHANNELS_AvailableGroups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.VIRTUALCHANNELS_AvailableGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VIRTUALCHANNELS_AvailableGroups.ColumnHeadersVisible = False
        Me.VIRTUALCHANNELS_AvailableGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VIRTUALCHANNELS_AvailableGroups.Location = New System.Drawing.Point(0, 0)
        Me.VIRTUALCHANNELS_AvailableGroups.MultiSelect = False
        Me.VIRTUALCHANNELS_AvailableGroups.Name = "VIRTUALCHANNELS_AvailableGroups"
        Me.VIRTUALCHANNELS_AvailableGroups.ReadOnly = True
        Me.VIRTUALCHANNELS_AvailableGroups.RowHeadersVisible = False
        Me.VIRTUALCHANNELS_AvailableGroups.RowTemplate.Height = 17
        Me.VIRTUALCHANNELS_AvailableGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.VIRTUALCHANNELS_AvailableGroups.Size = New System.Drawing.Size(148, 79)
        Me.VIRTUALCHANNELS_AvailableGroups.StandardTab = True
        Me.VIRTUALCHANNELS_AvailableGroups.TabIndex = 0
        '
        'Panel113
        '
        Me.Panel113.Controls.Add(Me.VIRTUALCHANNELS_Groups)
        Me.Panel113.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel113.Location = New System.Drawing.Point(0, 24)
        Me.Panel113.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel113.Name = "Panel113"
        Me.Panel113.Size = New System.Drawing.Size(147, 79)
        Me.Panel113.TabIndex = 0
        '
        'VIRTUALCHANNELS_Groups
        '
        Me.VIRTUALCHANNELS_Groups.AllowUserToAddRows = False
        Me.VIRTUALCHANNELS_Groups.AllowUserToDeleteRows = False
        Me.VIRTUALCHANNELS_Groups.AllowUserToResizeColumns = False
        Me.VIRTUALCHANNELS_Groups.AllowUserToResizeRows = False
        Me.VIRTUALCHANNELS_Groups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.VIRTUALCHANNELS_Groups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.VIRTUALCHANNELS_Groups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.VIRTUALCHANNELS_Groups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VIRTUALCHANNELS_Groups.ColumnHeadersVisible = False
        Me.VIRTUALCHANNELS_Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VIRTUALCHANNELS_Groups.Location = New System.Drawing.Point(0, 0)
        Me.VIRTUALCHANNELS_Groups.MultiSelect = False
        Me.VIRTUALCHANNELS_Groups.Name = "VIRTUALCHANNELS_Groups"
        Me.VIRTUALCHANNELS_Groups.ReadOnly = True
        Me.VIRTUALCHANNELS_Groups.RowHeadersVisible = False
        Me.VIRTUALCHANNELS_Groups.RowTemplate.Height = 17
        Me.VIRTUALCHANNELS_Groups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.VIRTUALCHANNELS_Groups.Size = New System.Drawing.Size(147, 79)
        Me.VIRTUALCHANNELS_Groups.StandardTab = True
        Me.VIRTUALCHANNELS_Groups.TabIndex = 0
        '
        'Panel114
        '
        Me.Panel114.Controls.Add(Me.Label39)
        Me.Panel114.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel114.Location = New System.Drawing.Point(237, 0)
        Me.Panel114.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel114.Name = "Panel114"
        Me.Panel114.Size = New System.Drawing.Size(148, 24)
        Me.Panel114.TabIndex = 7
        '
        'Label39
        '
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(0, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(148, 24)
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
        Me.Panel115.Size = New System.Drawing.Size(147, 24)
        Me.Panel115.TabIndex = 8
        '
        'Label40
        '
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Location = New System.Drawing.Point(0, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(147, 24)
        Me.Label40.TabIndex = 0
        Me.Label40.Tag = "LABEL_C_CURRENT"
        Me.Label40.Text = "Correnti"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'NaviLayout
        '
        Me.NaviLayout.ColumnCount = 1
        Me.NaviLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NaviLayout.Controls.Add(Me.VirtualChannelsBar, 0, 0)
        Me.NaviLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NaviLayout.Location = New System.Drawing.Point(0, 0)
        Me.NaviLayout.Name = "NaviLayout"
        Me.NaviLayout.RowCount = 2
        Me.NaviLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NaviLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.NaviLayout.Size = New System.Drawing.Size(380, 578)
        Me.NaviLayout.TabIndex = 1
        '
        'VirtualChannelsBar
        '
        Me.VirtualChannelsBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VirtualChannelsBar.Location = New System.Drawing.Point(4, 5)
        Me.VirtualChannelsBar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.VirtualChannelsBar.Name = "VirtualChannelsBar"
        Me.VirtualChannelsBar.Size = New System.Drawing.Size(372, 568)
        Me.VirtualChannelsBar.TabIndex = 1
        '
        'ContextMenuStrip_Channel
        '
        Me.ContextMenuStrip_Channel.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip_Channel.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip_Channel.Size = New System.Drawing.Size(61, 4)
        '
        'VirtualChannelsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ContenitoreCanali_EX)
        Me.Name = "VirtualChannelsControl"
        Me.Size = New System.Drawing.Size(777, 616)
        Me.ContenitoreCanali_EX.ResumeLayout(False)
        Me.PanelBarra.ResumeLayout(False)
        CType(Me.VirtualChannelsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VirtualChannelsNavigator.ResumeLayout(False)
        Me.VirtualChannelsNavigator.PerformLayout()
        Me.PanelDati.ResumeLayout(False)
        Me.VirtualChannelsMainSplitContainer.Panel1.ResumeLayout(False)
        Me.VirtualChannelsMainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.VirtualChannelsMainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VirtualChannelsMainSplitContainer.ResumeLayout(False)
        Me.ContenitoreCanali_split.Panel1.ResumeLayout(False)
        Me.ContenitoreCanali_split.Panel2.ResumeLayout(False)
        CType(Me.ContenitoreCanali_split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContenitoreCanali_split.ResumeLayout(False)
        Me.tuttiGB.ResumeLayout(False)
        Me.tuttiGB.PerformLayout()
        Me.GroupBoxGruppi.ResumeLayout(False)
        Me.Values_GroupsLayOut.ResumeLayout(False)
        Me.Panel110.ResumeLayout(False)
        Me.Panel111.ResumeLayout(False)
        Me.Panel112.ResumeLayout(False)
        CType(Me.VIRTUALCHANNELS_AvailableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel113.ResumeLayout(False)
        CType(Me.VIRTUALCHANNELS_Groups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel114.ResumeLayout(False)
        Me.Panel115.ResumeLayout(False)
        Me.NaviLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContenitoreCanali_EX As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelBarra As System.Windows.Forms.Panel
    Friend WithEvents VirtualChannelsNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents VirtualChannelsNavigator_AddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents VirtualChannelsNavigator_CompleteWithDevice As System.Windows.Forms.ToolStripButton
    Friend WithEvents VirtualChannelsNavigator_DeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_VirtualChannel As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents PanelDati As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuStrip_Channel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents VirtualChannelsMainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ContenitoreCanali_split As System.Windows.Forms.SplitContainer
    Friend WithEvents tuttiGB As System.Windows.Forms.GroupBox
    Public WithEvents CanDatiO2 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiG2 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiTipo As System.Windows.Forms.TextBox
    Public WithEvents CanDatiO1 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiG1 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiLoggerNBytes As System.Windows.Forms.TextBox
    Public WithEvents DTBSCROLL As System.Windows.Forms.HScrollBar
    Friend WithEvents GroupBoxGruppi As System.Windows.Forms.GroupBox
    Friend WithEvents Values_GroupsLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel110 As System.Windows.Forms.Panel
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Panel111 As System.Windows.Forms.Panel
    Friend WithEvents VIRTUALCHANNELS_AggiungiLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents VIRTUALCHANNELS_eliminaLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents Panel112 As System.Windows.Forms.Panel
    Friend WithEvents VIRTUALCHANNELS_AvailableGroups As System.Windows.Forms.DataGridView
    Friend WithEvents Panel113 As System.Windows.Forms.Panel
    Friend WithEvents VIRTUALCHANNELS_Groups As System.Windows.Forms.DataGridView
    Friend WithEvents Panel114 As System.Windows.Forms.Panel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Panel115 As System.Windows.Forms.Panel
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents NaviLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents VirtualChannelsBar As ValnoTix.PropertyControl
    Friend WithEvents Filterlabel As ToolStripLabel
    Friend WithEvents Filtrato As ToolStripTextBox
    Friend WithEvents VIRTUALCHANNELS_ALL As DevComponents.DotNetBar.SuperGrid.SuperGridControl
End Class
End Namespace
