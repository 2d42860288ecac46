Namespace IxdeLio
Partial Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice 
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmELFSymbolsCheck))
        NameSearchGroupBox = New System.Windows.Forms.GroupBox()
        LayoutListe = New System.Windows.Forms.TableLayoutPanel()
        ListsTabControl = New System.Windows.Forms.TabControl()
        TabPage1 = New System.Windows.Forms.TabPage()
        TabPage2 = New System.Windows.Forms.TabPage()
        LayoutSearchAndName = New System.Windows.Forms.TableLayoutPanel()
        LayoutSearch = New System.Windows.Forms.TableLayoutPanel()
        SearchModeGroupBox = New System.Windows.Forms.GroupBox()
        LayoutSearchMode = New System.Windows.Forms.TableLayoutPanel()
        SearchModePrefix = New System.Windows.Forms.RadioButton()
        SearchModeRegExp = New System.Windows.Forms.RadioButton()
        GroupBox2 = New System.Windows.Forms.GroupBox()
        RealTimeSearch = New System.Windows.Forms.CheckBox()
        GroupBox1 = New System.Windows.Forms.GroupBox()
        LayoutUpdate = New System.Windows.Forms.TableLayoutPanel()
        UpdateDatabase = New System.Windows.Forms.Button()
        LayoutUpdateParts = New System.Windows.Forms.TableLayoutPanel()
        LayoutSize = New System.Windows.Forms.TableLayoutPanel()
        Panel_label = New System.Windows.Forms.Panel()
        Label_ByteCount = New System.Windows.Forms.Label()
        Panel_size = New System.Windows.Forms.Panel()
        SizeLab = New System.Windows.Forms.Label()
        Panel_Scroll = New System.Windows.Forms.Panel()
        ArrayPortionScrollbar = New System.Windows.Forms.HScrollBar()
        Panel_UseMaxSize = New System.Windows.Forms.Panel()
        frmELFSymbolsCheck_UseMaxSize = New System.Windows.Forms.CheckBox()
        NewName = New System.Windows.Forms.TextBox()
        TypeLayout = New System.Windows.Forms.TableLayoutPanel()
        EquiSpacedCheckBox = New System.Windows.Forms.CheckBox()
        Label_Type = New System.Windows.Forms.Label()
        TYPES_LIST = New System.Windows.Forms.ComboBox()
        Dimensionslayout = New System.Windows.Forms.TableLayoutPanel()
        Label1 = New System.Windows.Forms.Label()
        BreakPoint2_CountPlusSign = New System.Windows.Forms.Label()
        SizeEqual = New System.Windows.Forms.Label()
        BreakPoint1_CountPlusSign = New System.Windows.Forms.Label()
        BreakPoint1_CountPlusValue = New DevComponents.DotNetBar.LabelX()
        BreakPoint2_CountPlusValue = New DevComponents.DotNetBar.LabelX()
        ValueCountResult = New DevComponents.DotNetBar.LabelX()
        NByteSingleValueMultiplier = New DevComponents.DotNetBar.LabelX()
        SuperEqual = New System.Windows.Forms.Label()
        SizeResult = New DevComponents.DotNetBar.LabelX()
        bp1panel = New System.Windows.Forms.Panel()
        BreakPoint1_Count = New DevComponents.Editors.IntegerInput()
        bp2panel = New System.Windows.Forms.Panel()
        BreakPoint2_Count = New DevComponents.Editors.IntegerInput()
        Label2 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        GroupBox3 = New System.Windows.Forms.GroupBox()
        TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        ListaLayout = New System.Windows.Forms.TableLayoutPanel()
        Ricercatostrip = New System.Windows.Forms.ToolStrip()
        RicercatoIcon = New System.Windows.Forms.ToolStripLabel()
        RICERCATO = New System.Windows.Forms.ToolStripTextBox()
        GridPanel = New System.Windows.Forms.Panel()
        UpdateProgressBar = New System.Windows.Forms.ProgressBar()
        CurrentTableGrid = New System.Windows.Forms.DataGridView()
        PanelModifiche = New System.Windows.Forms.Panel()
        TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Aggiungi = New System.Windows.Forms.Button()
        aggiungi_selezione_variabili_elf = New System.Windows.Forms.Button()
        EliminaErrori = New System.Windows.Forms.Button()
        EliminaSelezionati = New System.Windows.Forms.Button()
        LayOutErrori = New System.Windows.Forms.TableLayoutPanel()
        Label4 = New System.Windows.Forms.Label()
        LabelErroreCorrente = New System.Windows.Forms.Label()
        LabelTitoloErrori = New System.Windows.Forms.Label()
        LabelErroriTot = New System.Windows.Forms.Label()
        BarErrori = New System.Windows.Forms.HScrollBar()
        MyObjectsNavigator = New System.Windows.Forms.BindingNavigator(_components)
        BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        MainSlipContainer = New System.Windows.Forms.SplitContainer()
        SetToolTipComponent(New System.Windows.Forms.ToolTip(_components))
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        TextBox1 = New System.Windows.Forms.TextBox()
        Label3 = New System.Windows.Forms.Label()
        MainTableLayout = New System.Windows.Forms.TableLayoutPanel()
        StatusStrip1 = New System.Windows.Forms.StatusStrip()
        SetMainTimer(New System.Windows.Forms.Timer(_components))
        NameSearchGroupBox.SuspendLayout()
        LayoutListe.SuspendLayout()
        ListsTabControl.SuspendLayout()
        LayoutSearchAndName.SuspendLayout()
        LayoutSearch.SuspendLayout()
        SearchModeGroupBox.SuspendLayout()
        LayoutSearchMode.SuspendLayout()
        GroupBox2.SuspendLayout()
        GroupBox1.SuspendLayout()
        LayoutUpdate.SuspendLayout()
        LayoutUpdateParts.SuspendLayout()
        LayoutSize.SuspendLayout()
        Panel_label.SuspendLayout()
        Panel_size.SuspendLayout()
        Panel_Scroll.SuspendLayout()
        Panel_UseMaxSize.SuspendLayout()
        TypeLayout.SuspendLayout()
        Dimensionslayout.SuspendLayout()
        bp1panel.SuspendLayout()
        CType(BreakPoint1_Count, ComponentModel.ISupportInitialize).BeginInit()
        bp2panel.SuspendLayout()
        CType(BreakPoint2_Count, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox3.SuspendLayout()
        TableLayoutPanel4.SuspendLayout()
        ListaLayout.SuspendLayout()
        Ricercatostrip.SuspendLayout()
        GridPanel.SuspendLayout()
        CType(CurrentTableGrid, ComponentModel.ISupportInitialize).BeginInit()
        PanelModifiche.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        LayOutErrori.SuspendLayout()
        CType(MyObjectsNavigator, ComponentModel.ISupportInitialize).BeginInit()
        MyObjectsNavigator.SuspendLayout()
        CType(MainSlipContainer, ComponentModel.ISupportInitialize).BeginInit()
        MainSlipContainer.Panel1.SuspendLayout()
        MainSlipContainer.Panel2.SuspendLayout()
        MainSlipContainer.SuspendLayout()
        TableLayoutPanel1.SuspendLayout()
        MainTableLayout.SuspendLayout()
        SuspendLayout()
        ' 
        ' NameSearchGroupBox
        ' 
        NameSearchGroupBox.BackColor = Drawing.Color.White
        NameSearchGroupBox.Controls.Add(LayoutListe)
        NameSearchGroupBox.Controls.Add(Label5)
        NameSearchGroupBox.Dock = DockStyle.Fill
        NameSearchGroupBox.Location = New Drawing.Point(0, 0)
        NameSearchGroupBox.Name = "NameSearchGroupBox"
        NameSearchGroupBox.Padding = New Padding(3, 10, 3, 3)
        NameSearchGroupBox.Size = New Drawing.Size(491, 653)
        NameSearchGroupBox.TabIndex = 0
        NameSearchGroupBox.TabStop = False
        NameSearchGroupBox.Tag = "TXT1"
        NameSearchGroupBox.Text = "name search"
        NameSearchGroupBox.Visible = False
        ' 
        ' LayoutListe
        ' 
        LayoutListe.BackColor = Drawing.Color.White
        LayoutListe.ColumnCount = 1
        LayoutListe.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        LayoutListe.Controls.Add(ListsTabControl, 0, 1)
        LayoutListe.Controls.Add(LayoutSearchAndName, 0, 0)
        LayoutListe.Dock = DockStyle.Fill
        LayoutListe.Location = New Drawing.Point(3, 23)
        LayoutListe.Name = "LayoutListe"
        LayoutListe.RowCount = 2
        LayoutListe.RowStyles.Add(New RowStyle(SizeType.Absolute, 274.0F))
        LayoutListe.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayoutListe.Size = New Drawing.Size(485, 627)
        LayoutListe.TabIndex = 0
        ' 
        ' ListsTabControl
        ' 
        ListsTabControl.Controls.Add(TabPage1)
        ListsTabControl.Controls.Add(TabPage2)
        ListsTabControl.Dock = DockStyle.Fill
        ListsTabControl.Location = New Drawing.Point(0, 274)
        ListsTabControl.Margin = New Padding(0)
        ListsTabControl.Name = "ListsTabControl"
        ListsTabControl.SelectedIndex = 0
        ListsTabControl.Size = New Drawing.Size(485, 353)
        ListsTabControl.TabIndex = 8
        ' 
        ' TabPage1
        ' 
        TabPage1.Location = New Drawing.Point(4, 22)
        TabPage1.Name = "TabPage1"
        TabPage1.Size = New Drawing.Size(477, 327)
        TabPage1.TabIndex = 0
        TabPage1.Text = "TabPage1"
        TabPage1.UseVisualStyleBackColor = True
        ' 
        ' TabPage2
        ' 
        TabPage2.Location = New Drawing.Point(4, 22)
        TabPage2.Name = "TabPage2"
        TabPage2.Size = New Drawing.Size(477, 327)
        TabPage2.TabIndex = 1
        TabPage2.Text = "TabPage2"
        TabPage2.UseVisualStyleBackColor = True
        ' 
        ' LayoutSearchAndName
        ' 
        LayoutSearchAndName.ColumnCount = 1
        LayoutSearchAndName.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        LayoutSearchAndName.Controls.Add(LayoutSearch, 0, 0)
        LayoutSearchAndName.Controls.Add(GroupBox1, 0, 1)
        LayoutSearchAndName.Dock = DockStyle.Fill
        LayoutSearchAndName.Location = New Drawing.Point(0, 0)
        LayoutSearchAndName.Margin = New Padding(0)
        LayoutSearchAndName.Name = "LayoutSearchAndName"
        LayoutSearchAndName.RowCount = 2
        LayoutSearchAndName.RowStyles.Add(New RowStyle(SizeType.Absolute, 70.0F))
        LayoutSearchAndName.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayoutSearchAndName.Size = New Drawing.Size(485, 274)
        LayoutSearchAndName.TabIndex = 9
        ' 
        ' LayoutSearch
        ' 
        LayoutSearch.BackColor = Drawing.Color.Transparent
        LayoutSearch.ColumnCount = 2
        LayoutSearch.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 67.0F))
        LayoutSearch.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.0F))
        LayoutSearch.Controls.Add(SearchModeGroupBox, 0, 0)
        LayoutSearch.Controls.Add(GroupBox2, 1, 0)
        LayoutSearch.Dock = DockStyle.Fill
        LayoutSearch.Location = New Drawing.Point(0, 0)
        LayoutSearch.Margin = New Padding(0)
        LayoutSearch.Name = "LayoutSearch"
        LayoutSearch.RowCount = 1
        LayoutSearch.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayoutSearch.Size = New Drawing.Size(485, 70)
        LayoutSearch.TabIndex = 6
        ' 
        ' SearchModeGroupBox
        ' 
        SearchModeGroupBox.BackColor = Drawing.Color.Transparent
        SearchModeGroupBox.Controls.Add(LayoutSearchMode)
        SearchModeGroupBox.Dock = DockStyle.Fill
        SearchModeGroupBox.Location = New Drawing.Point(0, 5)
        SearchModeGroupBox.Margin = New Padding(0, 5, 2, 0)
        SearchModeGroupBox.Name = "SearchModeGroupBox"
        SearchModeGroupBox.Size = New Drawing.Size(322, 65)
        SearchModeGroupBox.TabIndex = 6
        SearchModeGroupBox.TabStop = False
        SearchModeGroupBox.Tag = "SEARCHMODEGROUP"
        SearchModeGroupBox.Text = "Search mode"
        ' 
        ' LayoutSearchMode
        ' 
        LayoutSearchMode.ColumnCount = 2
        LayoutSearchMode.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        LayoutSearchMode.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        LayoutSearchMode.Controls.Add(SearchModePrefix, 0, 0)
        LayoutSearchMode.Controls.Add(SearchModeRegExp, 1, 0)
        LayoutSearchMode.Dock = DockStyle.Fill
        LayoutSearchMode.Location = New Drawing.Point(3, 16)
        LayoutSearchMode.Margin = New Padding(0, 5, 0, 0)
        LayoutSearchMode.Name = "LayoutSearchMode"
        LayoutSearchMode.RowCount = 1
        LayoutSearchMode.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayoutSearchMode.Size = New Drawing.Size(316, 46)
        LayoutSearchMode.TabIndex = 0
        ' 
        ' SearchModePrefix
        ' 
        SearchModePrefix.AutoSize = True
        SearchModePrefix.Checked = True
        SearchModePrefix.Dock = DockStyle.Fill
        SearchModePrefix.Location = New Drawing.Point(0, 5)
        SearchModePrefix.Margin = New Padding(0, 5, 0, 0)
        SearchModePrefix.Name = "SearchModePrefix"
        SearchModePrefix.Size = New Drawing.Size(158, 41)
        SearchModePrefix.TabIndex = 1
        SearchModePrefix.TabStop = True
        SearchModePrefix.Tag = "SEARCHMODEPREFIX"
        SearchModePrefix.Text = "-"
        SearchModePrefix.UseVisualStyleBackColor = True
        ' 
        ' SearchModeRegExp
        ' 
        SearchModeRegExp.AutoSize = True
        SearchModeRegExp.Dock = DockStyle.Fill
        SearchModeRegExp.Location = New Drawing.Point(158, 5)
        SearchModeRegExp.Margin = New Padding(0, 5, 0, 0)
        SearchModeRegExp.Name = "SearchModeRegExp"
        SearchModeRegExp.Size = New Drawing.Size(158, 41)
        SearchModeRegExp.TabIndex = 0
        SearchModeRegExp.Tag = "SEARCHMODEREGEXP"
        SearchModeRegExp.Text = "-"
        SearchModeRegExp.UseVisualStyleBackColor = True
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(RealTimeSearch)
        GroupBox2.Dock = DockStyle.Fill
        GroupBox2.Location = New Drawing.Point(324, 5)
        GroupBox2.Margin = New Padding(0, 5, 2, 0)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Drawing.Size(159, 65)
        GroupBox2.TabIndex = 7
        GroupBox2.TabStop = False
        ' 
        ' RealTimeSearch
        ' 
        RealTimeSearch.Anchor = AnchorStyles.Left
        RealTimeSearch.AutoSize = True
        RealTimeSearch.CheckAlign = Drawing.ContentAlignment.BottomLeft
        RealTimeSearch.Location = New Drawing.Point(6, 32)
        RealTimeSearch.Margin = New Padding(3, 3, 3, 9)
        RealTimeSearch.Name = "RealTimeSearch"
        RealTimeSearch.Size = New Drawing.Size(37, 17)
        RealTimeSearch.TabIndex = 0
        RealTimeSearch.Tag = "CHECKBOXLABEL_REALTIMESEARCH"
        RealTimeSearch.Text = "rts"
        RealTimeSearch.TextAlign = Drawing.ContentAlignment.BottomLeft
        RealTimeSearch.UseVisualStyleBackColor = True
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(LayoutUpdate)
        GroupBox1.Dock = DockStyle.Fill
        GroupBox1.Location = New Drawing.Point(0, 70)
        GroupBox1.Margin = New Padding(0)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Drawing.Size(485, 204)
        GroupBox1.TabIndex = 7
        GroupBox1.TabStop = False
        ' 
        ' LayoutUpdate
        ' 
        LayoutUpdate.ColumnCount = 2
        LayoutUpdate.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        LayoutUpdate.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 104.0F))
        LayoutUpdate.Controls.Add(UpdateDatabase, 1, 0)
        LayoutUpdate.Controls.Add(LayoutUpdateParts, 0, 0)
        LayoutUpdate.Dock = DockStyle.Fill
        LayoutUpdate.Location = New Drawing.Point(3, 16)
        LayoutUpdate.Margin = New Padding(0)
        LayoutUpdate.Name = "LayoutUpdate"
        LayoutUpdate.RowCount = 1
        LayoutUpdate.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayoutUpdate.Size = New Drawing.Size(479, 185)
        LayoutUpdate.TabIndex = 7
        ' 
        ' UpdateDatabase
        ' 
        UpdateDatabase.Dock = DockStyle.Fill
        UpdateDatabase.Location = New Drawing.Point(376, 1)
        UpdateDatabase.Margin = New Padding(1)
        UpdateDatabase.Name = "UpdateDatabase"
        UpdateDatabase.Size = New Drawing.Size(102, 183)
        UpdateDatabase.TabIndex = 4
        UpdateDatabase.Tag = "CMD1"
        UpdateDatabase.Text = "update database"
        UpdateDatabase.UseVisualStyleBackColor = True
        ' 
        ' LayoutUpdateParts
        ' 
        LayoutUpdateParts.CellBorderStyle = TableLayoutPanelCellBorderStyle.[Single]
        LayoutUpdateParts.ColumnCount = 1
        LayoutUpdateParts.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        LayoutUpdateParts.Controls.Add(LayoutSize, 0, 1)
        LayoutUpdateParts.Controls.Add(Panel_UseMaxSize, 0, 0)
        LayoutUpdateParts.Controls.Add(NewName, 0, 4)
        LayoutUpdateParts.Controls.Add(TypeLayout, 0, 2)
        LayoutUpdateParts.Controls.Add(Dimensionslayout, 0, 3)
        LayoutUpdateParts.Dock = DockStyle.Fill
        LayoutUpdateParts.Location = New Drawing.Point(0, 0)
        LayoutUpdateParts.Margin = New Padding(0)
        LayoutUpdateParts.Name = "LayoutUpdateParts"
        LayoutUpdateParts.RowCount = 6
        LayoutUpdateParts.RowStyles.Add(New RowStyle(SizeType.Absolute, 35.0F))
        LayoutUpdateParts.RowStyles.Add(New RowStyle(SizeType.Absolute, 35.0F))
        LayoutUpdateParts.RowStyles.Add(New RowStyle(SizeType.Absolute, 35.0F))
        LayoutUpdateParts.RowStyles.Add(New RowStyle(SizeType.Absolute, 35.0F))
        LayoutUpdateParts.RowStyles.Add(New RowStyle(SizeType.Absolute, 35.0F))
        LayoutUpdateParts.RowStyles.Add(New RowStyle())
        LayoutUpdateParts.Size = New Drawing.Size(375, 185)
        LayoutUpdateParts.TabIndex = 2
        ' 
        ' LayoutSize
        ' 
        LayoutSize.CellBorderStyle = TableLayoutPanelCellBorderStyle.[Single]
        LayoutSize.ColumnCount = 3
        LayoutSize.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20.0F))
        LayoutSize.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0F))
        LayoutSize.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 65.0F))
        LayoutSize.Controls.Add(Panel_label, 0, 0)
        LayoutSize.Controls.Add(Panel_size, 1, 0)
        LayoutSize.Controls.Add(Panel_Scroll, 2, 0)
        LayoutSize.Dock = DockStyle.Fill
        LayoutSize.Location = New Drawing.Point(1, 37)
        LayoutSize.Margin = New Padding(0)
        LayoutSize.Name = "LayoutSize"
        LayoutSize.RowCount = 1
        LayoutSize.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayoutSize.Size = New Drawing.Size(373, 35)
        LayoutSize.TabIndex = 1
        ' 
        ' Panel_label
        ' 
        Panel_label.Controls.Add(Label_ByteCount)
        Panel_label.Dock = DockStyle.Fill
        Panel_label.Location = New Drawing.Point(1, 1)
        Panel_label.Margin = New Padding(0)
        Panel_label.Name = "Panel_label"
        Panel_label.Size = New Drawing.Size(73, 33)
        Panel_label.TabIndex = 0
        ' 
        ' Label_ByteCount
        ' 
        Label_ByteCount.Dock = DockStyle.Fill
        Label_ByteCount.Location = New Drawing.Point(0, 0)
        Label_ByteCount.Name = "Label_ByteCount"
        Label_ByteCount.Size = New Drawing.Size(73, 33)
        Label_ByteCount.TabIndex = 3
        Label_ByteCount.Tag = "BYTECOUNT"
        Label_ByteCount.Text = "bc"
        Label_ByteCount.TextAlign = Drawing.ContentAlignment.MiddleRight
        ' 
        ' Panel_size
        ' 
        Panel_size.Controls.Add(SizeLab)
        Panel_size.Dock = DockStyle.Fill
        Panel_size.Location = New Drawing.Point(75, 1)
        Panel_size.Margin = New Padding(0)
        Panel_size.Name = "Panel_size"
        Panel_size.Size = New Drawing.Size(55, 33)
        Panel_size.TabIndex = 1
        ' 
        ' SizeLab
        ' 
        SizeLab.Dock = DockStyle.Fill
        SizeLab.Location = New Drawing.Point(0, 0)
        SizeLab.Name = "SizeLab"
        SizeLab.Size = New Drawing.Size(55, 33)
        SizeLab.TabIndex = 2
        SizeLab.Text = "0"
        SizeLab.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' Panel_Scroll
        ' 
        Panel_Scroll.Controls.Add(ArrayPortionScrollbar)
        Panel_Scroll.Dock = DockStyle.Fill
        Panel_Scroll.Location = New Drawing.Point(131, 1)
        Panel_Scroll.Margin = New Padding(0)
        Panel_Scroll.Name = "Panel_Scroll"
        Panel_Scroll.Size = New Drawing.Size(241, 33)
        Panel_Scroll.TabIndex = 2
        ' 
        ' ArrayPortionScrollbar
        ' 
        ArrayPortionScrollbar.Dock = DockStyle.Fill
        ArrayPortionScrollbar.LargeChange = 1
        ArrayPortionScrollbar.Location = New Drawing.Point(0, 0)
        ArrayPortionScrollbar.Maximum = 1
        ArrayPortionScrollbar.Minimum = 1
        ArrayPortionScrollbar.Name = "ArrayPortionScrollbar"
        ArrayPortionScrollbar.RightToLeft = RightToLeft.No
        ArrayPortionScrollbar.Size = New Drawing.Size(241, 33)
        ArrayPortionScrollbar.TabIndex = 1
        ArrayPortionScrollbar.TabStop = True
        ArrayPortionScrollbar.Value = 1
        ' 
        ' Panel_UseMaxSize
        ' 
        Panel_UseMaxSize.Controls.Add(frmELFSymbolsCheck_UseMaxSize)
        Panel_UseMaxSize.Dock = DockStyle.Fill
        Panel_UseMaxSize.Location = New Drawing.Point(1, 1)
        Panel_UseMaxSize.Margin = New Padding(0)
        Panel_UseMaxSize.Name = "Panel_UseMaxSize"
        Panel_UseMaxSize.Size = New Drawing.Size(373, 35)
        Panel_UseMaxSize.TabIndex = 3
        ' 
        ' frmELFSymbolsCheck_UseMaxSize
        ' 
        frmELFSymbolsCheck_UseMaxSize.AutoSize = True
        frmELFSymbolsCheck_UseMaxSize.CheckAlign = Drawing.ContentAlignment.MiddleRight
        frmELFSymbolsCheck_UseMaxSize.Dock = DockStyle.Fill
        frmELFSymbolsCheck_UseMaxSize.Location = New Drawing.Point(0, 0)
        frmELFSymbolsCheck_UseMaxSize.Name = "frmELFSymbolsCheck_UseMaxSize"
        frmELFSymbolsCheck_UseMaxSize.Size = New Drawing.Size(373, 35)
        frmELFSymbolsCheck_UseMaxSize.TabIndex = 0
        frmELFSymbolsCheck_UseMaxSize.Tag = "CHECKBOXLABEL_USEMAXSIZE"
        frmELFSymbolsCheck_UseMaxSize.Text = "UMS"
        frmELFSymbolsCheck_UseMaxSize.TextAlign = Drawing.ContentAlignment.MiddleCenter
        frmELFSymbolsCheck_UseMaxSize.UseVisualStyleBackColor = True
        ' 
        ' NewName
        ' 
        NewName.BorderStyle = BorderStyle.FixedSingle
        NewName.Dock = DockStyle.Fill
        NewName.Location = New Drawing.Point(2, 146)
        NewName.Margin = New Padding(1)
        NewName.Name = "NewName"
        NewName.Size = New Drawing.Size(371, 20)
        NewName.TabIndex = 2
        ' 
        ' TypeLayout
        ' 
        TypeLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.[Single]
        TypeLayout.ColumnCount = 3
        TypeLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20.0F))
        TypeLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        TypeLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0F))
        TypeLayout.Controls.Add(EquiSpacedCheckBox, 2, 0)
        TypeLayout.Controls.Add(Label_Type, 0, 0)
        TypeLayout.Controls.Add(TYPES_LIST, 1, 0)
        TypeLayout.Dock = DockStyle.Fill
        TypeLayout.Location = New Drawing.Point(1, 73)
        TypeLayout.Margin = New Padding(0)
        TypeLayout.Name = "TypeLayout"
        TypeLayout.RowCount = 1
        TypeLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        TypeLayout.Size = New Drawing.Size(373, 35)
        TypeLayout.TabIndex = 6
        ' 
        ' EquiSpacedCheckBox
        ' 
        EquiSpacedCheckBox.CheckAlign = Drawing.ContentAlignment.MiddleRight
        EquiSpacedCheckBox.Dock = DockStyle.Fill
        EquiSpacedCheckBox.Location = New Drawing.Point(263, 4)
        EquiSpacedCheckBox.Name = "EquiSpacedCheckBox"
        EquiSpacedCheckBox.Size = New Drawing.Size(106, 27)
        EquiSpacedCheckBox.TabIndex = 10
        EquiSpacedCheckBox.Tag = "LABEL_C_EQUISPACED"
        EquiSpacedCheckBox.UseVisualStyleBackColor = True
        ' 
        ' Label_Type
        ' 
        Label_Type.Dock = DockStyle.Fill
        Label_Type.Location = New Drawing.Point(4, 1)
        Label_Type.Name = "Label_Type"
        Label_Type.Size = New Drawing.Size(67, 33)
        Label_Type.TabIndex = 1
        Label_Type.Tag = "LABEL_C_TYPE"
        Label_Type.Text = "TYPE"
        Label_Type.TextAlign = Drawing.ContentAlignment.MiddleRight
        ' 
        ' TYPES_LIST
        ' 
        TYPES_LIST.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        TYPES_LIST.DropDownStyle = ComboBoxStyle.DropDownList
        TYPES_LIST.FlatStyle = FlatStyle.Flat
        TYPES_LIST.FormattingEnabled = True
        TYPES_LIST.Location = New Drawing.Point(75, 7)
        TYPES_LIST.Margin = New Padding(0)
        TYPES_LIST.Name = "TYPES_LIST"
        TYPES_LIST.Size = New Drawing.Size(184, 21)
        TYPES_LIST.TabIndex = 4
        ' 
        ' Dimensionslayout
        ' 
        Dimensionslayout.ColumnCount = 15
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 5.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 26.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 26.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 13.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 26.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 13.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 26.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 13.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 26.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 26.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 17.0F))
        Dimensionslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 5.0F))
        Dimensionslayout.Controls.Add(Label1, 2, 0)
        Dimensionslayout.Controls.Add(BreakPoint2_CountPlusSign, 6, 0)
        Dimensionslayout.Controls.Add(SizeEqual, 8, 0)
        Dimensionslayout.Controls.Add(BreakPoint1_CountPlusSign, 4, 0)
        Dimensionslayout.Controls.Add(BreakPoint1_CountPlusValue, 5, 0)
        Dimensionslayout.Controls.Add(BreakPoint2_CountPlusValue, 7, 0)
        Dimensionslayout.Controls.Add(ValueCountResult, 9, 0)
        Dimensionslayout.Controls.Add(NByteSingleValueMultiplier, 11, 0)
        Dimensionslayout.Controls.Add(SuperEqual, 12, 0)
        Dimensionslayout.Controls.Add(SizeResult, 13, 0)
        Dimensionslayout.Controls.Add(bp1panel, 1, 0)
        Dimensionslayout.Controls.Add(bp2panel, 3, 0)
        Dimensionslayout.Controls.Add(Label2, 10, 0)
        Dimensionslayout.Dock = DockStyle.Fill
        Dimensionslayout.Location = New Drawing.Point(1, 109)
        Dimensionslayout.Margin = New Padding(0)
        Dimensionslayout.Name = "Dimensionslayout"
        Dimensionslayout.RowCount = 1
        Dimensionslayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dimensionslayout.Size = New Drawing.Size(373, 35)
        Dimensionslayout.TabIndex = 5
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Dock = DockStyle.Fill
        Label1.Font = New Drawing.Font("Microsoft Sans Serif", 12.0F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        Label1.Location = New Drawing.Point(45, 0)
        Label1.Margin = New Padding(3, 0, 0, 0)
        Label1.Name = "Label1"
        Label1.Size = New Drawing.Size(23, 35)
        Label1.TabIndex = 3
        Label1.Text = "*"
        Label1.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' BreakPoint2_CountPlusSign
        ' 
        BreakPoint2_CountPlusSign.AutoSize = True
        BreakPoint2_CountPlusSign.Dock = DockStyle.Fill
        BreakPoint2_CountPlusSign.Font = New Drawing.Font("Microsoft Sans Serif", 12.0F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        BreakPoint2_CountPlusSign.Location = New Drawing.Point(160, 0)
        BreakPoint2_CountPlusSign.Margin = New Padding(3, 0, 0, 0)
        BreakPoint2_CountPlusSign.Name = "BreakPoint2_CountPlusSign"
        BreakPoint2_CountPlusSign.Size = New Drawing.Size(23, 35)
        BreakPoint2_CountPlusSign.TabIndex = 2
        BreakPoint2_CountPlusSign.Text = "+"
        BreakPoint2_CountPlusSign.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' SizeEqual
        ' 
        SizeEqual.AutoSize = True
        SizeEqual.Dock = DockStyle.Fill
        SizeEqual.Font = New Drawing.Font("Microsoft Sans Serif", 12.0F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        SizeEqual.Location = New Drawing.Point(212, 0)
        SizeEqual.Margin = New Padding(3, 0, 0, 0)
        SizeEqual.Name = "SizeEqual"
        SizeEqual.Size = New Drawing.Size(23, 35)
        SizeEqual.TabIndex = 4
        SizeEqual.Text = "="
        SizeEqual.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' BreakPoint1_CountPlusSign
        ' 
        BreakPoint1_CountPlusSign.AutoSize = True
        BreakPoint1_CountPlusSign.Dock = DockStyle.Fill
        BreakPoint1_CountPlusSign.Font = New Drawing.Font("Microsoft Sans Serif", 12.0F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        BreakPoint1_CountPlusSign.Location = New Drawing.Point(108, 0)
        BreakPoint1_CountPlusSign.Margin = New Padding(3, 0, 0, 0)
        BreakPoint1_CountPlusSign.Name = "BreakPoint1_CountPlusSign"
        BreakPoint1_CountPlusSign.Size = New Drawing.Size(23, 35)
        BreakPoint1_CountPlusSign.TabIndex = 5
        BreakPoint1_CountPlusSign.Text = "+"
        BreakPoint1_CountPlusSign.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' BreakPoint1_CountPlusValue
        ' 
        BreakPoint1_CountPlusValue.BackColor = Drawing.Color.White
        BreakPoint1_CountPlusValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        BreakPoint1_CountPlusValue.Dock = DockStyle.Fill
        BreakPoint1_CountPlusValue.Location = New Drawing.Point(134, 3)
        BreakPoint1_CountPlusValue.Name = "BreakPoint1_CountPlusValue"
        BreakPoint1_CountPlusValue.Size = New Drawing.Size(20, 29)
        BreakPoint1_CountPlusValue.TabIndex = 6
        BreakPoint1_CountPlusValue.TextAlignment = Drawing.StringAlignment.Center
        ' 
        ' BreakPoint2_CountPlusValue
        ' 
        BreakPoint2_CountPlusValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        BreakPoint2_CountPlusValue.Dock = DockStyle.Fill
        BreakPoint2_CountPlusValue.Location = New Drawing.Point(186, 3)
        BreakPoint2_CountPlusValue.Name = "BreakPoint2_CountPlusValue"
        BreakPoint2_CountPlusValue.Size = New Drawing.Size(20, 29)
        BreakPoint2_CountPlusValue.TabIndex = 7
        BreakPoint2_CountPlusValue.TextAlignment = Drawing.StringAlignment.Center
        ' 
        ' ValueCountResult
        ' 
        ValueCountResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        ValueCountResult.Dock = DockStyle.Fill
        ValueCountResult.Location = New Drawing.Point(238, 3)
        ValueCountResult.Name = "ValueCountResult"
        ValueCountResult.Size = New Drawing.Size(20, 29)
        ValueCountResult.TabIndex = 8
        ValueCountResult.TextAlignment = Drawing.StringAlignment.Center
        ' 
        ' NByteSingleValueMultiplier
        ' 
        NByteSingleValueMultiplier.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        NByteSingleValueMultiplier.Dock = DockStyle.Fill
        NByteSingleValueMultiplier.Location = New Drawing.Point(290, 3)
        NByteSingleValueMultiplier.Name = "NByteSingleValueMultiplier"
        NByteSingleValueMultiplier.Size = New Drawing.Size(10, 29)
        NByteSingleValueMultiplier.TabIndex = 10
        NByteSingleValueMultiplier.TextAlignment = Drawing.StringAlignment.Center
        ' 
        ' SuperEqual
        ' 
        SuperEqual.Dock = DockStyle.Fill
        SuperEqual.Font = New Drawing.Font("Microsoft Sans Serif", 12.0F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        SuperEqual.Location = New Drawing.Point(306, 0)
        SuperEqual.Margin = New Padding(3, 0, 0, 0)
        SuperEqual.Name = "SuperEqual"
        SuperEqual.Size = New Drawing.Size(23, 35)
        SuperEqual.TabIndex = 11
        SuperEqual.Text = "="
        SuperEqual.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' SizeResult
        ' 
        SizeResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        SizeResult.Dock = DockStyle.Fill
        SizeResult.Location = New Drawing.Point(332, 3)
        SizeResult.Name = "SizeResult"
        SizeResult.Size = New Drawing.Size(29, 29)
        SizeResult.TabIndex = 12
        SizeResult.TextAlignment = Drawing.StringAlignment.Center
        ' 
        ' bp1panel
        ' 
        bp1panel.Controls.Add(BreakPoint1_Count)
        bp1panel.Dock = DockStyle.Fill
        bp1panel.Location = New Drawing.Point(5, 0)
        bp1panel.Margin = New Padding(0)
        bp1panel.Name = "bp1panel"
        bp1panel.Size = New Drawing.Size(37, 35)
        bp1panel.TabIndex = 13
        ' 
        ' BreakPoint1_Count
        ' 
        BreakPoint1_Count.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        BreakPoint1_Count.BackgroundStyle.Class = "DateTimeInputBackground"
        BreakPoint1_Count.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        BreakPoint1_Count.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        BreakPoint1_Count.Location = New Drawing.Point(1, 5)
        BreakPoint1_Count.Margin = New Padding(0)
        BreakPoint1_Count.MinValue = 1
        BreakPoint1_Count.Name = "BreakPoint1_Count"
        BreakPoint1_Count.ShowUpDown = True
        BreakPoint1_Count.Size = New Drawing.Size(39, 20)
        BreakPoint1_Count.TabIndex = 0
        BreakPoint1_Count.Value = 1
        ' 
        ' bp2panel
        ' 
        bp2panel.Controls.Add(BreakPoint2_Count)
        bp2panel.Dock = DockStyle.Fill
        bp2panel.Location = New Drawing.Point(68, 0)
        bp2panel.Margin = New Padding(0)
        bp2panel.Name = "bp2panel"
        bp2panel.Size = New Drawing.Size(37, 35)
        bp2panel.TabIndex = 14
        ' 
        ' BreakPoint2_Count
        ' 
        BreakPoint2_Count.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        BreakPoint2_Count.BackgroundStyle.Class = "DateTimeInputBackground"
        BreakPoint2_Count.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        BreakPoint2_Count.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        BreakPoint2_Count.Location = New Drawing.Point(0, 5)
        BreakPoint2_Count.Margin = New Padding(0)
        BreakPoint2_Count.MinValue = 1
        BreakPoint2_Count.Name = "BreakPoint2_Count"
        BreakPoint2_Count.ShowUpDown = True
        BreakPoint2_Count.Size = New Drawing.Size(37, 20)
        BreakPoint2_Count.TabIndex = 1
        BreakPoint2_Count.Value = 1
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Dock = DockStyle.Fill
        Label2.Font = New Drawing.Font("Microsoft Sans Serif", 12.0F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        Label2.Location = New Drawing.Point(264, 0)
        Label2.Margin = New Padding(3, 0, 0, 0)
        Label2.Name = "Label2"
        Label2.Size = New Drawing.Size(23, 35)
        Label2.TabIndex = 15
        Label2.Text = "*"
        Label2.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' Label5
        ' 
        Label5.Location = New Drawing.Point(171, 1)
        Label5.Name = "Label5"
        Label5.Size = New Drawing.Size(68, 15)
        Label5.TabIndex = 3
        Label5.Tag = "TXT21"
        Label5.Text = "New name"
        Label5.Visible = False
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(TableLayoutPanel4)
        GroupBox3.Dock = DockStyle.Fill
        GroupBox3.Location = New Drawing.Point(0, 0)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Padding = New Padding(3, 10, 3, 3)
        GroupBox3.Size = New Drawing.Size(402, 653)
        GroupBox3.TabIndex = 0
        GroupBox3.TabStop = False
        GroupBox3.Tag = "TXT0"
        GroupBox3.Text = "current dtb"
        ' 
        ' TableLayoutPanel4
        ' 
        TableLayoutPanel4.ColumnCount = 1
        TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        TableLayoutPanel4.Controls.Add(ListaLayout, 0, 1)
        TableLayoutPanel4.Controls.Add(PanelModifiche, 0, 2)
        TableLayoutPanel4.Controls.Add(MyObjectsNavigator, 0, 0)
        TableLayoutPanel4.Dock = DockStyle.Fill
        TableLayoutPanel4.Location = New Drawing.Point(3, 23)
        TableLayoutPanel4.Name = "TableLayoutPanel4"
        TableLayoutPanel4.RowCount = 3
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Absolute, 45.0F))
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        TableLayoutPanel4.RowStyles.Add(New RowStyle(SizeType.Absolute, 180.0F))
        TableLayoutPanel4.Size = New Drawing.Size(396, 627)
        TableLayoutPanel4.TabIndex = 0
        ' 
        ' ListaLayout
        ' 
        ListaLayout.ColumnCount = 1
        ListaLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ListaLayout.Controls.Add(Ricercatostrip, 0, 0)
        ListaLayout.Controls.Add(GridPanel, 0, 1)
        ListaLayout.Dock = DockStyle.Fill
        ListaLayout.Location = New Drawing.Point(0, 45)
        ListaLayout.Margin = New Padding(0)
        ListaLayout.Name = "ListaLayout"
        ListaLayout.RowCount = 2
        ListaLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 35.0F))
        ListaLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ListaLayout.Size = New Drawing.Size(396, 402)
        ListaLayout.TabIndex = 2
        ' 
        ' Ricercatostrip
        ' 
        Ricercatostrip.GripStyle = ToolStripGripStyle.Hidden
        Ricercatostrip.ImageScalingSize = New Drawing.Size(24, 24)
        Ricercatostrip.Items.AddRange(New ToolStripItem() {RicercatoIcon, RICERCATO})
        Ricercatostrip.Location = New Drawing.Point(0, 0)
        Ricercatostrip.Name = "Ricercatostrip"
        Ricercatostrip.Size = New Drawing.Size(396, 25)
        Ricercatostrip.TabIndex = 0
        Ricercatostrip.Text = "ToolStrip1"
        ' 
        ' RicercatoIcon
        ' 
        RicercatoIcon.DisplayStyle = ToolStripItemDisplayStyle.Image
        RicercatoIcon.Image = My.Resources.Resources.find_1196_16
        RicercatoIcon.ImageScaling = ToolStripItemImageScaling.None
        RicercatoIcon.Name = "RicercatoIcon"
        RicercatoIcon.Size = New Drawing.Size(16, 22)
        ' 
        ' RICERCATO
        ' 
        RICERCATO.Font = New Drawing.Font("Segoe UI", 9.0F)
        RICERCATO.Name = "RICERCATO"
        RICERCATO.Size = New Drawing.Size(200, 25)
        ' 
        ' GridPanel
        ' 
        GridPanel.Controls.Add(UpdateProgressBar)
        GridPanel.Controls.Add(CurrentTableGrid)
        GridPanel.Dock = DockStyle.Fill
        GridPanel.Location = New Drawing.Point(0, 35)
        GridPanel.Margin = New Padding(0)
        GridPanel.Name = "GridPanel"
        GridPanel.Size = New Drawing.Size(396, 367)
        GridPanel.TabIndex = 1
        ' 
        ' UpdateProgressBar
        ' 
        UpdateProgressBar.Dock = DockStyle.Bottom
        UpdateProgressBar.Location = New Drawing.Point(0, 346)
        UpdateProgressBar.Name = "UpdateProgressBar"
        UpdateProgressBar.Size = New Drawing.Size(396, 21)
        UpdateProgressBar.TabIndex = 2
        UpdateProgressBar.Visible = False
        ' 
        ' CurrentTableGrid
        ' 
        CurrentTableGrid.AllowUserToAddRows = False
        CurrentTableGrid.AllowUserToDeleteRows = False
        CurrentTableGrid.AllowUserToResizeRows = False
        CurrentTableGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
        CurrentTableGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        CurrentTableGrid.Dock = DockStyle.Fill
        CurrentTableGrid.Location = New Drawing.Point(0, 0)
        CurrentTableGrid.Name = "CurrentTableGrid"
        CurrentTableGrid.ReadOnly = True
        CurrentTableGrid.RowHeadersVisible = False
        CurrentTableGrid.RowHeadersWidth = 62
        CurrentTableGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        CurrentTableGrid.RowTemplate.Height = 17
        CurrentTableGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        CurrentTableGrid.Size = New Drawing.Size(396, 367)
        CurrentTableGrid.StandardTab = True
        CurrentTableGrid.TabIndex = 1
        ' 
        ' PanelModifiche
        ' 
        PanelModifiche.Controls.Add(TableLayoutPanel2)
        PanelModifiche.Controls.Add(LayOutErrori)
        PanelModifiche.Dock = DockStyle.Fill
        PanelModifiche.Location = New Drawing.Point(0, 447)
        PanelModifiche.Margin = New Padding(0)
        PanelModifiche.Name = "PanelModifiche"
        PanelModifiche.Size = New Drawing.Size(396, 180)
        PanelModifiche.TabIndex = 1
        ' 
        ' TableLayoutPanel2
        ' 
        TableLayoutPanel2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TableLayoutPanel2.ColumnCount = 1
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        TableLayoutPanel2.Controls.Add(Aggiungi, 0, 0)
        TableLayoutPanel2.Controls.Add(aggiungi_selezione_variabili_elf, 0, 1)
        TableLayoutPanel2.Controls.Add(EliminaErrori, 0, 3)
        TableLayoutPanel2.Controls.Add(EliminaSelezionati, 0, 2)
        TableLayoutPanel2.Location = New Drawing.Point(0, 34)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel2.RowCount = 4
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0F))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0F))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0F))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0F))
        TableLayoutPanel2.Size = New Drawing.Size(396, 143)
        TableLayoutPanel2.TabIndex = 10
        ' 
        ' Aggiungi
        ' 
        Aggiungi.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Aggiungi.Location = New Drawing.Point(1, 1)
        Aggiungi.Margin = New Padding(1)
        Aggiungi.Name = "Aggiungi"
        Aggiungi.Size = New Drawing.Size(394, 33)
        Aggiungi.TabIndex = 3
        Aggiungi.Tag = "CMD3"
        Aggiungi.Text = "aggiungi 1 variabile nuova"
        Aggiungi.UseVisualStyleBackColor = True
        ' 
        ' aggiungi_selezione_variabili_elf
        ' 
        aggiungi_selezione_variabili_elf.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        aggiungi_selezione_variabili_elf.Location = New Drawing.Point(1, 36)
        aggiungi_selezione_variabili_elf.Margin = New Padding(1)
        aggiungi_selezione_variabili_elf.Name = "aggiungi_selezione_variabili_elf"
        aggiungi_selezione_variabili_elf.Size = New Drawing.Size(394, 33)
        aggiungi_selezione_variabili_elf.TabIndex = 4
        aggiungi_selezione_variabili_elf.Tag = "CMD7"
        aggiungi_selezione_variabili_elf.Text = "aggiungi selezione multipla"
        aggiungi_selezione_variabili_elf.UseVisualStyleBackColor = True
        ' 
        ' EliminaErrori
        ' 
        EliminaErrori.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        EliminaErrori.Location = New Drawing.Point(1, 109)
        EliminaErrori.Margin = New Padding(1)
        EliminaErrori.Name = "EliminaErrori"
        EliminaErrori.Size = New Drawing.Size(394, 33)
        EliminaErrori.TabIndex = 6
        EliminaErrori.Tag = "CMD5"
        EliminaErrori.Text = "elimina errori"
        EliminaErrori.UseVisualStyleBackColor = True
        ' 
        ' EliminaSelezionati
        ' 
        EliminaSelezionati.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        EliminaSelezionati.Location = New Drawing.Point(1, 71)
        EliminaSelezionati.Margin = New Padding(1)
        EliminaSelezionati.Name = "EliminaSelezionati"
        EliminaSelezionati.Size = New Drawing.Size(394, 33)
        EliminaSelezionati.TabIndex = 5
        EliminaSelezionati.Tag = "CMD4"
        EliminaSelezionati.Text = "elimina selezionati"
        EliminaSelezionati.UseVisualStyleBackColor = True
        ' 
        ' LayOutErrori
        ' 
        LayOutErrori.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        LayOutErrori.ColumnCount = 5
        LayOutErrori.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70.0F))
        LayOutErrori.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50.0F))
        LayOutErrori.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 15.0F))
        LayOutErrori.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50.0F))
        LayOutErrori.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        LayOutErrori.Controls.Add(Label4, 0, 0)
        LayOutErrori.Controls.Add(LabelErroreCorrente, 0, 0)
        LayOutErrori.Controls.Add(LabelTitoloErrori, 0, 0)
        LayOutErrori.Controls.Add(LabelErroriTot, 3, 0)
        LayOutErrori.Controls.Add(BarErrori, 4, 0)
        LayOutErrori.Location = New Drawing.Point(3, 3)
        LayOutErrori.Name = "LayOutErrori"
        LayOutErrori.RowCount = 1
        LayOutErrori.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        LayOutErrori.Size = New Drawing.Size(390, 25)
        LayOutErrori.TabIndex = 9
        ' 
        ' Label4
        ' 
        Label4.Dock = DockStyle.Fill
        Label4.Location = New Drawing.Point(123, 0)
        Label4.Name = "Label4"
        Label4.Size = New Drawing.Size(9, 25)
        Label4.TabIndex = 11
        Label4.Text = "/"
        Label4.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' 
        ' LabelErroreCorrente
        ' 
        LabelErroreCorrente.Dock = DockStyle.Fill
        LabelErroreCorrente.Location = New Drawing.Point(73, 0)
        LabelErroreCorrente.Name = "LabelErroreCorrente"
        LabelErroreCorrente.Size = New Drawing.Size(44, 25)
        LabelErroreCorrente.TabIndex = 10
        LabelErroreCorrente.TextAlign = Drawing.ContentAlignment.MiddleRight
        ' 
        ' LabelTitoloErrori
        ' 
        LabelTitoloErrori.Dock = DockStyle.Fill
        LabelTitoloErrori.Location = New Drawing.Point(3, 0)
        LabelTitoloErrori.Name = "LabelTitoloErrori"
        LabelTitoloErrori.Size = New Drawing.Size(64, 25)
        LabelTitoloErrori.TabIndex = 9
        LabelTitoloErrori.Tag = "TXT2"
        LabelTitoloErrori.TextAlign = Drawing.ContentAlignment.MiddleRight
        ' 
        ' LabelErroriTot
        ' 
        LabelErroriTot.Dock = DockStyle.Fill
        LabelErroriTot.Location = New Drawing.Point(138, 0)
        LabelErroriTot.Name = "LabelErroriTot"
        LabelErroriTot.Size = New Drawing.Size(44, 25)
        LabelErroriTot.TabIndex = 8
        LabelErroriTot.TextAlign = Drawing.ContentAlignment.MiddleLeft
        ' 
        ' BarErrori
        ' 
        BarErrori.Dock = DockStyle.Fill
        BarErrori.Enabled = False
        BarErrori.LargeChange = 1
        BarErrori.Location = New Drawing.Point(188, 0)
        BarErrori.Margin = New Padding(3, 0, 3, 0)
        BarErrori.Maximum = 1
        BarErrori.Minimum = 1
        BarErrori.Name = "BarErrori"
        BarErrori.RightToLeft = RightToLeft.No
        BarErrori.Size = New Drawing.Size(199, 25)
        BarErrori.TabIndex = 7
        BarErrori.TabStop = True
        BarErrori.Value = 1
        ' 
        ' MyObjectsNavigator
        ' 
        MyObjectsNavigator.AddNewItem = Nothing
        MyObjectsNavigator.CountItem = BindingNavigatorCountItem
        MyObjectsNavigator.DeleteItem = Nothing
        MyObjectsNavigator.Dock = DockStyle.Bottom
        MyObjectsNavigator.GripStyle = ToolStripGripStyle.Hidden
        MyObjectsNavigator.ImageScalingSize = New Drawing.Size(24, 24)
        MyObjectsNavigator.Items.AddRange(New ToolStripItem() {BindingNavigatorMoveFirstItem, BindingNavigatorMovePreviousItem, BindingNavigatorSeparator, Navigator_text, BindingNavigatorCountItem, BindingNavigatorSeparator1, BindingNavigatorMoveNextItem, BindingNavigatorMoveLastItem, BindingNavigatorSeparator2, BindingNavigatorAddNewItem, BindingNavigatorDeleteItem})
        MyObjectsNavigator.Location = New Drawing.Point(0, 20)
        MyObjectsNavigator.MoveFirstItem = BindingNavigatorMoveFirstItem
        MyObjectsNavigator.MoveLastItem = BindingNavigatorMoveLastItem
        MyObjectsNavigator.MoveNextItem = BindingNavigatorMoveNextItem
        MyObjectsNavigator.MovePreviousItem = BindingNavigatorMovePreviousItem
        MyObjectsNavigator.Name = "MyObjectsNavigator"
        MyObjectsNavigator.PositionItem = Navigator_text
        MyObjectsNavigator.Size = New Drawing.Size(396, 25)
        MyObjectsNavigator.TabIndex = 0
        MyObjectsNavigator.Text = "BindingNavigator1"
        ' 
        ' BindingNavigatorCountItem
        ' 
        BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        BindingNavigatorCountItem.Size = New Drawing.Size(35, 22)
        BindingNavigatorCountItem.Text = "of {0}"
        BindingNavigatorCountItem.ToolTipText = "Total number of items"
        ' 
        ' BindingNavigatorMoveFirstItem
        ' 
        BindingNavigatorMoveFirstItem.DisplayStyle = ToolStripItemDisplayStyle.Image
        BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), Drawing.Image)
        BindingNavigatorMoveFirstItem.ImageScaling = ToolStripItemImageScaling.None
        BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        BindingNavigatorMoveFirstItem.Size = New Drawing.Size(23, 22)
        BindingNavigatorMoveFirstItem.Text = "Move first"
        ' 
        ' BindingNavigatorMovePreviousItem
        ' 
        BindingNavigatorMovePreviousItem.DisplayStyle = ToolStripItemDisplayStyle.Image
        BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), Drawing.Image)
        BindingNavigatorMovePreviousItem.ImageScaling = ToolStripItemImageScaling.None
        BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        BindingNavigatorMovePreviousItem.Size = New Drawing.Size(23, 22)
        BindingNavigatorMovePreviousItem.Text = "Move previous"
        ' 
        ' BindingNavigatorSeparator
        ' 
        BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        BindingNavigatorSeparator.Size = New Drawing.Size(6, 25)
        ' 
        ' Navigator_text
        ' 
        Navigator_text.AccessibleName = "Position"
        Navigator_text.AutoSize = False
        Navigator_text.Font = New Drawing.Font("Segoe UI", 9.0F)
        Navigator_text.Name = "Navigator_text"
        Navigator_text.Size = New Drawing.Size(50, 23)
        Navigator_text.Text = "0"
        Navigator_text.ToolTipText = "Current position"
        ' 
        ' BindingNavigatorSeparator1
        ' 
        BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        BindingNavigatorSeparator1.Size = New Drawing.Size(6, 25)
        ' 
        ' BindingNavigatorMoveNextItem
        ' 
        BindingNavigatorMoveNextItem.DisplayStyle = ToolStripItemDisplayStyle.Image
        BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), Drawing.Image)
        BindingNavigatorMoveNextItem.ImageScaling = ToolStripItemImageScaling.None
        BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        BindingNavigatorMoveNextItem.Size = New Drawing.Size(23, 22)
        BindingNavigatorMoveNextItem.Text = "Move next"
        ' 
        ' BindingNavigatorMoveLastItem
        ' 
        BindingNavigatorMoveLastItem.DisplayStyle = ToolStripItemDisplayStyle.Image
        BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), Drawing.Image)
        BindingNavigatorMoveLastItem.ImageScaling = ToolStripItemImageScaling.None
        BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        BindingNavigatorMoveLastItem.Size = New Drawing.Size(23, 22)
        BindingNavigatorMoveLastItem.Text = "Move last"
        ' 
        ' BindingNavigatorSeparator2
        ' 
        BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        BindingNavigatorSeparator2.Size = New Drawing.Size(6, 25)
        ' 
        ' BindingNavigatorAddNewItem
        ' 
        BindingNavigatorAddNewItem.DisplayStyle = ToolStripItemDisplayStyle.Image
        BindingNavigatorAddNewItem.Image = CType(resources.GetObject("BindingNavigatorAddNewItem.Image"), Drawing.Image)
        BindingNavigatorAddNewItem.ImageScaling = ToolStripItemImageScaling.None
        BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        BindingNavigatorAddNewItem.Size = New Drawing.Size(23, 22)
        BindingNavigatorAddNewItem.Text = "Add new"
        BindingNavigatorAddNewItem.Visible = False
        ' 
        ' BindingNavigatorDeleteItem
        ' 
        BindingNavigatorDeleteItem.DisplayStyle = ToolStripItemDisplayStyle.Image
        BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), Drawing.Image)
        BindingNavigatorDeleteItem.ImageScaling = ToolStripItemImageScaling.None
        BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        BindingNavigatorDeleteItem.Size = New Drawing.Size(23, 22)
        BindingNavigatorDeleteItem.Text = "Delete"
        BindingNavigatorDeleteItem.Visible = False
        ' 
        ' MainSlipContainer
        ' 
        MainSlipContainer.Dock = DockStyle.Fill
        MainSlipContainer.Location = New Drawing.Point(3, 3)
        MainSlipContainer.Name = "MainSlipContainer"
        ' 
        ' MainSlipContainer.Panel1
        ' 
        MainSlipContainer.Panel1.Controls.Add(GroupBox3)
        MainSlipContainer.Panel1MinSize = 250
        ' 
        ' MainSlipContainer.Panel2
        ' 
        MainSlipContainer.Panel2.Controls.Add(NameSearchGroupBox)
        MainSlipContainer.Size = New Drawing.Size(897, 653)
        MainSlipContainer.SplitterDistance = 402
        MainSlipContainer.TabIndex = 1
        ' 
        ' ToolTip
        ' 
        GetToolTipComponent().AutomaticDelay = 100
        GetToolTipComponent().AutoPopDelay = 5000
        GetToolTipComponent().InitialDelay = 100
        GetToolTipComponent().ReshowDelay = 20
        GetToolTipComponent().ShowAlways = True
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.ColumnCount = 4
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40.0F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0F))
        TableLayoutPanel1.Controls.Add(TextBox1, 3, 0)
        TableLayoutPanel1.Location = New Drawing.Point(0, 0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 1
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0F))
        TableLayoutPanel1.Size = New Drawing.Size(200, 100)
        TableLayoutPanel1.TabIndex = 0
        ' 
        ' TextBox1
        ' 
        TextBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TextBox1.BackColor = Drawing.Color.White
        TextBox1.Location = New Drawing.Point(170, 0)
        TextBox1.Margin = New Padding(0)
        TextBox1.Name = "TextBox1"
        TextBox1.ReadOnly = True
        TextBox1.Size = New Drawing.Size(30, 20)
        TextBox1.TabIndex = 3
        TextBox1.Text = "0"
        ' 
        ' Label3
        ' 
        Label3.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Label3.BackColor = Drawing.Color.White
        Label3.Location = New Drawing.Point(3, 0)
        Label3.Name = "Label3"
        Label3.Size = New Drawing.Size(126, 14)
        Label3.TabIndex = 0
        Label3.Tag = "TXT22"
        Label3.Text = "max result count dddasd"
        Label3.TextAlign = Drawing.ContentAlignment.MiddleRight
        ' 
        ' MainTableLayout
        ' 
        MainTableLayout.ColumnCount = 1
        MainTableLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        MainTableLayout.Controls.Add(MainSlipContainer, 0, 0)
        MainTableLayout.Controls.Add(StatusStrip1, 0, 1)
        MainTableLayout.Dock = DockStyle.Fill
        MainTableLayout.Location = New Drawing.Point(0, 0)
        MainTableLayout.Name = "MainTableLayout"
        MainTableLayout.RowCount = 2
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0F))
        MainTableLayout.Size = New Drawing.Size(903, 683)
        MainTableLayout.TabIndex = 2
        ' 
        ' StatusStrip1
        ' 
        StatusStrip1.ImageScalingSize = New Drawing.Size(24, 24)
        StatusStrip1.Location = New Drawing.Point(0, 661)
        StatusStrip1.Name = "StatusStrip1"
        StatusStrip1.Size = New Drawing.Size(903, 22)
        StatusStrip1.TabIndex = 2
        StatusStrip1.Text = "StatusStrip1"
        ' 
        ' FrmELFSymbolsCheck
        ' 
        AutoScaleMode = AutoScaleMode.None
        BackColor = Drawing.Color.White
        ClientSize = New Drawing.Size(903, 683)
        Controls.Add(MainTableLayout)
        Font = New Drawing.Font("Microsoft Sans Serif", 8.25F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CByte(0))
        Icon = CType(resources.GetObject("$this.Icon"), Drawing.Icon)
        KeyPreview = True
        MinimumSize = New Drawing.Size(830, 722)
        Name = "FrmELFSymbolsCheck"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Selezione Da Lista Variabili"
        NameSearchGroupBox.ResumeLayout(False)
        LayoutListe.ResumeLayout(False)
        ListsTabControl.ResumeLayout(False)
        LayoutSearchAndName.ResumeLayout(False)
        LayoutSearch.ResumeLayout(False)
        SearchModeGroupBox.ResumeLayout(False)
        LayoutSearchMode.ResumeLayout(False)
        LayoutSearchMode.PerformLayout()
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        GroupBox1.ResumeLayout(False)
        LayoutUpdate.ResumeLayout(False)
        LayoutUpdateParts.ResumeLayout(False)
        LayoutUpdateParts.PerformLayout()
        LayoutSize.ResumeLayout(False)
        Panel_label.ResumeLayout(False)
        Panel_size.ResumeLayout(False)
        Panel_Scroll.ResumeLayout(False)
        Panel_UseMaxSize.ResumeLayout(False)
        Panel_UseMaxSize.PerformLayout()
        TypeLayout.ResumeLayout(False)
        Dimensionslayout.ResumeLayout(False)
        Dimensionslayout.PerformLayout()
        bp1panel.ResumeLayout(False)
        CType(BreakPoint1_Count, ComponentModel.ISupportInitialize).EndInit()
        bp2panel.ResumeLayout(False)
        CType(BreakPoint2_Count, ComponentModel.ISupportInitialize).EndInit()
        GroupBox3.ResumeLayout(False)
        TableLayoutPanel4.ResumeLayout(False)
        TableLayoutPanel4.PerformLayout()
        ListaLayout.ResumeLayout(False)
        ListaLayout.PerformLayout()
        Ricercatostrip.ResumeLayout(False)
        Ricercatostrip.PerformLayout()
        GridPanel.ResumeLayout(False)
        CType(CurrentTableGrid, ComponentModel.ISupportInitialize).EndInit()
        PanelModifiche.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        LayOutErrori.ResumeLayout(False)
        CType(MyObjectsNavigator, ComponentModel.ISupportInitialize).EndInit()
        MyObjectsNavigator.ResumeLayout(False)
        MyObjectsNavigator.PerformLayout()
        MainSlipContainer.Panel1.ResumeLayout(False)
        MainSlipContainer.Panel2.ResumeLayout(False)
        CType(MainSlipContainer, ComponentModel.ISupportInitialize).EndInit()
        MainSlipContainer.ResumeLayout(False)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        MainTableLayout.ResumeLayout(False)
        MainTableLayout.PerformLayout()
        ResumeLayout(False)
    End Sub

End Class
End Namespace
