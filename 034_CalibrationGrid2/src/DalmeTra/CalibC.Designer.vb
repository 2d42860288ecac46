Namespace DalmeTra
Partial Class CalibC
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(CalibC))
        PARTI = New TabControl()
        GENERALE = New TabPage()
        VARIABILI = New TabPage()
        GeneraleLayout = New TableLayoutPanel()
        DEVICESCELTO = New GroupBox()
        LayoutCaricamenti = New TableLayoutPanel()
        dimdescriptor = New Label()
        DeviceName = New Label()
        DeviceNameLabel = New Label()
        Label3 = New Label()
        CalibrationIndex = New Label()
        CalibrationIndexLabel = New Label()
        DESCRITTORE_TITOLO = New Label()
        DESCRITTORE_LABEL = New Label()
        INFOTABELLACARICATA = New GroupBox()
        LayoutInfoTabella = New TableLayoutPanel()
        dimcalibration = New Label()
        Label4 = New Label()
        NOME_TITOLO = New Label()
        NOME_LABEL = New Label()
        IllegalName = New PictureBox()
        Note_Button = New Button()
        DATA_TITOLO = New Label()
        DATA_LABEL = New Label()
        ModificaNomeEData = New Button()
        CHECKSUM_LABEL0 = New Label()
        CHECKSUM_LABEL = New Label()
        truncal = New Button()
        NOTE_TITOLO = New Label()
        note_su_tabella_GO = New Button()
        MainSplitContainer1 = New SplitContainer()
        MainNavigationPane = New DevComponents.DotNetBar.NavigationPane()
        NavigationPanePanel1 = New DevComponents.DotNetBar.NavigationPanePanel()
        GRANDEZZE = New GroupBox()
        SplitGruppiEOggetti = New SplitContainer()
        ListaInfoSplitContainer = New SplitContainer()
        ElencoGruppiEOggettiTreeDEV = New DevComponents.AdvTree.AdvTree()
        columnHeader7 = New DevComponents.AdvTree.ColumnHeader()
        MyNormalNodeStyle = New DevComponents.DotNetBar.ElementStyle()
        MySelectedNodeStyle = New DevComponents.DotNetBar.ElementStyle()
        InfoControl = New DevComponents.DotNetBar.SuperTabControl()
        SuperTabControlPanel1 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Notes = New TextBox()
        NotesTabItem = New DevComponents.DotNetBar.SuperTabItem()
        SuperTabControlPanel3 = New DevComponents.DotNetBar.SuperTabControlPanel()
        HistoryGrid = New DataGridView()
        Entry_STATE = New DataGridViewTextBoxColumn()
        Entry_CSUS = New DataGridViewTextBoxColumn()
        Entry_DATE = New DataGridViewTextBoxColumn()
        Entry_CSWP = New DataGridViewTextBoxColumn()
        Entry_CSPR = New DataGridViewTextBoxColumn()
        Entry_REMARK = New DataGridViewTextBoxColumn()
        Entry_CSTV = New DataGridViewTextBoxColumn()
        Entry_CSTO = New DataGridViewTextBoxColumn()
        Entry_CSPI = New DataGridViewTextBoxColumn()
        Entry_CSDI = New DataGridViewTextBoxColumn()
        Entry_SD = New DataGridViewTextBoxColumn()
        HistoryTabItem = New DevComponents.DotNetBar.SuperTabItem()
        SuperTabControlPanel2 = New DevComponents.DotNetBar.SuperTabControlPanel()
        LayoutMappa = New TableLayoutPanel()
        PannelloZoom = New Panel()
        QZoom = New Label()
        labelZoom = New Label()
        trackBarZoom = New TrackBar()
        AlberoMappa = New DevComponents.Tree.TreeGX()
        RootNode = New DevComponents.Tree.Node()
        SetPrimaryNodeConnector(New DevComponents.Tree.NodeConnector())
        ElementStyle1 = New DevComponents.Tree.ElementStyle()
        SetSecondaryNodeConnector(New DevComponents.Tree.NodeConnector())
        RelationTabItem = New DevComponents.DotNetBar.SuperTabItem()
        ButtonItemData = New DevComponents.DotNetBar.ButtonItem()
        NavigationPanePanel2 = New DevComponents.DotNetBar.NavigationPanePanel()
        ButtonItemDevice = New DevComponents.DotNetBar.ButtonItem()
        GroupBoxPrincipaleArrayCalibrazione = New GroupBox()
        LayOutVettore = New TableLayoutPanel()
        SplitGridE2D = New SplitContainer()
        SplitGridE3d = New SplitContainer()
        Grid_layout = New TableLayoutPanel()
        BPGrid_Row0 = New DevComponents.DotNetBar.Controls.DataGridViewX()
        BPGrid_Column0 = New DevComponents.DotNetBar.Controls.DataGridViewX()
        Sfondogrid = New Panel()
        PanelExGrid = New DevComponents.DotNetBar.PanelEx()
        Grid_New = New DevComponents.DotNetBar.Controls.DataGridViewX()
        Column1 = New DataGridViewTextBoxColumn()
        Column2 = New DataGridViewTextBoxColumn()
        GridExpandableSplitter = New DevComponents.DotNetBar.ExpandableSplitter()
        EditOptions = New DevComponents.DotNetBar.Controls.GroupPanel()
        EditLayout = New DevComponents.DotNetBar.Layout.LayoutControl()
        PercShiftDI = New DevComponents.Editors.DoubleInput()
        PercDI = New DevComponents.Editors.DoubleInput()
        AbsShiftIncDI = New DevComponents.Editors.DoubleInput()
        AbsIncDI = New DevComponents.Editors.DoubleInput()
        PercCheckBox = New DevComponents.DotNetBar.Controls.CheckBoxX()
        AbsCheckBox = New DevComponents.DotNetBar.Controls.CheckBoxX()
        AbsCheckLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
        AbsIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
        AbsShiftIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
        LayoutControlItem1 = New DevComponents.DotNetBar.Layout.LayoutControlItem()
        PercIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
        PercShiftIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
        Grafici = New SplitContainer()
        Chart3d = New Nevron.Chart.WinForm.NChartControl()
        Menu3d = New ToolStrip()
        ButtonALV = New ToolStripButton()
        ButtonALH = New ToolStripButton()
        LayoutMenuEGrafico2d = New TableLayoutPanel()
        StripGrafico = New Nevron.Chart.WinForm.NChartControl()
        MenuStrip2d = New ToolStrip()
        ContenitoreDeiMenuPrincipali = New TableLayoutPanel()
        Panel1 = New Panel()
        Colors3D = New Button()
        ToolStripVettore = New ToolStrip()
        InfoAssiCondivisi = New Label()
        ToolStripOnLine = New ToolStrip()
        ContenitorePrincipale = New TableLayoutPanel()
        InfoStatusStrip = New StatusStrip()
        InfoStatusStrip_Changed = New ToolStripStatusLabel()
        InfoStatusStrip_CalibrationType = New ToolStripStatusLabel()
        InfoStatusStrip_Name = New ToolStripStatusLabel()
        separatornamereference = New ToolStripStatusLabel()
        InfoStatusStrip_ReferenceCalibrationLabel = New ToolStripStatusLabel()
        separatorreferencesession = New ToolStripStatusLabel()
        InfoStatusStrip_SessionLabel = New ToolStripStatusLabel()
        InfoStatusStrip_ProgressBar = New ToolStripProgressBar()
        ChildToolStrip2 = New ToolStrip()
        filemenu = New ToolStripDropDownButton()
        newmenu2 = New ToolStripMenuItem()
        loadfromfilemenu2 = New ToolStripMenuItem()
        Reloadmenu = New ToolStripMenuItem()
        importmenu = New ToolStripMenuItem()
        XMLImport = New ToolStripMenuItem()
        ECSX_UseFactoryNameAsSearchKeyMenu = New ToolStripMenuItem()
        ECSX_UseDisplayIdentifierAsSearchKeyMenu = New ToolStripMenuItem()
        CDFXToolStripMenuItem = New ToolStripMenuItem()
        CDFX_UseFactoryNameAsSearchKeyMenu = New ToolStripMenuItem()
        savemenu_Separator = New ToolStripSeparator()
        Savetofilemenu2 = New ToolStripMenuItem()
        Savetofileasmenu2 = New ToolStripMenuItem()
        exportmenu = New ToolStripMenuItem()
        loadreferencecalibrationmenu_separator = New ToolStripSeparator()
        loadreferencecalibrationmenu = New ToolStripMenuItem()
        unloadreferencecalibrationmenu = New ToolStripMenuItem()
        clonemenu_Separator = New ToolStripSeparator()
        Clonemenu2 = New ToolStripMenuItem()
        printmenu_Separator = New ToolStripSeparator()
        Printersetupmenu2 = New ToolStripMenuItem()
        Printmenu2 = New ToolStripMenuItem()
        closemenu_Separator = New ToolStripSeparator()
        Closemenu2 = New ToolStripMenuItem()
        modificamenu_separator = New ToolStripSeparator()
        modificamenu = New ToolStripDropDownButton()
        copiatuttomenu = New ToolStripMenuItem()
        copiasolovalorimenu = New ToolStripMenuItem()
        incollasolovalorimenu = New ToolStripMenuItem()
        Ricercato_Separator = New ToolStripSeparator()
        BinocoloPicture = New ToolStripButton()
        RICERCATO_Channel = New ToolStripTextBox()
        vback_Separator = New ToolStripSeparator()
        Vback = New ToolStripButton()
        FixArrays = New ToolStripButton()
        SfondoPrincipaleVariabili = New Panel()
        CommonDialogEditorSave = New SaveFileDialog()
        CommonDialogEditorFont = New FontDialog()
        CommonDialogEditorColor = New ColorDialog()
        CommonDialogEditorOpen = New OpenFileDialog()
        PrintDialog1 = New PrintDialog()
        tutti = New Label()
        Sfondo = New Panel()
        SetToolTipComponent(New ToolTip(_components))
        SetSuperTooltip2(New DevComponents.DotNetBar.SuperTooltip())
        DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn4 = New DataGridViewTextBoxColumn()
        SetRefreshTimer(New System.Windows.Forms.Timer(_components))
        ErrorLabel = New Label()
        PARTI.SuspendLayout()
        GeneraleLayout.SuspendLayout()
        DEVICESCELTO.SuspendLayout()
        LayoutCaricamenti.SuspendLayout()
        INFOTABELLACARICATA.SuspendLayout()
        LayoutInfoTabella.SuspendLayout()
        CType(IllegalName, ComponentModel.ISupportInitialize).BeginInit()
        CType(MainSplitContainer1, ComponentModel.ISupportInitialize).BeginInit()
        MainSplitContainer1.Panel1.SuspendLayout()
        MainSplitContainer1.Panel2.SuspendLayout()
        MainSplitContainer1.SuspendLayout()
        MainNavigationPane.SuspendLayout()
        NavigationPanePanel1.SuspendLayout()
        GRANDEZZE.SuspendLayout()
        CType(SplitGruppiEOggetti, ComponentModel.ISupportInitialize).BeginInit()
        SplitGruppiEOggetti.Panel2.SuspendLayout()
        SplitGruppiEOggetti.SuspendLayout()
        CType(ListaInfoSplitContainer, ComponentModel.ISupportInitialize).BeginInit()
        ListaInfoSplitContainer.Panel1.SuspendLayout()
        ListaInfoSplitContainer.Panel2.SuspendLayout()
        ListaInfoSplitContainer.SuspendLayout()
        CType(ElencoGruppiEOggettiTreeDEV, ComponentModel.ISupportInitialize).BeginInit()
        CType(InfoControl, ComponentModel.ISupportInitialize).BeginInit()
        InfoControl.SuspendLayout()
        SuperTabControlPanel1.SuspendLayout()
        SuperTabControlPanel3.SuspendLayout()
        CType(HistoryGrid, ComponentModel.ISupportInitialize).BeginInit()
        SuperTabControlPanel2.SuspendLayout()
        LayoutMappa.SuspendLayout()
        PannelloZoom.SuspendLayout()
        CType(trackBarZoom, ComponentModel.ISupportInitialize).BeginInit()
        CType(AlberoMappa, ComponentModel.ISupportInitialize).BeginInit()
        NavigationPanePanel2.SuspendLayout()
        GroupBoxPrincipaleArrayCalibrazione.SuspendLayout()
        LayOutVettore.SuspendLayout()
        CType(SplitGridE2D, ComponentModel.ISupportInitialize).BeginInit()
        SplitGridE2D.Panel1.SuspendLayout()
        SplitGridE2D.Panel2.SuspendLayout()
        SplitGridE2D.SuspendLayout()
        CType(SplitGridE3d, ComponentModel.ISupportInitialize).BeginInit()
        SplitGridE3d.Panel1.SuspendLayout()
        SplitGridE3d.Panel2.SuspendLayout()
        SplitGridE3d.SuspendLayout()
        Grid_layout.SuspendLayout()
        CType(BPGrid_Row0, ComponentModel.ISupportInitialize).BeginInit()
        CType(BPGrid_Column0, ComponentModel.ISupportInitialize).BeginInit()
        Sfondogrid.SuspendLayout()
        PanelExGrid.SuspendLayout()
        CType(Grid_New, ComponentModel.ISupportInitialize).BeginInit()
        EditOptions.SuspendLayout()
        EditLayout.SuspendLayout()
        CType(PercShiftDI, ComponentModel.ISupportInitialize).BeginInit()
        CType(PercDI, ComponentModel.ISupportInitialize).BeginInit()
        CType(AbsShiftIncDI, ComponentModel.ISupportInitialize).BeginInit()
        CType(AbsIncDI, ComponentModel.ISupportInitialize).BeginInit()
        CType(Grafici, ComponentModel.ISupportInitialize).BeginInit()
        Grafici.SuspendLayout()
        Menu3d.SuspendLayout()
        LayoutMenuEGrafico2d.SuspendLayout()
        ContenitoreDeiMenuPrincipali.SuspendLayout()
        Panel1.SuspendLayout()
        ContenitorePrincipale.SuspendLayout()
        InfoStatusStrip.SuspendLayout()
        ChildToolStrip2.SuspendLayout()
        SfondoPrincipaleVariabili.SuspendLayout()
        Sfondo.SuspendLayout()
        SuspendLayout()
        ' 
        ' PARTI
        ' 
        PARTI.Controls.Add(GENERALE)
        PARTI.Controls.Add(VARIABILI)
        PARTI.Location = New Point(3, 535)
        PARTI.Margin = New Padding(3, 1, 1, 1)
        PARTI.Name = "PARTI"
        PARTI.Padding = New Point(6, 1)
        PARTI.SelectedIndex = 0
        PARTI.Size = New Size(460, 32)
        PARTI.TabIndex = 70
        PARTI.Visible = False
        ' 
        ' GENERALE
        ' 
        GENERALE.Location = New Point(4, 20)
        GENERALE.Name = "GENERALE"
        GENERALE.Padding = New Padding(3)
        GENERALE.Size = New Size(452, 8)
        GENERALE.TabIndex = 0
        GENERALE.Tag = "TAB0"
        GENERALE.Text = "Gen"
        GENERALE.UseVisualStyleBackColor = True
        ' 
        ' VARIABILI
        ' 
        VARIABILI.Location = New Point(4, 20)
        VARIABILI.Name = "VARIABILI"
        VARIABILI.Padding = New Padding(3)
        VARIABILI.Size = New Size(452, 8)
        VARIABILI.TabIndex = 1
        VARIABILI.Tag = "TAB1"
        VARIABILI.Text = "Var"
        VARIABILI.UseVisualStyleBackColor = True
        ' 
        ' GeneraleLayout
        ' 
        GeneraleLayout.BackColor = Color.White
        GeneraleLayout.ColumnCount = 1
        GeneraleLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        GeneraleLayout.Controls.Add(DEVICESCELTO, 0, 0)
        GeneraleLayout.Controls.Add(INFOTABELLACARICATA, 0, 1)
        GeneraleLayout.Dock = DockStyle.Fill
        GeneraleLayout.Location = New Point(0, 0)
        GeneraleLayout.Name = "GeneraleLayout"
        GeneraleLayout.RowCount = 3
        GeneraleLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 130F))
        GeneraleLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 176F))
        GeneraleLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        GeneraleLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        GeneraleLayout.Size = New Size(292, 475)
        GeneraleLayout.TabIndex = 0
        ' 
        ' DEVICESCELTO
        ' 
        DEVICESCELTO.BackColor = Color.White
        DEVICESCELTO.Controls.Add(LayoutCaricamenti)
        DEVICESCELTO.Dock = DockStyle.Fill
        DEVICESCELTO.Location = New Point(3, 3)
        DEVICESCELTO.Name = "DEVICESCELTO"
        DEVICESCELTO.Size = New Size(286, 124)
        DEVICESCELTO.TabIndex = 0
        DEVICESCELTO.TabStop = False
        DEVICESCELTO.Tag = "DEVICE"
        DEVICESCELTO.Text = "DEVICESCELTO"
        ' 
        ' LayoutCaricamenti
        ' 
        LayoutCaricamenti.ColumnCount = 3
        LayoutCaricamenti.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        LayoutCaricamenti.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        LayoutCaricamenti.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        LayoutCaricamenti.Controls.Add(dimdescriptor, 2, 2)
        LayoutCaricamenti.Controls.Add(DeviceName, 2, 0)
        LayoutCaricamenti.Controls.Add(DeviceNameLabel, 1, 0)
        LayoutCaricamenti.Controls.Add(Label3, 1, 2)
        LayoutCaricamenti.Controls.Add(CalibrationIndex, 2, 3)
        LayoutCaricamenti.Controls.Add(CalibrationIndexLabel, 1, 3)
        LayoutCaricamenti.Controls.Add(DESCRITTORE_TITOLO, 1, 1)
        LayoutCaricamenti.Controls.Add(DESCRITTORE_LABEL, 2, 1)
        LayoutCaricamenti.Dock = DockStyle.Fill
        LayoutCaricamenti.Location = New Point(3, 16)
        LayoutCaricamenti.Name = "LayoutCaricamenti"
        LayoutCaricamenti.RowCount = 5
        LayoutCaricamenti.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutCaricamenti.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutCaricamenti.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutCaricamenti.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutCaricamenti.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        LayoutCaricamenti.Size = New Size(280, 105)
        LayoutCaricamenti.TabIndex = 0
        ' 
        ' dimdescriptor
        ' 
        dimdescriptor.BackColor = Color.Transparent
        dimdescriptor.BorderStyle = BorderStyle.Fixed3D
        dimdescriptor.Dock = DockStyle.Fill
        dimdescriptor.ForeColor = SystemColors.ControlText
        dimdescriptor.Location = New Point(173, 50)
        dimdescriptor.Name = "dimdescriptor"
        dimdescriptor.RightToLeft = RightToLeft.No
        dimdescriptor.Size = New Size(104, 25)
        dimdescriptor.TabIndex = 50
        dimdescriptor.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' DeviceName
        ' 
        DeviceName.AutoSize = True
        DeviceName.BackColor = Color.Transparent
        DeviceName.BorderStyle = BorderStyle.Fixed3D
        DeviceName.Dock = DockStyle.Fill
        DeviceName.Location = New Point(173, 0)
        DeviceName.Name = "DeviceName"
        DeviceName.Size = New Size(104, 25)
        DeviceName.TabIndex = 9
        DeviceName.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' DeviceNameLabel
        ' 
        DeviceNameLabel.AutoSize = True
        DeviceNameLabel.Dock = DockStyle.Fill
        DeviceNameLabel.Location = New Point(23, 0)
        DeviceNameLabel.Name = "DeviceNameLabel"
        DeviceNameLabel.Size = New Size(144, 25)
        DeviceNameLabel.TabIndex = 8
        DeviceNameLabel.Tag = "DEVICENAMELABEL"
        DeviceNameLabel.Text = "DN"
        DeviceNameLabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label3
        ' 
        Label3.BackColor = Color.Transparent
        Label3.Dock = DockStyle.Fill
        Label3.ForeColor = SystemColors.ControlText
        Label3.Location = New Point(23, 50)
        Label3.Name = "Label3"
        Label3.RightToLeft = RightToLeft.No
        Label3.Size = New Size(144, 25)
        Label3.TabIndex = 46
        Label3.Tag = "TEXT20"
        Label3.Text = "dimdescriptor"
        Label3.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' CalibrationIndex
        ' 
        CalibrationIndex.AutoSize = True
        CalibrationIndex.BackColor = Color.Transparent
        CalibrationIndex.BorderStyle = BorderStyle.Fixed3D
        CalibrationIndex.Dock = DockStyle.Fill
        CalibrationIndex.Location = New Point(173, 75)
        CalibrationIndex.Name = "CalibrationIndex"
        CalibrationIndex.Size = New Size(104, 25)
        CalibrationIndex.TabIndex = 6
        CalibrationIndex.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' CalibrationIndexLabel
        ' 
        CalibrationIndexLabel.AutoSize = True
        CalibrationIndexLabel.Dock = DockStyle.Fill
        CalibrationIndexLabel.Location = New Point(23, 75)
        CalibrationIndexLabel.Name = "CalibrationIndexLabel"
        CalibrationIndexLabel.Size = New Size(144, 25)
        CalibrationIndexLabel.TabIndex = 7
        CalibrationIndexLabel.Tag = "CALIBRATIONINDEXLABEL"
        CalibrationIndexLabel.Text = "CI"
        CalibrationIndexLabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' DESCRITTORE_TITOLO
        ' 
        DESCRITTORE_TITOLO.BackColor = Color.Transparent
        DESCRITTORE_TITOLO.Dock = DockStyle.Fill
        DESCRITTORE_TITOLO.ForeColor = SystemColors.ControlText
        DESCRITTORE_TITOLO.Location = New Point(23, 25)
        DESCRITTORE_TITOLO.Name = "DESCRITTORE_TITOLO"
        DESCRITTORE_TITOLO.RightToLeft = RightToLeft.No
        DESCRITTORE_TITOLO.Size = New Size(144, 25)
        DESCRITTORE_TITOLO.TabIndex = 46
        DESCRITTORE_TITOLO.Tag = "TEXT2"
        DESCRITTORE_TITOLO.Text = "DESCRITTORE"
        DESCRITTORE_TITOLO.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' DESCRITTORE_LABEL
        ' 
        DESCRITTORE_LABEL.BackColor = Color.Transparent
        DESCRITTORE_LABEL.BorderStyle = BorderStyle.Fixed3D
        DESCRITTORE_LABEL.Dock = DockStyle.Fill
        DESCRITTORE_LABEL.ForeColor = SystemColors.ControlText
        DESCRITTORE_LABEL.Location = New Point(173, 25)
        DESCRITTORE_LABEL.Name = "DESCRITTORE_LABEL"
        DESCRITTORE_LABEL.RightToLeft = RightToLeft.No
        DESCRITTORE_LABEL.Size = New Size(104, 25)
        DESCRITTORE_LABEL.TabIndex = 50
        DESCRITTORE_LABEL.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' INFOTABELLACARICATA
        ' 
        INFOTABELLACARICATA.BackColor = Color.White
        INFOTABELLACARICATA.Controls.Add(LayoutInfoTabella)
        INFOTABELLACARICATA.Dock = DockStyle.Fill
        INFOTABELLACARICATA.Location = New Point(3, 133)
        INFOTABELLACARICATA.Name = "INFOTABELLACARICATA"
        INFOTABELLACARICATA.Size = New Size(286, 170)
        INFOTABELLACARICATA.TabIndex = 2
        INFOTABELLACARICATA.TabStop = False
        INFOTABELLACARICATA.Tag = "FRAME1"
        INFOTABELLACARICATA.Text = "INFO TABELLA CARICATA"
        ' 
        ' LayoutInfoTabella
        ' 
        LayoutInfoTabella.AutoSize = True
        LayoutInfoTabella.ColumnCount = 4
        LayoutInfoTabella.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        LayoutInfoTabella.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        LayoutInfoTabella.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        LayoutInfoTabella.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 75F))
        LayoutInfoTabella.Controls.Add(dimcalibration, 2, 5)
        LayoutInfoTabella.Controls.Add(Label4, 1, 5)
        LayoutInfoTabella.Controls.Add(NOME_TITOLO, 1, 0)
        LayoutInfoTabella.Controls.Add(NOME_LABEL, 2, 0)
        LayoutInfoTabella.Controls.Add(IllegalName, 0, 0)
        LayoutInfoTabella.Controls.Add(Note_Button, 2, 4)
        LayoutInfoTabella.Controls.Add(DATA_TITOLO, 1, 1)
        LayoutInfoTabella.Controls.Add(DATA_LABEL, 2, 1)
        LayoutInfoTabella.Controls.Add(ModificaNomeEData, 3, 0)
        LayoutInfoTabella.Controls.Add(CHECKSUM_LABEL0, 1, 2)
        LayoutInfoTabella.Controls.Add(CHECKSUM_LABEL, 2, 2)
        LayoutInfoTabella.Controls.Add(truncal, 3, 5)
        LayoutInfoTabella.Controls.Add(NOTE_TITOLO, 1, 4)
        LayoutInfoTabella.Controls.Add(note_su_tabella_GO, 3, 4)
        LayoutInfoTabella.Dock = DockStyle.Fill
        LayoutInfoTabella.Location = New Point(3, 16)
        LayoutInfoTabella.Name = "LayoutInfoTabella"
        LayoutInfoTabella.RowCount = 8
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 10F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle(SizeType.Absolute, 25F))
        LayoutInfoTabella.RowStyles.Add(New RowStyle())
        LayoutInfoTabella.Size = New Size(280, 151)
        LayoutInfoTabella.TabIndex = 0
        ' 
        ' dimcalibration
        ' 
        dimcalibration.BackColor = Color.Transparent
        dimcalibration.BorderStyle = BorderStyle.Fixed3D
        dimcalibration.Dock = DockStyle.Fill
        dimcalibration.ForeColor = SystemColors.ControlText
        dimcalibration.Location = New Point(173, 110)
        dimcalibration.Name = "dimcalibration"
        dimcalibration.RightToLeft = RightToLeft.No
        dimcalibration.Size = New Size(29, 25)
        dimcalibration.TabIndex = 4
        dimcalibration.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' Label4
        ' 
        Label4.BackColor = Color.Transparent
        Label4.Dock = DockStyle.Fill
        Label4.ForeColor = SystemColors.ControlText
        Label4.Location = New Point(23, 110)
        Label4.Name = "Label4"
        Label4.RightToLeft = RightToLeft.No
        Label4.Size = New Size(144, 25)
        Label4.TabIndex = 45
        Label4.Tag = "TEXT21"
        Label4.Text = "dimcalibration"
        Label4.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' NOME_TITOLO
        ' 
        NOME_TITOLO.BackColor = Color.Transparent
        NOME_TITOLO.Dock = DockStyle.Fill
        NOME_TITOLO.ForeColor = SystemColors.ControlText
        NOME_TITOLO.Location = New Point(23, 0)
        NOME_TITOLO.Name = "NOME_TITOLO"
        NOME_TITOLO.RightToLeft = RightToLeft.No
        NOME_TITOLO.Size = New Size(144, 25)
        NOME_TITOLO.TabIndex = 45
        NOME_TITOLO.Tag = "TEXT0"
        NOME_TITOLO.Text = "Intestazione"
        NOME_TITOLO.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' NOME_LABEL
        ' 
        NOME_LABEL.BackColor = Color.Transparent
        NOME_LABEL.BorderStyle = BorderStyle.Fixed3D
        NOME_LABEL.Dock = DockStyle.Fill
        NOME_LABEL.ForeColor = SystemColors.ControlText
        NOME_LABEL.Location = New Point(173, 0)
        NOME_LABEL.Name = "NOME_LABEL"
        NOME_LABEL.RightToLeft = RightToLeft.No
        NOME_LABEL.Size = New Size(29, 25)
        NOME_LABEL.TabIndex = 0
        NOME_LABEL.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' IllegalName
        ' 
        IllegalName.Dock = DockStyle.Fill
        IllegalName.Image = My.Resources.Resources.Exmark
        IllegalName.Location = New Point(0, 0)
        IllegalName.Margin = New Padding(0)
        IllegalName.Name = "IllegalName"
        IllegalName.Size = New Size(20, 25)
        IllegalName.SizeMode = PictureBoxSizeMode.CenterImage
        IllegalName.TabIndex = 72
        IllegalName.TabStop = False
        IllegalName.Visible = False
        ' 
        ' Note_Button
        ' 
        Note_Button.Dock = DockStyle.Fill
        Note_Button.Location = New Point(170, 85)
        Note_Button.Margin = New Padding(0)
        Note_Button.Name = "Note_Button"
        Note_Button.Size = New Size(35, 25)
        Note_Button.TabIndex = 3
        Note_Button.Text = "..."
        Note_Button.UseVisualStyleBackColor = True
        Note_Button.Visible = False
        ' 
        ' DATA_TITOLO
        ' 
        DATA_TITOLO.BackColor = Color.Transparent
        DATA_TITOLO.Dock = DockStyle.Fill
        DATA_TITOLO.ForeColor = SystemColors.ControlText
        DATA_TITOLO.Location = New Point(23, 25)
        DATA_TITOLO.Name = "DATA_TITOLO"
        DATA_TITOLO.RightToLeft = RightToLeft.No
        DATA_TITOLO.Size = New Size(144, 25)
        DATA_TITOLO.TabIndex = 69
        DATA_TITOLO.Tag = "TEXT12"
        DATA_TITOLO.Text = "D&T"
        DATA_TITOLO.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' DATA_LABEL
        ' 
        DATA_LABEL.BackColor = Color.Transparent
        DATA_LABEL.BorderStyle = BorderStyle.Fixed3D
        DATA_LABEL.Dock = DockStyle.Fill
        DATA_LABEL.ForeColor = SystemColors.ControlText
        DATA_LABEL.Location = New Point(173, 25)
        DATA_LABEL.Name = "DATA_LABEL"
        DATA_LABEL.RightToLeft = RightToLeft.No
        DATA_LABEL.Size = New Size(29, 25)
        DATA_LABEL.TabIndex = 1
        DATA_LABEL.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' ModificaNomeEData
        ' 
        ModificaNomeEData.Dock = DockStyle.Fill
        ModificaNomeEData.Enabled = False
        ModificaNomeEData.Image = My.Resources.Resources.prompt_28
        ModificaNomeEData.Location = New Point(206, 1)
        ModificaNomeEData.Margin = New Padding(1)
        ModificaNomeEData.Name = "ModificaNomeEData"
        ModificaNomeEData.Size = New Size(73, 23)
        ModificaNomeEData.TabIndex = 0
        ModificaNomeEData.UseVisualStyleBackColor = True
        ' 
        ' CHECKSUM_LABEL0
        ' 
        CHECKSUM_LABEL0.AutoSize = True
        CHECKSUM_LABEL0.Dock = DockStyle.Fill
        CHECKSUM_LABEL0.Location = New Point(23, 50)
        CHECKSUM_LABEL0.Name = "CHECKSUM_LABEL0"
        CHECKSUM_LABEL0.Size = New Size(144, 25)
        CHECKSUM_LABEL0.TabIndex = 70
        CHECKSUM_LABEL0.Tag = "TEXT22"
        CHECKSUM_LABEL0.Text = "CSL"
        CHECKSUM_LABEL0.TextAlign = ContentAlignment.MiddleRight
        CHECKSUM_LABEL0.Visible = False
        ' 
        ' CHECKSUM_LABEL
        ' 
        CHECKSUM_LABEL.BorderStyle = BorderStyle.Fixed3D
        CHECKSUM_LABEL.Dock = DockStyle.Fill
        CHECKSUM_LABEL.Location = New Point(173, 50)
        CHECKSUM_LABEL.Name = "CHECKSUM_LABEL"
        CHECKSUM_LABEL.Size = New Size(29, 25)
        CHECKSUM_LABEL.TabIndex = 2
        CHECKSUM_LABEL.TextAlign = ContentAlignment.MiddleLeft
        CHECKSUM_LABEL.Visible = False
        ' 
        ' truncal
        ' 
        truncal.Dock = DockStyle.Fill
        truncal.Location = New Point(206, 111)
        truncal.Margin = New Padding(1)
        truncal.Name = "truncal"
        truncal.Size = New Size(73, 23)
        truncal.TabIndex = 2
        truncal.Tag = "BUTTON25"
        truncal.Text = "tronca "
        truncal.UseVisualStyleBackColor = True
        truncal.Visible = False
        ' 
        ' NOTE_TITOLO
        ' 
        NOTE_TITOLO.AutoSize = True
        NOTE_TITOLO.Dock = DockStyle.Fill
        NOTE_TITOLO.Location = New Point(23, 85)
        NOTE_TITOLO.Name = "NOTE_TITOLO"
        NOTE_TITOLO.Size = New Size(144, 25)
        NOTE_TITOLO.TabIndex = 74
        NOTE_TITOLO.Tag = "TEXT3"
        NOTE_TITOLO.Text = "NOTE"
        NOTE_TITOLO.TextAlign = ContentAlignment.MiddleRight
        NOTE_TITOLO.Visible = False
        ' 
        ' note_su_tabella_GO
        ' 
        note_su_tabella_GO.BackColor = Color.White
        note_su_tabella_GO.Dock = DockStyle.Fill
        note_su_tabella_GO.Image = My.Resources.Resources.NewCardHS1
        note_su_tabella_GO.Location = New Point(206, 86)
        note_su_tabella_GO.Margin = New Padding(1)
        note_su_tabella_GO.Name = "note_su_tabella_GO"
        note_su_tabella_GO.Size = New Size(73, 23)
        note_su_tabella_GO.TabIndex = 1
        note_su_tabella_GO.Text = "..."
        note_su_tabella_GO.UseVisualStyleBackColor = True
        note_su_tabella_GO.Visible = False
        ' 
        ' MainSplitContainer1
        ' 
        MainSplitContainer1.BackColor = Color.Transparent
        MainSplitContainer1.Dock = DockStyle.Fill
        MainSplitContainer1.Location = New Point(0, 0)
        MainSplitContainer1.Margin = New Padding(0)
        MainSplitContainer1.Name = "MainSplitContainer1"
        ' 
        ' MainSplitContainer1.Panel1
        ' 
        MainSplitContainer1.Panel1.BackColor = Color.Transparent
        MainSplitContainer1.Panel1.Controls.Add(MainNavigationPane)
        ' 
        ' MainSplitContainer1.Panel2
        ' 
        MainSplitContainer1.Panel2.Controls.Add(GroupBoxPrincipaleArrayCalibrazione)
        MainSplitContainer1.Size = New Size(850, 510)
        MainSplitContainer1.SplitterDistance = 349
        MainSplitContainer1.TabIndex = 0
        ' 
        ' MainNavigationPane
        ' 
        MainNavigationPane.BackColor = Color.White
        MainNavigationPane.CanCollapse = True
        MainNavigationPane.ConfigureAddRemoveVisible = False
        MainNavigationPane.ConfigureItemVisible = False
        MainNavigationPane.ConfigureNavOptionsVisible = False
        MainNavigationPane.ConfigureShowHideVisible = False
        MainNavigationPane.Controls.Add(NavigationPanePanel1)
        MainNavigationPane.Controls.Add(NavigationPanePanel2)
        MainNavigationPane.Dock = DockStyle.Left
        MainNavigationPane.ForeColor = Color.Black
        MainNavigationPane.ItemPaddingBottom = 2
        MainNavigationPane.ItemPaddingTop = 2
        MainNavigationPane.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {ButtonItemDevice, ButtonItemData})
        MainNavigationPane.Location = New Point(0, 0)
        MainNavigationPane.Name = "MainNavigationPane"
        MainNavigationPane.NavigationBarHeight = 33
        MainNavigationPane.Padding = New Padding(1)
        MainNavigationPane.Size = New Size(294, 510)
        MainNavigationPane.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        MainNavigationPane.TabIndex = 0
        ' 
        ' 
        ' 
        MainNavigationPane.TitlePanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        MainNavigationPane.TitlePanel.DisabledBackColor = Color.Empty
        MainNavigationPane.TitlePanel.Dock = DockStyle.Top
        MainNavigationPane.TitlePanel.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        MainNavigationPane.TitlePanel.Location = New Point(1, 1)
        MainNavigationPane.TitlePanel.Name = "panelTitle"
        MainNavigationPane.TitlePanel.Size = New Size(292, 20)
        ' 
        ' 
        ' 
        MainNavigationPane.TitlePanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        MainNavigationPane.TitlePanel.Style.BackColor2.Color = Color.FromArgb(CByte(3), CByte(56), CByte(148))
        MainNavigationPane.TitlePanel.Style.Border = DevComponents.DotNetBar.eBorderType.RaisedInner
        MainNavigationPane.TitlePanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        MainNavigationPane.TitlePanel.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        MainNavigationPane.TitlePanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        MainNavigationPane.TitlePanel.Style.GradientAngle = 90
        MainNavigationPane.TitlePanel.Style.MarginLeft = 4
        MainNavigationPane.TitlePanel.TabIndex = 0
        MainNavigationPane.TitlePanel.Text = "dAta"
        ' 
        ' NavigationPanePanel1
        ' 
        NavigationPanePanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        NavigationPanePanel1.Controls.Add(GRANDEZZE)
        NavigationPanePanel1.DisabledBackColor = Color.Empty
        NavigationPanePanel1.Dock = DockStyle.Fill
        NavigationPanePanel1.Location = New Point(1, 21)
        NavigationPanePanel1.Name = "NavigationPanePanel1"
        NavigationPanePanel1.ParentItem = ButtonItemData
        NavigationPanePanel1.Size = New Size(292, 455)
        ' 
        ' 
        ' 
        NavigationPanePanel1.Style.Alignment = StringAlignment.Center
        NavigationPanePanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        NavigationPanePanel1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        NavigationPanePanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        NavigationPanePanel1.Style.GradientAngle = 90
        NavigationPanePanel1.TabIndex = 2
        ' 
        ' GRANDEZZE
        ' 
        GRANDEZZE.BackColor = Color.White
        GRANDEZZE.Controls.Add(SplitGruppiEOggetti)
        GRANDEZZE.Dock = DockStyle.Fill
        GRANDEZZE.Location = New Point(0, 0)
        GRANDEZZE.Name = "GRANDEZZE"
        GRANDEZZE.Size = New Size(292, 455)
        GRANDEZZE.TabIndex = 0
        GRANDEZZE.TabStop = False
        GRANDEZZE.Tag = "FRAME2_NOTEXT"
        ' 
        ' SplitGruppiEOggetti
        ' 
        SplitGruppiEOggetti.Dock = DockStyle.Fill
        SplitGruppiEOggetti.Location = New Point(3, 16)
        SplitGruppiEOggetti.Margin = New Padding(0)
        SplitGruppiEOggetti.Name = "SplitGruppiEOggetti"
        SplitGruppiEOggetti.Panel1Collapsed = True
        ' 
        ' SplitGruppiEOggetti.Panel2
        ' 
        SplitGruppiEOggetti.Panel2.Controls.Add(ListaInfoSplitContainer)
        SplitGruppiEOggetti.Size = New Size(286, 436)
        SplitGruppiEOggetti.SplitterDistance = 122
        SplitGruppiEOggetti.TabIndex = 0
        ' 
        ' ListaInfoSplitContainer
        ' 
        ListaInfoSplitContainer.Dock = DockStyle.Fill
        ListaInfoSplitContainer.Location = New Point(0, 0)
        ListaInfoSplitContainer.Name = "ListaInfoSplitContainer"
        ListaInfoSplitContainer.Orientation = Orientation.Horizontal
        ' 
        ' ListaInfoSplitContainer.Panel1
        ' 
        ListaInfoSplitContainer.Panel1.Controls.Add(ElencoGruppiEOggettiTreeDEV)
        ListaInfoSplitContainer.Panel1MinSize = 50
        ' 
        ' ListaInfoSplitContainer.Panel2
        ' 
        ListaInfoSplitContainer.Panel2.Controls.Add(InfoControl)
        ListaInfoSplitContainer.Panel2MinSize = 50
        ListaInfoSplitContainer.Size = New Size(286, 436)
        ListaInfoSplitContainer.SplitterDistance = 194
        ListaInfoSplitContainer.TabIndex = 1
        ' 
        ' ElencoGruppiEOggettiTreeDEV
        ' 
        ElencoGruppiEOggettiTreeDEV.AccessibleRole = AccessibleRole.Outline
        ElencoGruppiEOggettiTreeDEV.BackColor = SystemColors.Window
        ' 
        ' 
        ' 
        ElencoGruppiEOggettiTreeDEV.BackgroundStyle.Class = "TreeBorderKey"
        ElencoGruppiEOggettiTreeDEV.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        ElencoGruppiEOggettiTreeDEV.Columns.Add(columnHeader7)
        ElencoGruppiEOggettiTreeDEV.ColumnsVisible = False
        ElencoGruppiEOggettiTreeDEV.Dock = DockStyle.Fill
        ElencoGruppiEOggettiTreeDEV.DragDropEnabled = False
        ElencoGruppiEOggettiTreeDEV.DragDropNodeCopyEnabled = False
        ElencoGruppiEOggettiTreeDEV.ExpandButtonType = DevComponents.AdvTree.eExpandButtonType.Triangle
        ElencoGruppiEOggettiTreeDEV.GridColumnLines = False
        ElencoGruppiEOggettiTreeDEV.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        ElencoGruppiEOggettiTreeDEV.Location = New Point(0, 0)
        ElencoGruppiEOggettiTreeDEV.MultiSelect = True
        ElencoGruppiEOggettiTreeDEV.Name = "ElencoGruppiEOggettiTreeDEV"
        ElencoGruppiEOggettiTreeDEV.NodeStyle = MyNormalNodeStyle
        ElencoGruppiEOggettiTreeDEV.NodeStyleSelected = MySelectedNodeStyle
        ElencoGruppiEOggettiTreeDEV.PathSeparator = ";"
        ElencoGruppiEOggettiTreeDEV.Size = New Size(286, 194)
        ElencoGruppiEOggettiTreeDEV.Styles.Add(MyNormalNodeStyle)
        ElencoGruppiEOggettiTreeDEV.Styles.Add(MySelectedNodeStyle)
        ElencoGruppiEOggettiTreeDEV.TabIndex = 0
        ElencoGruppiEOggettiTreeDEV.Visible = False
        ' 
        ' 
        ' 
        columnHeader7.Editable = False
        columnHeader7.Name = "columnHeader7"
        columnHeader7.StretchToFill = True
        columnHeader7.Text = "Group"
        columnHeader7.Width.Absolute = 150
        ' 
        ' MyNormalNodeStyle
        ' 
        MyNormalNodeStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        MyNormalNodeStyle.Name = "MyNormalNodeStyle"
        MyNormalNodeStyle.TextColor = SystemColors.ControlText
        ' 
        ' MySelectedNodeStyle
        ' 
        MySelectedNodeStyle.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(255))
        MySelectedNodeStyle.BackColor2 = Color.FromArgb(CByte(210), CByte(224), CByte(252))
        MySelectedNodeStyle.BackColorGradientAngle = 90
        MySelectedNodeStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        MySelectedNodeStyle.BorderBottomWidth = 1
        MySelectedNodeStyle.BorderColor = Color.DarkGray
        MySelectedNodeStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        MySelectedNodeStyle.BorderLeftWidth = 1
        MySelectedNodeStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        MySelectedNodeStyle.BorderRightWidth = 1
        MySelectedNodeStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        MySelectedNodeStyle.BorderTopWidth = 1
        MySelectedNodeStyle.CornerDiameter = 4
        MySelectedNodeStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        MySelectedNodeStyle.Description = "BlueLight"
        MySelectedNodeStyle.Name = "MySelectedNodeStyle"
        MySelectedNodeStyle.PaddingBottom = 1
        MySelectedNodeStyle.PaddingLeft = 1
        MySelectedNodeStyle.PaddingRight = 1
        MySelectedNodeStyle.PaddingTop = 1
        MySelectedNodeStyle.TextColor = Color.FromArgb(CByte(69), CByte(84), CByte(115))
        ' 
        ' InfoControl
        ' 
        ' 
        ' 
        ' 
        InfoControl.ControlBox.CloseBox.Name = ""
        ' 
        ' 
        ' 
        InfoControl.ControlBox.MenuBox.Name = ""
        InfoControl.ControlBox.Name = ""
        InfoControl.ControlBox.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {InfoControl.ControlBox.MenuBox, InfoControl.ControlBox.CloseBox})
        InfoControl.Controls.Add(SuperTabControlPanel1)
        InfoControl.Controls.Add(SuperTabControlPanel3)
        InfoControl.Controls.Add(SuperTabControlPanel2)
        InfoControl.Dock = DockStyle.Fill
        InfoControl.Location = New Point(0, 0)
        InfoControl.Name = "InfoControl"
        InfoControl.ReorderTabsEnabled = True
        InfoControl.SelectedTabFont = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold)
        InfoControl.SelectedTabIndex = 0
        InfoControl.Size = New Size(286, 238)
        InfoControl.TabFont = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        InfoControl.TabIndex = 0
        InfoControl.Tabs.AddRange(New DevComponents.DotNetBar.BaseItem() {NotesTabItem, RelationTabItem, HistoryTabItem})
        ' 
        ' SuperTabControlPanel1
        ' 
        SuperTabControlPanel1.Controls.Add(Notes)
        SuperTabControlPanel1.Dock = DockStyle.Fill
        SuperTabControlPanel1.Location = New Point(0, 25)
        SuperTabControlPanel1.Name = "SuperTabControlPanel1"
        SuperTabControlPanel1.Size = New Size(286, 213)
        SuperTabControlPanel1.TabIndex = 1
        SuperTabControlPanel1.TabItem = NotesTabItem
        ' 
        ' Notes
        ' 
        Notes.Dock = DockStyle.Fill
        Notes.Location = New Point(0, 0)
        Notes.Multiline = True
        Notes.Name = "Notes"
        Notes.ReadOnly = True
        Notes.ScrollBars = ScrollBars.Both
        Notes.Size = New Size(286, 213)
        Notes.TabIndex = 1
        ' 
        ' NotesTabItem
        ' 
        NotesTabItem.AttachedControl = SuperTabControlPanel1
        NotesTabItem.GlobalItem = False
        NotesTabItem.Name = "NotesTabItem"
        NotesTabItem.Tag = "COLUMN_O_NOTES"
        NotesTabItem.Text = "n"
        ' 
        ' SuperTabControlPanel3
        ' 
        SuperTabControlPanel3.Controls.Add(HistoryGrid)
        SuperTabControlPanel3.Dock = DockStyle.Fill
        SuperTabControlPanel3.Location = New Point(0, 25)
        SuperTabControlPanel3.Name = "SuperTabControlPanel3"
        SuperTabControlPanel3.Size = New Size(286, 211)
        SuperTabControlPanel3.TabIndex = 0
        SuperTabControlPanel3.TabItem = HistoryTabItem
        ' 
        ' HistoryGrid
        ' 
        HistoryGrid.AllowUserToAddRows = False
        HistoryGrid.AllowUserToDeleteRows = False
        HistoryGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        HistoryGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        HistoryGrid.Columns.AddRange(New DataGridViewColumn() {Entry_STATE, Entry_CSUS, Entry_DATE, Entry_CSWP, Entry_CSPR, Entry_REMARK, Entry_CSTV, Entry_CSTO, Entry_CSPI, Entry_CSDI, Entry_SD})
        HistoryGrid.Dock = DockStyle.Fill
        HistoryGrid.EnableHeadersVisualStyles = False
        HistoryGrid.Location = New Point(0, 0)
        HistoryGrid.Name = "HistoryGrid"
        HistoryGrid.ReadOnly = True
        HistoryGrid.RowHeadersWidth = 62
        HistoryGrid.Size = New Size(286, 211)
        HistoryGrid.TabIndex = 0
        ' 
        ' Entry_STATE
        ' 
        Entry_STATE.HeaderText = "State"
        Entry_STATE.MinimumWidth = 8
        Entry_STATE.Name = "Entry_STATE"
        Entry_STATE.ReadOnly = True
        Entry_STATE.Width = 57
        ' 
        ' Entry_CSUS
        ' 
        Entry_CSUS.HeaderText = "User"
        Entry_CSUS.MinimumWidth = 8
        Entry_CSUS.Name = "Entry_CSUS"
        Entry_CSUS.ReadOnly = True
        Entry_CSUS.Width = 54
        ' 
        ' Entry_DATE
        ' 
        Entry_DATE.HeaderText = "Date"
        Entry_DATE.MinimumWidth = 8
        Entry_DATE.Name = "Entry_DATE"
        Entry_DATE.ReadOnly = True
        Entry_DATE.Width = 55
        ' 
        ' Entry_CSWP
        ' 
        Entry_CSWP.HeaderText = "Work Package"
        Entry_CSWP.MinimumWidth = 8
        Entry_CSWP.Name = "Entry_CSWP"
        Entry_CSWP.ReadOnly = True
        Entry_CSWP.Width = 96
        ' 
        ' Entry_CSPR
        ' 
        Entry_CSPR.HeaderText = "Project Info"
        Entry_CSPR.MinimumWidth = 8
        Entry_CSPR.Name = "Entry_CSPR"
        Entry_CSPR.ReadOnly = True
        Entry_CSPR.Width = 79
        ' 
        ' Entry_REMARK
        ' 
        Entry_REMARK.HeaderText = "Notes"
        Entry_REMARK.MinimumWidth = 8
        Entry_REMARK.Name = "Entry_REMARK"
        Entry_REMARK.ReadOnly = True
        Entry_REMARK.Width = 60
        ' 
        ' Entry_CSTV
        ' 
        Entry_CSTV.HeaderText = "Target Variant"
        Entry_CSTV.MinimumWidth = 8
        Entry_CSTV.Name = "Entry_CSTV"
        Entry_CSTV.ReadOnly = True
        Entry_CSTV.Width = 91
        ' 
        ' Entry_CSTO
        ' 
        Entry_CSTO.HeaderText = "Test Object"
        Entry_CSTO.MinimumWidth = 8
        Entry_CSTO.Name = "Entry_CSTO"
        Entry_CSTO.ReadOnly = True
        Entry_CSTO.Width = 80
        ' 
        ' Entry_CSPI
        ' 
        Entry_CSPI.HeaderText = "Program Identifier"
        Entry_CSPI.MinimumWidth = 8
        Entry_CSPI.Name = "Entry_CSPI"
        Entry_CSPI.ReadOnly = True
        Entry_CSPI.Width = 105
        ' 
        ' Entry_CSDI
        ' 
        Entry_CSDI.HeaderText = "Data Identifier"
        Entry_CSDI.MinimumWidth = 8
        Entry_CSDI.Name = "Entry_CSDI"
        Entry_CSDI.ReadOnly = True
        Entry_CSDI.Width = 90
        ' 
        ' Entry_SD
        ' 
        Entry_SD.HeaderText = "SD"
        Entry_SD.MinimumWidth = 8
        Entry_SD.Name = "Entry_SD"
        Entry_SD.ReadOnly = True
        Entry_SD.Visible = False
        Entry_SD.Width = 47
        ' 
        ' HistoryTabItem
        ' 
        HistoryTabItem.AttachedControl = SuperTabControlPanel3
        HistoryTabItem.GlobalItem = False
        HistoryTabItem.Name = "HistoryTabItem"
        HistoryTabItem.Tag = "COLUMN_O_HISTORY"
        HistoryTabItem.Text = "h"
        HistoryTabItem.Visible = False
        ' 
        ' SuperTabControlPanel2
        ' 
        SuperTabControlPanel2.Controls.Add(LayoutMappa)
        SuperTabControlPanel2.Dock = DockStyle.Fill
        SuperTabControlPanel2.Location = New Point(0, 25)
        SuperTabControlPanel2.Name = "SuperTabControlPanel2"
        SuperTabControlPanel2.Size = New Size(286, 210)
        SuperTabControlPanel2.TabIndex = 0
        SuperTabControlPanel2.TabItem = RelationTabItem
        ' 
        ' LayoutMappa
        ' 
        LayoutMappa.ColumnCount = 1
        LayoutMappa.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        LayoutMappa.Controls.Add(PannelloZoom, 0, 0)
        LayoutMappa.Controls.Add(AlberoMappa, 0, 1)
        LayoutMappa.Dock = DockStyle.Fill
        LayoutMappa.Location = New Point(0, 0)
        LayoutMappa.Margin = New Padding(0)
        LayoutMappa.Name = "LayoutMappa"
        LayoutMappa.RowCount = 2
        LayoutMappa.RowStyles.Add(New RowStyle(SizeType.Absolute, 37F))
        LayoutMappa.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        LayoutMappa.Size = New Size(286, 210)
        LayoutMappa.TabIndex = 3
        ' 
        ' PannelloZoom
        ' 
        PannelloZoom.BackColor = Color.WhiteSmoke
        PannelloZoom.Controls.Add(QZoom)
        PannelloZoom.Controls.Add(labelZoom)
        PannelloZoom.Controls.Add(trackBarZoom)
        PannelloZoom.Dock = DockStyle.Top
        PannelloZoom.Location = New Point(3, 3)
        PannelloZoom.Name = "PannelloZoom"
        PannelloZoom.Size = New Size(280, 31)
        PannelloZoom.TabIndex = 3
        ' 
        ' QZoom
        ' 
        QZoom.Location = New Point(46, 8)
        QZoom.Name = "QZoom"
        QZoom.Size = New Size(37, 15)
        QZoom.TabIndex = 0
        QZoom.Text = "100%"
        ' 
        ' labelZoom
        ' 
        labelZoom.Location = New Point(3, 8)
        labelZoom.Name = "labelZoom"
        labelZoom.Size = New Size(47, 17)
        labelZoom.TabIndex = 1
        labelZoom.Text = "Zoom: "
        ' 
        ' trackBarZoom
        ' 
        trackBarZoom.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        trackBarZoom.AutoSize = False
        trackBarZoom.LargeChange = 50
        trackBarZoom.Location = New Point(89, 4)
        trackBarZoom.Maximum = 400
        trackBarZoom.Minimum = 30
        trackBarZoom.Name = "trackBarZoom"
        trackBarZoom.Size = New Size(187, 24)
        trackBarZoom.SmallChange = 10
        trackBarZoom.TabIndex = 0
        trackBarZoom.TickStyle = TickStyle.None
        trackBarZoom.Value = 100
        ' 
        ' AlberoMappa
        ' 
        AlberoMappa.AllowDrop = True
        AlberoMappa.AutoScrollMinSize = New Size(27, 29)
        AlberoMappa.BackColor = Color.White
        AlberoMappa.CommandBackColorGradientAngle = 90
        AlberoMappa.CommandMouseOverBackColor2SchemePart = DevComponents.Tree.eColorSchemePart.ButtonMouseOver
        AlberoMappa.CommandMouseOverBackColorGradientAngle = 90
        AlberoMappa.Dock = DockStyle.Fill
        AlberoMappa.ExpandLineColorSchemePart = DevComponents.Tree.eColorSchemePart.PanelBorder
        AlberoMappa.LicenseKey = "EB364C34-3CE3-4cd6-BB1B-13513ABE0D62"
        AlberoMappa.Location = New Point(3, 40)
        AlberoMappa.Name = "AlberoMappa"
        AlberoMappa.Nodes.AddRange(New DevComponents.Tree.Node() {RootNode})
        AlberoMappa.NodesConnector = GetPrimaryNodeConnector()
        AlberoMappa.NodeStyle = ElementStyle1
        AlberoMappa.PathSeparator = ""
        AlberoMappa.RootConnector = GetSecondaryNodeConnector()
        AlberoMappa.Size = New Size(280, 167)
        AlberoMappa.Styles.Add(ElementStyle1)
        AlberoMappa.SuspendPaint = False
        AlberoMappa.TabIndex = 0
        AlberoMappa.Text = "TreeGX1"
        ' 
        ' RootNode
        ' 
        RootNode.Expanded = True
        RootNode.Name = "RootNode"
        RootNode.Text = "---"
        ' 
        ' NodesConnector
        ' 
        GetPrimaryNodeConnector().LineWidth = 5
        ' 
        ' ElementStyle1
        ' 
        ElementStyle1.BackColor2SchemePart = DevComponents.Tree.eColorSchemePart.PanelBackground2
        ElementStyle1.BackColorGradientAngle = 90
        ElementStyle1.BackColorSchemePart = DevComponents.Tree.eColorSchemePart.PanelBackground
        ElementStyle1.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        ElementStyle1.BorderBottomWidth = 1
        ElementStyle1.BorderColorSchemePart = DevComponents.Tree.eColorSchemePart.PanelBorder
        ElementStyle1.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        ElementStyle1.BorderLeftWidth = 1
        ElementStyle1.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        ElementStyle1.BorderRightWidth = 1
        ElementStyle1.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        ElementStyle1.BorderTopWidth = 1
        ElementStyle1.CornerDiameter = 4
        ElementStyle1.CornerType = DevComponents.Tree.eCornerType.Rounded
        ElementStyle1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        ElementStyle1.Name = "ElementStyle1"
        ElementStyle1.PaddingBottom = 3
        ElementStyle1.PaddingLeft = 3
        ElementStyle1.PaddingRight = 3
        ElementStyle1.PaddingTop = 3
        ElementStyle1.TextColor = Color.FromArgb(CByte(0), CByte(0), CByte(128))
        ' 
        ' RootConnector
        ' 
        GetSecondaryNodeConnector().LineWidth = 5
        ' 
        ' RelationTabItem
        ' 
        RelationTabItem.AttachedControl = SuperTabControlPanel2
        RelationTabItem.GlobalItem = False
        RelationTabItem.Name = "RelationTabItem"
        RelationTabItem.Tag = "COLUMN_O_GROUPS"
        RelationTabItem.Text = "g"
        ' 
        ' ButtonItemData
        ' 
        ButtonItemData.Checked = True
        ButtonItemData.Image = My.Resources.Resources.graph3d
        ButtonItemData.ImageFixedSize = New Size(16, 16)
        ButtonItemData.Name = "ButtonItemData"
        ButtonItemData.OptionGroup = "navBar"
        ButtonItemData.Text = "dAta"
        ' 
        ' NavigationPanePanel2
        ' 
        NavigationPanePanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        NavigationPanePanel2.Controls.Add(GeneraleLayout)
        NavigationPanePanel2.DisabledBackColor = Color.Empty
        NavigationPanePanel2.Dock = DockStyle.Fill
        NavigationPanePanel2.Location = New Point(1, 1)
        NavigationPanePanel2.Name = "NavigationPanePanel2"
        NavigationPanePanel2.ParentItem = ButtonItemDevice
        NavigationPanePanel2.Size = New Size(292, 475)
        ' 
        ' 
        ' 
        NavigationPanePanel2.Style.Alignment = StringAlignment.Center
        NavigationPanePanel2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        NavigationPanePanel2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        NavigationPanePanel2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        NavigationPanePanel2.Style.GradientAngle = 90
        NavigationPanePanel2.TabIndex = 3
        ' 
        ' ButtonItemDevice
        ' 
        ButtonItemDevice.Image = My.Resources.Resources.memory_164_32
        ButtonItemDevice.ImageFixedSize = New Size(16, 16)
        ButtonItemDevice.Name = "ButtonItemDevice"
        ButtonItemDevice.OptionGroup = "navBar"
        ButtonItemDevice.Text = "dEvice"
        ' 
        ' GroupBoxPrincipaleArrayCalibrazione
        ' 
        GroupBoxPrincipaleArrayCalibrazione.Controls.Add(LayOutVettore)
        GroupBoxPrincipaleArrayCalibrazione.Dock = DockStyle.Fill
        GroupBoxPrincipaleArrayCalibrazione.Location = New Point(0, 0)
        GroupBoxPrincipaleArrayCalibrazione.Margin = New Padding(0)
        GroupBoxPrincipaleArrayCalibrazione.Name = "GroupBoxPrincipaleArrayCalibrazione"
        GroupBoxPrincipaleArrayCalibrazione.Size = New Size(497, 510)
        GroupBoxPrincipaleArrayCalibrazione.TabIndex = 1
        GroupBoxPrincipaleArrayCalibrazione.TabStop = False
        GroupBoxPrincipaleArrayCalibrazione.Text = "-"
        ' 
        ' LayOutVettore
        ' 
        LayOutVettore.ColumnCount = 1
        LayOutVettore.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        LayOutVettore.Controls.Add(SplitGridE2D, 0, 3)
        LayOutVettore.Controls.Add(ContenitoreDeiMenuPrincipali, 0, 1)
        LayOutVettore.Controls.Add(InfoAssiCondivisi, 0, 0)
        LayOutVettore.Controls.Add(ToolStripOnLine, 0, 2)
        LayOutVettore.Dock = DockStyle.Fill
        LayOutVettore.Location = New Point(3, 16)
        LayOutVettore.Margin = New Padding(0)
        LayOutVettore.Name = "LayOutVettore"
        LayOutVettore.RowCount = 4
        LayOutVettore.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        LayOutVettore.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        LayOutVettore.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        LayOutVettore.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        LayOutVettore.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        LayOutVettore.Size = New Size(491, 491)
        LayOutVettore.TabIndex = 0
        ' 
        ' SplitGridE2D
        ' 
        SplitGridE2D.Dock = DockStyle.Fill
        SplitGridE2D.Location = New Point(0, 108)
        SplitGridE2D.Margin = New Padding(0)
        SplitGridE2D.Name = "SplitGridE2D"
        SplitGridE2D.Orientation = Orientation.Horizontal
        ' 
        ' SplitGridE2D.Panel1
        ' 
        SplitGridE2D.Panel1.Controls.Add(SplitGridE3d)
        ' 
        ' SplitGridE2D.Panel2
        ' 
        SplitGridE2D.Panel2.Controls.Add(LayoutMenuEGrafico2d)
        SplitGridE2D.Size = New Size(491, 383)
        SplitGridE2D.SplitterDistance = 230
        SplitGridE2D.TabIndex = 37
        ' 
        ' SplitGridE3d
        ' 
        SplitGridE3d.Dock = DockStyle.Fill
        SplitGridE3d.Location = New Point(0, 0)
        SplitGridE3d.Margin = New Padding(0)
        SplitGridE3d.Name = "SplitGridE3d"
        ' 
        ' SplitGridE3d.Panel1
        ' 
        SplitGridE3d.Panel1.Controls.Add(Grid_layout)
        ' 
        ' SplitGridE3d.Panel2
        ' 
        SplitGridE3d.Panel2.Controls.Add(Grafici)
        SplitGridE3d.Panel2.Controls.Add(Menu3d)
        SplitGridE3d.Size = New Size(491, 230)
        SplitGridE3d.SplitterDistance = 293
        SplitGridE3d.TabIndex = 35
        ' 
        ' Grid_layout
        ' 
        Grid_layout.ColumnCount = 2
        Grid_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 22F))
        Grid_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Grid_layout.Controls.Add(BPGrid_Row0, 1, 0)
        Grid_layout.Controls.Add(BPGrid_Column0, 0, 1)
        Grid_layout.Controls.Add(Sfondogrid, 1, 1)
        Grid_layout.Controls.Add(ErrorLabel, 1, 2)
        Grid_layout.Dock = DockStyle.Fill
        Grid_layout.Location = New Point(0, 0)
        Grid_layout.Margin = New Padding(0)
        Grid_layout.Name = "Grid_layout"
        Grid_layout.RowCount = 3
        Grid_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 22F))
        Grid_layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        Grid_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 0F))
        Grid_layout.Size = New Size(293, 230)
        Grid_layout.TabIndex = 8
        ' 
        ' BPGrid_Row0
        ' 
        BPGrid_Row0.AllowUserToAddRows = False
        BPGrid_Row0.AllowUserToDeleteRows = False
        BPGrid_Row0.AllowUserToResizeColumns = False
        BPGrid_Row0.AllowUserToResizeRows = False
        BPGrid_Row0.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        BPGrid_Row0.BackgroundColor = Color.White
        BPGrid_Row0.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = SystemColors.Control
        DataGridViewCellStyle1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle1.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.[True]
        BPGrid_Row0.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        BPGrid_Row0.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = SystemColors.Window
        DataGridViewCellStyle2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle2.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = DataGridViewTriState.[False]
        BPGrid_Row0.DefaultCellStyle = DataGridViewCellStyle2
        BPGrid_Row0.Dock = DockStyle.Fill
        BPGrid_Row0.GridColor = Color.FromArgb(CByte(208), CByte(215), CByte(229))
        BPGrid_Row0.Location = New Point(25, 3)
        BPGrid_Row0.Name = "BPGrid_Row0"
        DataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = SystemColors.Control
        DataGridViewCellStyle3.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle3.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = DataGridViewTriState.[True]
        BPGrid_Row0.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        BPGrid_Row0.RowHeadersVisible = False
        BPGrid_Row0.RowHeadersWidth = 62
        BPGrid_Row0.SelectionMode = DataGridViewSelectionMode.CellSelect
        BPGrid_Row0.Size = New Size(265, 16)
        BPGrid_Row0.StandardTab = True
        BPGrid_Row0.TabIndex = 8
        ' 
        ' BPGrid_Column0
        ' 
        BPGrid_Column0.AllowUserToAddRows = False
        BPGrid_Column0.AllowUserToDeleteRows = False
        BPGrid_Column0.AllowUserToResizeColumns = False
        BPGrid_Column0.AllowUserToResizeRows = False
        BPGrid_Column0.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        BPGrid_Column0.BackgroundColor = Color.White
        BPGrid_Column0.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = SystemColors.Control
        DataGridViewCellStyle4.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle4.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = DataGridViewTriState.[True]
        BPGrid_Column0.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        BPGrid_Column0.ColumnHeadersHeight = 34
        BPGrid_Column0.ColumnHeadersVisible = False
        DataGridViewCellStyle5.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = SystemColors.Window
        DataGridViewCellStyle5.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle5.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = SystemColors.ControlText
        DataGridViewCellStyle5.WrapMode = DataGridViewTriState.[False]
        BPGrid_Column0.DefaultCellStyle = DataGridViewCellStyle5
        BPGrid_Column0.Dock = DockStyle.Fill
        BPGrid_Column0.GridColor = Color.FromArgb(CByte(208), CByte(215), CByte(229))
        BPGrid_Column0.Location = New Point(3, 25)
        BPGrid_Column0.Name = "BPGrid_Column0"
        DataGridViewCellStyle6.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = SystemColors.Control
        DataGridViewCellStyle6.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle6.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = DataGridViewTriState.[True]
        BPGrid_Column0.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        BPGrid_Column0.RowHeadersWidth = 60
        DataGridViewCellStyle7.ForeColor = Color.Black
        BPGrid_Column0.RowsDefaultCellStyle = DataGridViewCellStyle7
        BPGrid_Column0.SelectionMode = DataGridViewSelectionMode.CellSelect
        BPGrid_Column0.Size = New Size(16, 202)
        BPGrid_Column0.StandardTab = True
        BPGrid_Column0.TabIndex = 9
        ' 
        ' Sfondogrid
        ' 
        Sfondogrid.Controls.Add(PanelExGrid)
        Sfondogrid.Controls.Add(GridExpandableSplitter)
        Sfondogrid.Controls.Add(EditOptions)
        Sfondogrid.Dock = DockStyle.Fill
        Sfondogrid.Location = New Point(25, 25)
        Sfondogrid.Name = "Sfondogrid"
        Sfondogrid.Size = New Size(265, 202)
        Sfondogrid.TabIndex = 10
        ' 
        ' PanelExGrid
        ' 
        PanelExGrid.CanvasColor = SystemColors.Control
        PanelExGrid.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        PanelExGrid.Controls.Add(Grid_New)
        PanelExGrid.DisabledBackColor = Color.Empty
        PanelExGrid.Dock = DockStyle.Fill
        PanelExGrid.Location = New Point(0, 0)
        PanelExGrid.Name = "PanelExGrid"
        PanelExGrid.Size = New Size(79, 202)
        ' 
        ' 
        ' 
        PanelExGrid.Style.Alignment = StringAlignment.Center
        PanelExGrid.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        PanelExGrid.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        PanelExGrid.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        PanelExGrid.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        PanelExGrid.Style.GradientAngle = 90
        PanelExGrid.TabIndex = 11
        ' 
        ' Grid_New
        ' 
        Grid_New.AllowUserToAddRows = False
        Grid_New.AllowUserToDeleteRows = False
        Grid_New.AllowUserToResizeColumns = False
        Grid_New.AllowUserToResizeRows = False
        Grid_New.BackgroundColor = SystemColors.Control
        Grid_New.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle8.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = Color.PowderBlue
        DataGridViewCellStyle8.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle8.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = DataGridViewTriState.[True]
        Grid_New.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Grid_New.ColumnHeadersHeight = 34
        Grid_New.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Grid_New.Columns.AddRange(New DataGridViewColumn() {Column1, Column2})
        DataGridViewCellStyle9.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = Color.White
        DataGridViewCellStyle9.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle9.ForeColor = Color.Black
        DataGridViewCellStyle9.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = Color.Black
        DataGridViewCellStyle9.WrapMode = DataGridViewTriState.[False]
        Grid_New.DefaultCellStyle = DataGridViewCellStyle9
        Grid_New.Dock = DockStyle.Fill
        Grid_New.EnableHeadersVisualStyles = False
        Grid_New.GridColor = Color.FromArgb(CByte(208), CByte(215), CByte(229))
        Grid_New.Location = New Point(0, 0)
        Grid_New.Name = "Grid_New"
        Grid_New.ReadOnly = True
        DataGridViewCellStyle10.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = Color.Cyan
        DataGridViewCellStyle10.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        DataGridViewCellStyle10.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = DataGridViewTriState.[True]
        Grid_New.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Grid_New.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        DataGridViewCellStyle11.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.WrapMode = DataGridViewTriState.[True]
        Grid_New.RowsDefaultCellStyle = DataGridViewCellStyle11
        Grid_New.SelectionMode = DataGridViewSelectionMode.CellSelect
        Grid_New.Size = New Size(79, 202)
        Grid_New.StandardTab = True
        Grid_New.TabIndex = 7
        ' 
        ' Column1
        ' 
        Column1.HeaderText = "Column1"
        Column1.MinimumWidth = 8
        Column1.Name = "Column1"
        Column1.ReadOnly = True
        Column1.Width = 73
        ' 
        ' Column2
        ' 
        Column2.HeaderText = "Column2"
        Column2.MinimumWidth = 8
        Column2.Name = "Column2"
        Column2.ReadOnly = True
        Column2.Width = 73
        ' 
        ' GridExpandableSplitter
        ' 
        GridExpandableSplitter.BackColor = Color.FromArgb(CByte(227), CByte(239), CByte(255))
        GridExpandableSplitter.BackColor2 = Color.FromArgb(CByte(101), CByte(147), CByte(207))
        GridExpandableSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        GridExpandableSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        GridExpandableSplitter.Dock = DockStyle.Right
        GridExpandableSplitter.ExpandableControl = EditOptions
        GridExpandableSplitter.ExpandFillColor = Color.FromArgb(CByte(101), CByte(147), CByte(207))
        GridExpandableSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        GridExpandableSplitter.ExpandLineColor = Color.FromArgb(CByte(0), CByte(0), CByte(0))
        GridExpandableSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        GridExpandableSplitter.ForeColor = Color.Black
        GridExpandableSplitter.GripDarkColor = Color.FromArgb(CByte(0), CByte(0), CByte(0))
        GridExpandableSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        GridExpandableSplitter.GripLightColor = Color.FromArgb(CByte(227), CByte(239), CByte(255))
        GridExpandableSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        GridExpandableSplitter.HotBackColor = Color.FromArgb(CByte(252), CByte(151), CByte(61))
        GridExpandableSplitter.HotBackColor2 = Color.FromArgb(CByte(255), CByte(184), CByte(94))
        GridExpandableSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2
        GridExpandableSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemCheckedBackground
        GridExpandableSplitter.HotExpandFillColor = Color.FromArgb(CByte(101), CByte(147), CByte(207))
        GridExpandableSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        GridExpandableSplitter.HotExpandLineColor = Color.FromArgb(CByte(0), CByte(0), CByte(0))
        GridExpandableSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        GridExpandableSplitter.HotGripDarkColor = Color.FromArgb(CByte(101), CByte(147), CByte(207))
        GridExpandableSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        GridExpandableSplitter.HotGripLightColor = Color.FromArgb(CByte(227), CByte(239), CByte(255))
        GridExpandableSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        GridExpandableSplitter.Location = New Point(79, 0)
        GridExpandableSplitter.Name = "GridExpandableSplitter"
        GridExpandableSplitter.Size = New Size(6, 202)
        GridExpandableSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007
        GridExpandableSplitter.TabIndex = 10
        GridExpandableSplitter.TabStop = False
        ' 
        ' EditOptions
        ' 
        EditOptions.AutoScroll = True
        EditOptions.BackColor = Color.White
        ' 
        ' 
        ' 
        EditOptions.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        EditOptions.Controls.Add(EditLayout)
        EditOptions.DisabledBackColor = Color.Empty
        EditOptions.Dock = DockStyle.Right
        EditOptions.Location = New Point(85, 0)
        EditOptions.MinimumSize = New Size(180, 0)
        EditOptions.Name = "EditOptions"
        EditOptions.Size = New Size(180, 202)
        ' 
        ' 
        ' 
        EditOptions.Style.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(255))
        EditOptions.Style.BackColor2 = Color.FromArgb(CByte(255), CByte(255), CByte(255))
        EditOptions.Style.BackColorGradientAngle = 90
        EditOptions.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        EditOptions.Style.BorderBottomWidth = 1
        EditOptions.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        EditOptions.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        EditOptions.Style.BorderLeftWidth = 1
        EditOptions.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        EditOptions.Style.BorderRightWidth = 1
        EditOptions.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        EditOptions.Style.BorderTopWidth = 2
        EditOptions.Style.CornerDiameter = 4
        EditOptions.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded
        EditOptions.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        EditOptions.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        EditOptions.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        ' 
        ' 
        ' 
        EditOptions.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        ' 
        ' 
        ' 
        EditOptions.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        EditOptions.TabIndex = 9
        ' 
        ' EditLayout
        ' 
        EditLayout.BackColor = Color.White
        EditLayout.Controls.Add(PercShiftDI)
        EditLayout.Controls.Add(PercDI)
        EditLayout.Controls.Add(AbsShiftIncDI)
        EditLayout.Controls.Add(AbsIncDI)
        EditLayout.Controls.Add(PercCheckBox)
        EditLayout.Controls.Add(AbsCheckBox)
        EditLayout.Dock = DockStyle.Top
        EditLayout.ForeColor = Color.Black
        EditLayout.Location = New Point(0, 0)
        EditLayout.Name = "EditLayout"
        ' 
        ' 
        ' 
        EditLayout.RootGroup.Items.AddRange(New DevComponents.DotNetBar.Layout.LayoutItemBase() {AbsCheckLayoutControlItem, AbsIncLayoutControlItem, AbsShiftIncLayoutControlItem, LayoutControlItem1, PercIncLayoutControlItem, PercShiftIncLayoutControlItem})
        EditLayout.Size = New Size(157, 210)
        EditLayout.TabIndex = 0
        ' 
        ' PercShiftDI
        ' 
        ' 
        ' 
        ' 
        PercShiftDI.BackgroundStyle.Class = "DateTimeInputBackground"
        PercShiftDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        PercShiftDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        PercShiftDI.Increment = 1R
        PercShiftDI.Location = New Point(78, 144)
        PercShiftDI.Margin = New Padding(0)
        PercShiftDI.Name = "PercShiftDI"
        PercShiftDI.ShowUpDown = True
        PercShiftDI.Size = New Size(75, 20)
        PercShiftDI.TabIndex = 5
        ' 
        ' PercDI
        ' 
        ' 
        ' 
        ' 
        PercDI.BackgroundStyle.Class = "DateTimeInputBackground"
        PercDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        PercDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        PercDI.Increment = 1R
        PercDI.Location = New Point(78, 117)
        PercDI.Margin = New Padding(0)
        PercDI.Name = "PercDI"
        PercDI.ShowUpDown = True
        PercDI.Size = New Size(75, 20)
        PercDI.TabIndex = 4
        ' 
        ' AbsShiftIncDI
        ' 
        ' 
        ' 
        ' 
        AbsShiftIncDI.BackgroundStyle.Class = "DateTimeInputBackground"
        AbsShiftIncDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        AbsShiftIncDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        AbsShiftIncDI.Increment = 1R
        AbsShiftIncDI.Location = New Point(78, 60)
        AbsShiftIncDI.Margin = New Padding(0)
        AbsShiftIncDI.Name = "AbsShiftIncDI"
        AbsShiftIncDI.ShowUpDown = True
        AbsShiftIncDI.Size = New Size(75, 20)
        AbsShiftIncDI.TabIndex = 2
        ' 
        ' AbsIncDI
        ' 
        ' 
        ' 
        ' 
        AbsIncDI.BackgroundStyle.Class = "DateTimeInputBackground"
        AbsIncDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        AbsIncDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        AbsIncDI.Increment = 1R
        AbsIncDI.Location = New Point(78, 33)
        AbsIncDI.Margin = New Padding(0)
        AbsIncDI.Name = "AbsIncDI"
        AbsIncDI.ShowUpDown = True
        AbsIncDI.Size = New Size(75, 20)
        AbsIncDI.TabIndex = 1
        ' 
        ' PercCheckBox
        ' 
        ' 
        ' 
        ' 
        PercCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        PercCheckBox.Location = New Point(4, 87)
        PercCheckBox.Margin = New Padding(0)
        PercCheckBox.Name = "PercCheckBox"
        PercCheckBox.Size = New Size(149, 24)
        PercCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        PercCheckBox.TabIndex = 3
        PercCheckBox.Text = "Perc"
        ' 
        ' AbsCheckBox
        ' 
        ' 
        ' 
        ' 
        AbsCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        AbsCheckBox.Checked = True
        AbsCheckBox.CheckState = CheckState.Checked
        AbsCheckBox.CheckValue = "Y"
        AbsCheckBox.Location = New Point(4, 3)
        AbsCheckBox.Margin = New Padding(0)
        AbsCheckBox.Name = "AbsCheckBox"
        AbsCheckBox.Size = New Size(149, 24)
        AbsCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        AbsCheckBox.TabIndex = 0
        AbsCheckBox.Text = "Abs"
        ' 
        ' AbsCheckLayoutControlItem
        ' 
        AbsCheckLayoutControlItem.Control = AbsCheckBox
        AbsCheckLayoutControlItem.Height = 30
        AbsCheckLayoutControlItem.MinSize = New Size(64, 17)
        AbsCheckLayoutControlItem.Name = "AbsCheckLayoutControlItem"
        AbsCheckLayoutControlItem.Padding = New Padding(4, 3, 4, 3)
        AbsCheckLayoutControlItem.Width = 100
        AbsCheckLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        ' 
        ' AbsIncLayoutControlItem
        ' 
        AbsIncLayoutControlItem.Control = AbsIncDI
        AbsIncLayoutControlItem.Height = 27
        AbsIncLayoutControlItem.MinSize = New Size(64, 17)
        AbsIncLayoutControlItem.Name = "AbsIncLayoutControlItem"
        AbsIncLayoutControlItem.Padding = New Padding(4, 3, 4, 3)
        AbsIncLayoutControlItem.Text = "Abs inc:"
        AbsIncLayoutControlItem.Width = 100
        AbsIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        ' 
        ' AbsShiftIncLayoutControlItem
        ' 
        AbsShiftIncLayoutControlItem.Control = AbsShiftIncDI
        AbsShiftIncLayoutControlItem.Height = 27
        AbsShiftIncLayoutControlItem.MinSize = New Size(64, 17)
        AbsShiftIncLayoutControlItem.Name = "AbsShiftIncLayoutControlItem"
        AbsShiftIncLayoutControlItem.Padding = New Padding(4, 3, 4, 3)
        AbsShiftIncLayoutControlItem.Text = "Abs Shift Inc:"
        AbsShiftIncLayoutControlItem.Width = 100
        AbsShiftIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        ' 
        ' LayoutControlItem1
        ' 
        LayoutControlItem1.Control = PercCheckBox
        LayoutControlItem1.Height = 30
        LayoutControlItem1.MinSize = New Size(64, 17)
        LayoutControlItem1.Name = "LayoutControlItem1"
        LayoutControlItem1.Padding = New Padding(4, 3, 4, 3)
        LayoutControlItem1.Width = 100
        LayoutControlItem1.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        ' 
        ' PercIncLayoutControlItem
        ' 
        PercIncLayoutControlItem.Control = PercDI
        PercIncLayoutControlItem.Height = 27
        PercIncLayoutControlItem.MinSize = New Size(64, 17)
        PercIncLayoutControlItem.Name = "PercIncLayoutControlItem"
        PercIncLayoutControlItem.Padding = New Padding(4, 3, 4, 3)
        PercIncLayoutControlItem.Text = "Perc:"
        PercIncLayoutControlItem.Width = 100
        PercIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        ' 
        ' PercShiftIncLayoutControlItem
        ' 
        PercShiftIncLayoutControlItem.Control = PercShiftDI
        PercShiftIncLayoutControlItem.Height = 27
        PercShiftIncLayoutControlItem.MinSize = New Size(64, 17)
        PercShiftIncLayoutControlItem.Name = "PercShiftIncLayoutControlItem"
        PercShiftIncLayoutControlItem.Padding = New Padding(4, 3, 4, 3)
        PercShiftIncLayoutControlItem.Text = "Perc Shift:"
        PercShiftIncLayoutControlItem.Width = 100
        PercShiftIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        ' 
        ' Grafici
        ' 
        Grafici.Dock = DockStyle.Fill
        Grafici.Location = New Point(0, 31)
        Grafici.Name = "Grafici"
        Grafici.Panel1Collapsed = True
        ' 
        ' Grafici.Panel2
        ' 
        Grafici.Panel2.Controls.Add(Chart3d)
        Grafici.Size = New Size(194, 228)
        Grafici.SplitterDistance = 91
        Grafici.TabIndex = 4
        ' 
        ' Chart3d
        ' 
        Chart3d.AutoRefresh = False
        Chart3d.BackColor = SystemColors.Control
        Chart3d.Dock = DockStyle.Fill
        Chart3d.InputKeys = New Keys(-1) {}
        Chart3d.Location = New Point(0, 0)
        Chart3d.Name = "Chart3d"
        Chart3d.Size = New Size(194, 228)
        Chart3d.State = CType(resources.GetObject("Chart3d.State"), Nevron.Chart.WinForm.NState)
        Chart3d.TabIndex = 0
        Chart3d.Text = "NChartControl1"
        ' 
        ' Menu3d
        ' 
        Menu3d.GripStyle = ToolStripGripStyle.Hidden
        Menu3d.ImageScalingSize = New Size(24, 24)
        Menu3d.Items.AddRange(New ToolStripItem() {ButtonALV, ButtonALH})
        Menu3d.Location = New Point(0, 0)
        Menu3d.Name = "Menu3d"
        Menu3d.Size = New Size(194, 31)
        Menu3d.TabIndex = 3
        Menu3d.Text = "ToolStrip1"
        ' 
        ' ButtonALV
        ' 
        ButtonALV.DisplayStyle = ToolStripItemDisplayStyle.Image
        ButtonALV.Image = My.Resources.Resources.allinea_dx
        ButtonALV.ImageTransparentColor = Color.Magenta
        ButtonALV.Name = "ButtonALV"
        ButtonALV.Size = New Size(28, 28)
        ButtonALV.Text = "ToolStripButton1"
        ' 
        ' ButtonALH
        ' 
        ButtonALH.DisplayStyle = ToolStripItemDisplayStyle.Image
        ButtonALH.Image = My.Resources.Resources.allinea_basso
        ButtonALH.ImageTransparentColor = Color.Magenta
        ButtonALH.Name = "ButtonALH"
        ButtonALH.Size = New Size(28, 28)
        ButtonALH.Text = "ToolStripButton2"
        ' 
        ' LayoutMenuEGrafico2d
        ' 
        LayoutMenuEGrafico2d.ColumnCount = 1
        LayoutMenuEGrafico2d.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        LayoutMenuEGrafico2d.Controls.Add(StripGrafico, 0, 1)
        LayoutMenuEGrafico2d.Controls.Add(MenuStrip2d, 0, 0)
        LayoutMenuEGrafico2d.Dock = DockStyle.Fill
        LayoutMenuEGrafico2d.Location = New Point(0, 0)
        LayoutMenuEGrafico2d.Margin = New Padding(0)
        LayoutMenuEGrafico2d.Name = "LayoutMenuEGrafico2d"
        LayoutMenuEGrafico2d.RowCount = 2
        LayoutMenuEGrafico2d.RowStyles.Add(New RowStyle(SizeType.Absolute, 24F))
        LayoutMenuEGrafico2d.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        LayoutMenuEGrafico2d.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        LayoutMenuEGrafico2d.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        LayoutMenuEGrafico2d.Size = New Size(491, 149)
        LayoutMenuEGrafico2d.TabIndex = 13
        ' 
        ' StripGrafico
        ' 
        StripGrafico.AutoRefresh = False
        StripGrafico.BackColor = SystemColors.Control
        StripGrafico.Dock = DockStyle.Fill
        StripGrafico.InputKeys = New Keys(-1) {}
        StripGrafico.Location = New Point(3, 27)
        StripGrafico.Name = "StripGrafico"
        StripGrafico.Size = New Size(485, 130)
        StripGrafico.State = CType(resources.GetObject("StripGrafico.State"), Nevron.Chart.WinForm.NState)
        StripGrafico.TabIndex = 13
        StripGrafico.Text = "NChartControl1"
        ' 
        ' MenuStrip2d
        ' 
        MenuStrip2d.Dock = DockStyle.Fill
        MenuStrip2d.GripStyle = ToolStripGripStyle.Hidden
        MenuStrip2d.ImageScalingSize = New Size(24, 24)
        MenuStrip2d.Location = New Point(0, 0)
        MenuStrip2d.Name = "MenuStrip2d"
        MenuStrip2d.Size = New Size(491, 24)
        MenuStrip2d.TabIndex = 12
        MenuStrip2d.TabStop = True
        MenuStrip2d.Text = "MenuStrip1"
        ' 
        ' ContenitoreDeiMenuPrincipali
        ' 
        ContenitoreDeiMenuPrincipali.ColumnCount = 1
        ContenitoreDeiMenuPrincipali.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        ContenitoreDeiMenuPrincipali.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        ContenitoreDeiMenuPrincipali.Controls.Add(Panel1, 0, 0)
        ContenitoreDeiMenuPrincipali.Dock = DockStyle.Fill
        ContenitoreDeiMenuPrincipali.Location = New Point(0, 36)
        ContenitoreDeiMenuPrincipali.Margin = New Padding(0)
        ContenitoreDeiMenuPrincipali.Name = "ContenitoreDeiMenuPrincipali"
        ContenitoreDeiMenuPrincipali.RowCount = 1
        ContenitoreDeiMenuPrincipali.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        ContenitoreDeiMenuPrincipali.Size = New Size(491, 36)
        ContenitoreDeiMenuPrincipali.TabIndex = 38
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(Colors3D)
        Panel1.Controls.Add(ToolStripVettore)
        Panel1.Dock = DockStyle.Fill
        Panel1.Location = New Point(0, 0)
        Panel1.Margin = New Padding(0)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(491, 36)
        Panel1.TabIndex = 0
        ' 
        ' Colors3D
        ' 
        Colors3D.BackColor = SystemColors.Control
        Colors3D.ForeColor = SystemColors.ControlText
        Colors3D.Image = CType(resources.GetObject("Colors3D.Image"), Image)
        Colors3D.Location = New Point(296, 0)
        Colors3D.Name = "Colors3D"
        Colors3D.RightToLeft = RightToLeft.No
        Colors3D.Size = New Size(24, 24)
        Colors3D.TabIndex = 8
        Colors3D.TextAlign = ContentAlignment.BottomCenter
        Colors3D.UseVisualStyleBackColor = False
        Colors3D.Visible = False
        ' 
        ' ToolStripVettore
        ' 
        ToolStripVettore.Dock = DockStyle.Fill
        ToolStripVettore.GripStyle = ToolStripGripStyle.Hidden
        ToolStripVettore.ImageScalingSize = New Size(24, 24)
        ToolStripVettore.Location = New Point(0, 0)
        ToolStripVettore.Name = "ToolStripVettore"
        ToolStripVettore.Size = New Size(491, 36)
        ToolStripVettore.TabIndex = 0
        ToolStripVettore.TabStop = True
        ' 
        ' InfoAssiCondivisi
        ' 
        InfoAssiCondivisi.AutoSize = True
        InfoAssiCondivisi.Dock = DockStyle.Fill
        InfoAssiCondivisi.Location = New Point(3, 0)
        InfoAssiCondivisi.Name = "InfoAssiCondivisi"
        InfoAssiCondivisi.Size = New Size(485, 36)
        InfoAssiCondivisi.TabIndex = 40
        ' 
        ' ToolStripOnLine
        ' 
        ToolStripOnLine.Dock = DockStyle.None
        ToolStripOnLine.GripStyle = ToolStripGripStyle.Hidden
        ToolStripOnLine.ImageScalingSize = New Size(24, 24)
        ToolStripOnLine.Location = New Point(0, 72)
        ToolStripOnLine.Name = "ToolStripOnLine"
        ToolStripOnLine.Size = New Size(102, 25)
        ToolStripOnLine.TabIndex = 41
        ' 
        ' ContenitorePrincipale
        ' 
        ContenitorePrincipale.ColumnCount = 1
        ContenitorePrincipale.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        ContenitorePrincipale.Controls.Add(InfoStatusStrip, 0, 3)
        ContenitorePrincipale.Controls.Add(ChildToolStrip2, 0, 0)
        ContenitorePrincipale.Controls.Add(PARTI, 0, 2)
        ContenitorePrincipale.Controls.Add(SfondoPrincipaleVariabili, 0, 1)
        ContenitorePrincipale.Dock = DockStyle.Fill
        ContenitorePrincipale.Location = New Point(0, 0)
        ContenitorePrincipale.Name = "ContenitorePrincipale"
        ContenitorePrincipale.RowCount = 4
        ContenitorePrincipale.RowStyles.Add(New RowStyle(SizeType.Absolute, 24F))
        ContenitorePrincipale.RowStyles.Add(New RowStyle(SizeType.Percent, 93.48119F))
        ContenitorePrincipale.RowStyles.Add(New RowStyle(SizeType.Percent, 6.518816F))
        ContenitorePrincipale.RowStyles.Add(New RowStyle(SizeType.Absolute, 24F))
        ContenitorePrincipale.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        ContenitorePrincipale.Size = New Size(850, 594)
        ContenitorePrincipale.TabIndex = 72
        ' 
        ' InfoStatusStrip
        ' 
        InfoStatusStrip.ImageScalingSize = New Size(24, 24)
        InfoStatusStrip.Items.AddRange(New ToolStripItem() {InfoStatusStrip_Changed, InfoStatusStrip_CalibrationType, InfoStatusStrip_Name, separatornamereference, InfoStatusStrip_ReferenceCalibrationLabel, separatorreferencesession, InfoStatusStrip_SessionLabel, InfoStatusStrip_ProgressBar})
        InfoStatusStrip.Location = New Point(0, 572)
        InfoStatusStrip.Name = "InfoStatusStrip"
        InfoStatusStrip.ShowItemToolTips = True
        InfoStatusStrip.Size = New Size(850, 22)
        InfoStatusStrip.SizingGrip = False
        InfoStatusStrip.TabIndex = 74
        ' 
        ' InfoStatusStrip_Changed
        ' 
        InfoStatusStrip_Changed.BackColor = Color.Yellow
        InfoStatusStrip_Changed.Name = "InfoStatusStrip_Changed"
        InfoStatusStrip_Changed.Size = New Size(0, 17)
        ' 
        ' InfoStatusStrip_CalibrationType
        ' 
        InfoStatusStrip_CalibrationType.Name = "InfoStatusStrip_CalibrationType"
        InfoStatusStrip_CalibrationType.Size = New Size(0, 17)
        ' 
        ' InfoStatusStrip_Name
        ' 
        InfoStatusStrip_Name.Name = "InfoStatusStrip_Name"
        InfoStatusStrip_Name.Size = New Size(0, 17)
        ' 
        ' separatornamereference
        ' 
        separatornamereference.Name = "separatornamereference"
        separatornamereference.Size = New Size(12, 17)
        separatornamereference.Text = "-"
        ' 
        ' InfoStatusStrip_ReferenceCalibrationLabel
        ' 
        InfoStatusStrip_ReferenceCalibrationLabel.Name = "InfoStatusStrip_ReferenceCalibrationLabel"
        InfoStatusStrip_ReferenceCalibrationLabel.Size = New Size(21, 17)
        InfoStatusStrip_ReferenceCalibrationLabel.Text = "ref"
        ' 
        ' separatorreferencesession
        ' 
        separatorreferencesession.Name = "separatorreferencesession"
        separatorreferencesession.Size = New Size(0, 17)
        ' 
        ' InfoStatusStrip_SessionLabel
        ' 
        InfoStatusStrip_SessionLabel.Name = "InfoStatusStrip_SessionLabel"
        InfoStatusStrip_SessionLabel.Size = New Size(0, 17)
        ' 
        ' InfoStatusStrip_ProgressBar
        ' 
        InfoStatusStrip_ProgressBar.Name = "InfoStatusStrip_ProgressBar"
        InfoStatusStrip_ProgressBar.Size = New Size(100, 19)
        InfoStatusStrip_ProgressBar.Visible = False
        ' 
        ' ChildToolStrip2
        ' 
        ChildToolStrip2.Dock = DockStyle.Fill
        ChildToolStrip2.GripStyle = ToolStripGripStyle.Hidden
        ChildToolStrip2.ImageScalingSize = New Size(24, 24)
        ChildToolStrip2.Items.AddRange(New ToolStripItem() {filemenu, modificamenu_separator, modificamenu, Ricercato_Separator, BinocoloPicture, RICERCATO_Channel, vback_Separator, Vback, FixArrays})
        ChildToolStrip2.Location = New Point(0, 0)
        ChildToolStrip2.Name = "ChildToolStrip2"
        ChildToolStrip2.Size = New Size(850, 24)
        ChildToolStrip2.TabIndex = 75
        ChildToolStrip2.Text = "ToolStrip1"
        ' 
        ' filemenu
        ' 
        filemenu.DisplayStyle = ToolStripItemDisplayStyle.Text
        filemenu.DropDownItems.AddRange(New ToolStripItem() {newmenu2, loadfromfilemenu2, Reloadmenu, importmenu, savemenu_Separator, Savetofilemenu2, Savetofileasmenu2, exportmenu, loadreferencecalibrationmenu_separator, loadreferencecalibrationmenu, unloadreferencecalibrationmenu, clonemenu_Separator, Clonemenu2, printmenu_Separator, Printersetupmenu2, Printmenu2, closemenu_Separator, Closemenu2})
        filemenu.Image = CType(resources.GetObject("filemenu.Image"), Image)
        filemenu.ImageTransparentColor = Color.Magenta
        filemenu.Name = "filemenu"
        filemenu.Size = New Size(67, 21)
        filemenu.Tag = "filemenu"
        filemenu.Text = "filemenu"
        ' 
        ' newmenu2
        ' 
        newmenu2.Name = "newmenu2"
        newmenu2.Size = New Size(247, 22)
        newmenu2.Tag = "newmenu"
        newmenu2.Text = "newmenu"
        newmenu2.Visible = False
        ' 
        ' loadfromfilemenu2
        ' 
        loadfromfilemenu2.Name = "loadfromfilemenu2"
        loadfromfilemenu2.Size = New Size(247, 22)
        loadfromfilemenu2.Tag = "loadfromfilemenu"
        loadfromfilemenu2.Text = "loadfromfilemenu"
        ' 
        ' Reloadmenu
        ' 
        Reloadmenu.Name = "Reloadmenu"
        Reloadmenu.Size = New Size(247, 22)
        Reloadmenu.Tag = "reloadmenu"
        Reloadmenu.Text = "reloadmenu"
        ' 
        ' importmenu
        ' 
        importmenu.DropDownItems.AddRange(New ToolStripItem() {XMLImport, CDFXToolStripMenuItem})
        importmenu.Name = "importmenu"
        importmenu.Size = New Size(247, 22)
        importmenu.Tag = "importmenu"
        importmenu.Text = "importmenu"
        ' 
        ' XMLImport
        ' 
        XMLImport.DropDownItems.AddRange(New ToolStripItem() {ECSX_UseFactoryNameAsSearchKeyMenu, ECSX_UseDisplayIdentifierAsSearchKeyMenu})
        XMLImport.Name = "XMLImport"
        XMLImport.Size = New Size(103, 22)
        XMLImport.Text = "ECSX"
        ' 
        ' ECSX_UseFactoryNameAsSearchKeyMenu
        ' 
        ECSX_UseFactoryNameAsSearchKeyMenu.Name = "ECSX_UseFactoryNameAsSearchKeyMenu"
        ECSX_UseFactoryNameAsSearchKeyMenu.Size = New Size(277, 22)
        ECSX_UseFactoryNameAsSearchKeyMenu.Tag = "ECSX_UseFactoryNameAsSearchKey"
        ECSX_UseFactoryNameAsSearchKeyMenu.Text = "ECSX_UseFactoryNameAsSearchKey"
        ECSX_UseFactoryNameAsSearchKeyMenu.Visible = False
        ' 
        ' ECSX_UseDisplayIdentifierAsSearchKeyMenu
        ' 
        ECSX_UseDisplayIdentifierAsSearchKeyMenu.Name = "ECSX_UseDisplayIdentifierAsSearchKeyMenu"
        ECSX_UseDisplayIdentifierAsSearchKeyMenu.Size = New Size(277, 22)
        ECSX_UseDisplayIdentifierAsSearchKeyMenu.Tag = "ECSX_UseDisplayIdentifierAsSearchKey"
        ECSX_UseDisplayIdentifierAsSearchKeyMenu.Text = "ECSX_UseDisplayIdentifierAsSearchKey"
        ECSX_UseDisplayIdentifierAsSearchKeyMenu.Visible = False
        ' 
        ' CDFXToolStripMenuItem
        ' 
        CDFXToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {CDFX_UseFactoryNameAsSearchKeyMenu})
        CDFXToolStripMenuItem.Name = "CDFXToolStripMenuItem"
        CDFXToolStripMenuItem.Size = New Size(103, 22)
        CDFXToolStripMenuItem.Text = "CDFX"
        ' 
        ' CDFX_UseFactoryNameAsSearchKeyMenu
        ' 
        CDFX_UseFactoryNameAsSearchKeyMenu.Name = "CDFX_UseFactoryNameAsSearchKeyMenu"
        CDFX_UseFactoryNameAsSearchKeyMenu.Size = New Size(265, 22)
        CDFX_UseFactoryNameAsSearchKeyMenu.Tag = "CDFX_UseFactoryNameAsSearchKey"
        CDFX_UseFactoryNameAsSearchKeyMenu.Text = "CDFX_UseFactoryNameAsSearchKey"
        CDFX_UseFactoryNameAsSearchKeyMenu.Visible = False
        ' 
        ' savemenu_Separator
        ' 
        savemenu_Separator.Name = "savemenu_Separator"
        savemenu_Separator.Size = New Size(244, 6)
        ' 
        ' Savetofilemenu2
        ' 
        Savetofilemenu2.Name = "Savetofilemenu2"
        Savetofilemenu2.Size = New Size(247, 22)
        Savetofilemenu2.Tag = "savetofilemenu"
        Savetofilemenu2.Text = "savetofilemenu"
        ' 
        ' Savetofileasmenu2
        ' 
        Savetofileasmenu2.Name = "Savetofileasmenu2"
        Savetofileasmenu2.Size = New Size(247, 22)
        Savetofileasmenu2.Tag = "savetofileasmenu"
        Savetofileasmenu2.Text = "savetofileasmenu"
        ' 
        ' exportmenu
        ' 
        exportmenu.Name = "exportmenu"
        exportmenu.Size = New Size(247, 22)
        exportmenu.Tag = "exportmenu"
        exportmenu.Text = "exportmenu"
        exportmenu.Visible = False
        ' 
        ' loadreferencecalibrationmenu_separator
        ' 
        loadreferencecalibrationmenu_separator.Name = "loadreferencecalibrationmenu_separator"
        loadreferencecalibrationmenu_separator.Size = New Size(244, 6)
        ' 
        ' loadreferencecalibrationmenu
        ' 
        loadreferencecalibrationmenu.Name = "loadreferencecalibrationmenu"
        loadreferencecalibrationmenu.Size = New Size(247, 22)
        loadreferencecalibrationmenu.Tag = "loadreferencecalibrationmenu"
        loadreferencecalibrationmenu.Text = "loadreferencecalibrationmenu"
        ' 
        ' unloadreferencecalibrationmenu
        ' 
        unloadreferencecalibrationmenu.Enabled = False
        unloadreferencecalibrationmenu.Name = "unloadreferencecalibrationmenu"
        unloadreferencecalibrationmenu.Size = New Size(247, 22)
        unloadreferencecalibrationmenu.Tag = "unloadreferencecalibrationmenu"
        unloadreferencecalibrationmenu.Text = "unloadreferencecalibrationmenu"
        ' 
        ' clonemenu_Separator
        ' 
        clonemenu_Separator.Name = "clonemenu_Separator"
        clonemenu_Separator.Size = New Size(244, 6)
        ' 
        ' Clonemenu2
        ' 
        Clonemenu2.Name = "Clonemenu2"
        Clonemenu2.Size = New Size(247, 22)
        Clonemenu2.Tag = "clonemenu"
        Clonemenu2.Text = "clonemenu"
        ' 
        ' printmenu_Separator
        ' 
        printmenu_Separator.Name = "printmenu_Separator"
        printmenu_Separator.Size = New Size(244, 6)
        printmenu_Separator.Visible = False
        ' 
        ' Printersetupmenu2
        ' 
        Printersetupmenu2.Name = "Printersetupmenu2"
        Printersetupmenu2.Size = New Size(247, 22)
        Printersetupmenu2.Tag = "printersetupmenu"
        Printersetupmenu2.Text = "printersetupmenu"
        Printersetupmenu2.Visible = False
        ' 
        ' Printmenu2
        ' 
        Printmenu2.Name = "Printmenu2"
        Printmenu2.Size = New Size(247, 22)
        Printmenu2.Tag = "printmenu"
        Printmenu2.Text = "printmenu"
        Printmenu2.Visible = False
        ' 
        ' closemenu_Separator
        ' 
        closemenu_Separator.Name = "closemenu_Separator"
        closemenu_Separator.Size = New Size(244, 6)
        ' 
        ' Closemenu2
        ' 
        Closemenu2.Name = "Closemenu2"
        Closemenu2.Size = New Size(247, 22)
        Closemenu2.Tag = "closemenu"
        Closemenu2.Text = "closemenu"
        ' 
        ' modificamenu_separator
        ' 
        modificamenu_separator.Name = "modificamenu_separator"
        modificamenu_separator.Size = New Size(6, 24)
        ' 
        ' modificamenu
        ' 
        modificamenu.DisplayStyle = ToolStripItemDisplayStyle.Text
        modificamenu.DropDownItems.AddRange(New ToolStripItem() {copiatuttomenu, copiasolovalorimenu, incollasolovalorimenu})
        modificamenu.Image = CType(resources.GetObject("modificamenu.Image"), Image)
        modificamenu.ImageTransparentColor = Color.Magenta
        modificamenu.Name = "modificamenu"
        modificamenu.Size = New Size(98, 21)
        modificamenu.Tag = "modificamenu"
        modificamenu.Text = "modificamenu"
        modificamenu.Visible = False
        ' 
        ' copiatuttomenu
        ' 
        copiatuttomenu.Name = "copiatuttomenu"
        copiatuttomenu.Size = New Size(191, 22)
        copiatuttomenu.Tag = "copiatuttomenu"
        copiatuttomenu.Text = "copiatuttomenu"
        ' 
        ' copiasolovalorimenu
        ' 
        copiasolovalorimenu.Name = "copiasolovalorimenu"
        copiasolovalorimenu.Size = New Size(191, 22)
        copiasolovalorimenu.Tag = "copiasolovalorimenu"
        copiasolovalorimenu.Text = "copiasolovalorimenu"
        copiasolovalorimenu.TextDirection = ToolStripTextDirection.Horizontal
        ' 
        ' incollasolovalorimenu
        ' 
        incollasolovalorimenu.Name = "incollasolovalorimenu"
        incollasolovalorimenu.Size = New Size(191, 22)
        incollasolovalorimenu.Tag = "incollasolovalorimenu"
        incollasolovalorimenu.Text = "incollasolovalorimenu"
        ' 
        ' Ricercato_Separator
        ' 
        Ricercato_Separator.Name = "Ricercato_Separator"
        Ricercato_Separator.Size = New Size(6, 24)
        Ricercato_Separator.Visible = False
        ' 
        ' BinocoloPicture
        ' 
        BinocoloPicture.DisplayStyle = ToolStripItemDisplayStyle.Image
        BinocoloPicture.Image = My.Resources.Resources.find_1196_16
        BinocoloPicture.ImageScaling = ToolStripItemImageScaling.None
        BinocoloPicture.ImageTransparentColor = Color.Magenta
        BinocoloPicture.Name = "BinocoloPicture"
        BinocoloPicture.Size = New Size(23, 21)
        BinocoloPicture.Visible = False
        ' 
        ' RICERCATO_Channel
        ' 
        RICERCATO_Channel.Name = "RICERCATO_Channel"
        RICERCATO_Channel.Size = New Size(250, 24)
        RICERCATO_Channel.Visible = False
        ' 
        ' vback_Separator
        ' 
        vback_Separator.Name = "vback_Separator"
        vback_Separator.Size = New Size(6, 24)
        vback_Separator.Visible = False
        ' 
        ' Vback
        ' 
        Vback.Image = My.Resources.Resources.back_16x16
        Vback.ImageTransparentColor = Color.Magenta
        Vback.Name = "Vback"
        Vback.Size = New Size(44, 21)
        Vback.Tag = "GETBACK"
        Vback.Text = "..."
        Vback.Visible = False
        ' 
        ' FixArrays
        ' 
        FixArrays.Image = CType(resources.GetObject("FixArrays.Image"), Image)
        FixArrays.ImageTransparentColor = Color.Magenta
        FixArrays.Name = "FixArrays"
        FixArrays.Size = New Size(48, 21)
        FixArrays.Tag = "fixarrays"
        FixArrays.Text = "FA"
        FixArrays.Visible = False
        ' 
        ' SfondoPrincipaleVariabili
        ' 
        SfondoPrincipaleVariabili.Controls.Add(MainSplitContainer1)
        SfondoPrincipaleVariabili.Dock = DockStyle.Fill
        SfondoPrincipaleVariabili.Location = New Point(0, 24)
        SfondoPrincipaleVariabili.Margin = New Padding(0)
        SfondoPrincipaleVariabili.Name = "SfondoPrincipaleVariabili"
        SfondoPrincipaleVariabili.Size = New Size(850, 510)
        SfondoPrincipaleVariabili.TabIndex = 77
        ' 
        ' tutti
        ' 
        tutti.BackColor = SystemColors.Window
        tutti.BorderStyle = BorderStyle.FixedSingle
        tutti.ForeColor = SystemColors.WindowText
        tutti.Location = New Point(560, 201)
        tutti.Name = "tutti"
        tutti.RightToLeft = RightToLeft.No
        tutti.Size = New Size(81, 17)
        tutti.TabIndex = 73
        tutti.Tag = "TEXT100"
        tutti.Text = "tutti"
        tutti.Visible = False
        ' 
        ' Sfondo
        ' 
        Sfondo.BackColor = Color.Transparent
        Sfondo.Controls.Add(ContenitorePrincipale)
        Sfondo.Dock = DockStyle.Fill
        Sfondo.Location = New Point(0, 0)
        Sfondo.Margin = New Padding(0)
        Sfondo.Name = "Sfondo"
        Sfondo.Size = New Size(850, 594)
        Sfondo.TabIndex = 74
        ' 
        ' ToolTip
        ' 
        GetToolTipComponent().AutomaticDelay = 200
        ' 
        ' SuperTooltip
        ' 
        GetSuperTooltip().DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, DevComponents.DotNetBar.eTooltipColor.Office2003)
        GetSuperTooltip().LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        GetSuperTooltip().PositionBelowControl = False
        ' 
        ' DataGridViewTextBoxColumn1
        ' 
        DataGridViewTextBoxColumn1.HeaderText = "ng"
        DataGridViewTextBoxColumn1.MinimumWidth = 8
        DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        DataGridViewTextBoxColumn1.ReadOnly = True
        DataGridViewTextBoxColumn1.Width = 687
        ' 
        ' DataGridViewTextBoxColumn2
        ' 
        DataGridViewTextBoxColumn2.HeaderText = "idat"
        DataGridViewTextBoxColumn2.MinimumWidth = 8
        DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        DataGridViewTextBoxColumn2.ReadOnly = True
        DataGridViewTextBoxColumn2.Visible = False
        DataGridViewTextBoxColumn2.Width = 73
        ' 
        ' DataGridViewTextBoxColumn3
        ' 
        DataGridViewTextBoxColumn3.HeaderText = "Column1"
        DataGridViewTextBoxColumn3.MinimumWidth = 8
        DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        DataGridViewTextBoxColumn3.Width = 73
        ' 
        ' DataGridViewTextBoxColumn4
        ' 
        DataGridViewTextBoxColumn4.HeaderText = "Column2"
        DataGridViewTextBoxColumn4.MinimumWidth = 8
        DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        DataGridViewTextBoxColumn4.Width = 73
        ' 
        ' RefreshTimer
        ' 
        GetRefreshTimer().Interval = 250
        ' 
        ' ErrorLabel
        ' 
        ErrorLabel.AutoSize = True
        ErrorLabel.Dock = DockStyle.Fill
        ErrorLabel.Location = New Point(25, 230)
        ErrorLabel.Name = "ErrorLabel"
        ErrorLabel.Size = New Size(265, 1)
        ErrorLabel.TabIndex = 11
        ' 
        ' CalibC
        ' 
        AutoScaleMode = AutoScaleMode.None
        BackColor = Color.Transparent
        BorderStyle = BorderStyle.FixedSingle
        Controls.Add(Sfondo)
        Controls.Add(tutti)
        Name = "CalibC"
        Size = New Size(850, 594)
        PARTI.ResumeLayout(False)
        GeneraleLayout.ResumeLayout(False)
        DEVICESCELTO.ResumeLayout(False)
        LayoutCaricamenti.ResumeLayout(False)
        LayoutCaricamenti.PerformLayout()
        INFOTABELLACARICATA.ResumeLayout(False)
        INFOTABELLACARICATA.PerformLayout()
        LayoutInfoTabella.ResumeLayout(False)
        LayoutInfoTabella.PerformLayout()
        CType(IllegalName, ComponentModel.ISupportInitialize).EndInit()
        MainSplitContainer1.Panel1.ResumeLayout(False)
        MainSplitContainer1.Panel2.ResumeLayout(False)
        CType(MainSplitContainer1, ComponentModel.ISupportInitialize).EndInit()
        MainSplitContainer1.ResumeLayout(False)
        MainNavigationPane.ResumeLayout(False)
        NavigationPanePanel1.ResumeLayout(False)
        GRANDEZZE.ResumeLayout(False)
        SplitGruppiEOggetti.Panel2.ResumeLayout(False)
        CType(SplitGruppiEOggetti, ComponentModel.ISupportInitialize).EndInit()
        SplitGruppiEOggetti.ResumeLayout(False)
        ListaInfoSplitContainer.Panel1.ResumeLayout(False)
        ListaInfoSplitContainer.Panel2.ResumeLayout(False)
        CType(ListaInfoSplitContainer, ComponentModel.ISupportInitialize).EndInit()
        ListaInfoSplitContainer.ResumeLayout(False)
        CType(ElencoGruppiEOggettiTreeDEV, ComponentModel.ISupportInitialize).EndInit()
        CType(InfoControl, ComponentModel.ISupportInitialize).EndInit()
        InfoControl.ResumeLayout(False)
        SuperTabControlPanel1.ResumeLayout(False)
        SuperTabControlPanel1.PerformLayout()
        SuperTabControlPanel3.ResumeLayout(False)
        CType(HistoryGrid, ComponentModel.ISupportInitialize).EndInit()
        SuperTabControlPanel2.ResumeLayout(False)
        LayoutMappa.ResumeLayout(False)
        PannelloZoom.ResumeLayout(False)
        CType(trackBarZoom, ComponentModel.ISupportInitialize).EndInit()
        CType(AlberoMappa, ComponentModel.ISupportInitialize).EndInit()
        NavigationPanePanel2.ResumeLayout(False)
        GroupBoxPrincipaleArrayCalibrazione.ResumeLayout(False)
        LayOutVettore.ResumeLayout(False)
        LayOutVettore.PerformLayout()
        SplitGridE2D.Panel1.ResumeLayout(False)
        SplitGridE2D.Panel2.ResumeLayout(False)
        CType(SplitGridE2D, ComponentModel.ISupportInitialize).EndInit()
        SplitGridE2D.ResumeLayout(False)
        SplitGridE3d.Panel1.ResumeLayout(False)
        SplitGridE3d.Panel2.ResumeLayout(False)
        SplitGridE3d.Panel2.PerformLayout()
        CType(SplitGridE3d, ComponentModel.ISupportInitialize).EndInit()
        SplitGridE3d.ResumeLayout(False)
        Grid_layout.ResumeLayout(False)
        CType(BPGrid_Row0, ComponentModel.ISupportInitialize).EndInit()
        CType(BPGrid_Column0, ComponentModel.ISupportInitialize).EndInit()
        Sfondogrid.ResumeLayout(False)
        PanelExGrid.ResumeLayout(False)
        CType(Grid_New, ComponentModel.ISupportInitialize).EndInit()
        EditOptions.ResumeLayout(False)
        EditLayout.ResumeLayout(False)
        CType(PercShiftDI, ComponentModel.ISupportInitialize).EndInit()
        CType(PercDI, ComponentModel.ISupportInitialize).EndInit()
        CType(AbsShiftIncDI, ComponentModel.ISupportInitialize).EndInit()
        CType(AbsIncDI, ComponentModel.ISupportInitialize).EndInit()
        CType(Grafici, ComponentModel.ISupportInitialize).EndInit()
        Grafici.ResumeLayout(False)
        Menu3d.ResumeLayout(False)
        Menu3d.PerformLayout()
        LayoutMenuEGrafico2d.ResumeLayout(False)
        LayoutMenuEGrafico2d.PerformLayout()
        ContenitoreDeiMenuPrincipali.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        ContenitorePrincipale.ResumeLayout(False)
        ContenitorePrincipale.PerformLayout()
        InfoStatusStrip.ResumeLayout(False)
        InfoStatusStrip.PerformLayout()
        ChildToolStrip2.ResumeLayout(False)
        ChildToolStrip2.PerformLayout()
        SfondoPrincipaleVariabili.ResumeLayout(False)
        Sfondo.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
End Class
End Namespace
