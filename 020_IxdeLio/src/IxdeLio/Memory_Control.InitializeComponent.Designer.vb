Namespace IxdeLio
Partial Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        MainGroup = New GroupBox()
        MainLayout = New TableLayoutPanel()
        GridDetailsSplitter = New SplitContainer()
        LyoutGridProgrammazioni = New TableLayoutPanel()
        MemoryMapDataGrid = New DataGridView()
        TabControl_Main_Container = New DevComponents.DotNetBar.TabControl()
        TabControlPanel_Main = New DevComponents.DotNetBar.TabControlPanel()
        MainTab_OverallLayout = New TableLayoutPanel()
        MainTab_Main_GroupBox = New GroupBox()
        MainTab_Main_Panel = New Panel()
        Main_MainLayout = New TableLayoutPanel()
        MainTab_IDAndProgrammingTypeLayout = New TableLayoutPanel()
        IDLabel = New Label()
        ID_Extension = New TextBox()
        ToDeviceViaComboBox = New ComboBox()
        MainTab_CalibrationTypeAndAttributesLayout = New TableLayoutPanel()
        ModeComboBox = New ComboBox()
        EditableBox = New CheckBox()
        ModeLabel = New Label()
        ReadableByApplicationCheck = New CheckBox()
        BinaryBox = New CheckBox()
        DesLayout = New TableLayoutPanel()
        desclabel = New Label()
        MemoryItemDescription = New TextBox()
        ToDeviceViaBox = New TextBox()
        Tab_Main = New DevComponents.DotNetBar.TabItem(_components)
        TabControlPanel_MainCalibrationParameters = New DevComponents.DotNetBar.TabControlPanel()
        Main_CalibrationParametersLayout = New TableLayoutPanel()
        MainCalibrationParametersGroup = New GroupBox()
        TableLayoutPanel7 = New TableLayoutPanel()
        LearnEnable = New CheckBox()
        learnGB = New GroupBox()
        LearnDataGrid = New DataGridView()
        Tab_MainCalibrationParameters = New DevComponents.DotNetBar.TabItem(_components)
        TabControlPanel_CalibrationEdit = New DevComponents.DotNetBar.TabControlPanel()
        TabControlPanel_CalibrationEdit_Layout = New TableLayoutPanel()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox = New GroupBox()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout = New TableLayoutPanel()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi = New TableLayoutPanel()
        LabelSize = New Label()
        XAV_SizeBox = New TextBox()
        LabelStop = New Label()
        XA_AMMStopAddress = New TextBox()
        XA_AMMStartAddress = New TextBox()
        Label6 = New Label()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly = New TableLayoutPanel()
        page_layout = New TableLayoutPanel()
        XAV_PageSizeValue = New TextBox()
        Label10 = New Label()
        Pause_Layout = New TableLayoutPanel()
        ByteUpdateDelay = New TextBox()
        Label_calibrationpause = New Label()
        ReadOnlyBox = New CheckBox()
        Tab_CalibrationEditing = New DevComponents.DotNetBar.TabItem(_components)
        TabControlPanel_Flashing = New DevComponents.DotNetBar.TabControlPanel()
        TabControlPanel_Flashing_MainLayout = New TableLayoutPanel()
        TabControlPanel_Flashing_MainLayout_GroupBox = New GroupBox()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel = New Panel()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout = New TableLayoutPanel()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel = New Panel()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout = New TableLayoutPanel()
        NK_FlashCode_layout = New TableLayoutPanel()
        FlashCodeStart = New TextBox()
        FlashCodeSize = New TextBox()
        Label20 = New Label()
        Label21 = New Label()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout = New TableLayoutPanel()
        ApplicationFileNameLabel = New Label()
        BrowseExternalApplicationFile = New Button()
        ExternalApplicationFileName = New TextBox()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout = New TableLayoutPanel()
        ExternalApplicationPositiveReturnValues = New TextBox()
        Label29 = New Label()
        Label28 = New Label()
        ExternalApplicationParameters = New TextBox()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel = New Panel()
        AP_layout = New TableLayoutPanel()
        ResetLayout = New TableLayoutPanel()
        XA_ResetECUAddress = New TextBox()
        LabelReset = New Label()
        IndirizziTrasmissioneCalibrazione_layout = New TableLayoutPanel()
        FlashingAddressLayout = New TableLayoutPanel()
        Label19 = New Label()
        XAV_SizeBox_PermanentWrite = New TextBox()
        Label24 = New Label()
        XA_AMMStopAddress_PermanentWrite = New TextBox()
        XA_AMMStartAddress_PermanentWrite = New TextBox()
        Label26 = New Label()
        TableLayoutPanel9 = New TableLayoutPanel()
        TableLayoutPanel10 = New TableLayoutPanel()
        XAV_PageSizeValue_PermanentWrite = New TextBox()
        Label27 = New Label()
        TableLayoutPanel11 = New TableLayoutPanel()
        ByteUpdateDelay_PermanentWrite = New TextBox()
        ByteUpdateDelayLabel = New Label()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel = New Panel()
        OK_layout = New TableLayoutPanel()
        TableLayoutPanel1 = New TableLayoutPanel()
        Label25 = New Label()
        ManualOffOn = New CheckBox()
        AllowRetry = New CheckBox()
        mSecPauseAfterACK = New TextBox()
        OK_OPZlayout = New TableLayoutPanel()
        Label15 = New Label()
        Label16 = New Label()
        TogetherWith = New TextBox()
        MaxSize = New TextBox()
        TestIdDevice = New CheckBox()
        OK_sendaddresslayout = New TableLayoutPanel()
        SendStartAddressAndSizeAfterACK = New RadioButton()
        SendSizeAfterACK = New RadioButton()
        SendStartAddressAndSize = New RadioButton()
        OK_generaldata_layout = New TableLayoutPanel()
        Label5 = New Label()
        TimeOutToCheckSum = New TextBox()
        Label7 = New Label()
        PacketPacketuSecInterval = New TextBox()
        OK_POVlayout = New TableLayoutPanel()
        Label1 = New Label()
        Label12 = New Label()
        G1ScalingShutDownTime = New TextBox()
        O1ScalingShutDownTime = New TextBox()
        Label14 = New Label()
        XA_ShutDownTimeAddressBox = New TextBox()
        Label13 = New Label()
        Label8 = New Label()
        G2ScalingShutDownTime = New TextBox()
        Label9 = New Label()
        O2ScalingShutDownTime = New TextBox()
        MaxShutDownTime = New TextBox()
        OK_StartByteOrder_Layout = New TableLayoutPanel()
        XA_FlashStartAddress = New TextBox()
        Label22 = New Label()
        ByteOrderComboBox = New ComboBox()
        Tab_Flashing = New DevComponents.DotNetBar.TabItem(_components)
        TabControlPanel_SRecord = New DevComponents.DotNetBar.TabControlPanel()
        Main_SRecordLayout = New TableLayoutPanel()
        SRecord_GroupBox = New GroupBox()
        SRecordLayout = New TableLayoutPanel()
        SRecordStartAddress = New TextBox()
        SRecordMaxSize = New TextBox()
        Label2 = New Label()
        Label3 = New Label()
        Label4 = New Label()
        SRecordFill = New TextBox()
        AutomaticallyCreateS19CopyOfHdrCptFile = New CheckBox()
        Tab_SRecord = New DevComponents.DotNetBar.TabItem(_components)
        MemoryAreaMenu = New ToolStrip()
        AddMemoryArea = New ToolStripButton()
        DeleteMemoryArea = New ToolStripButton()
        DowloadParLayout = New TableLayoutPanel()
        Label18 = New Label()
        OutputMode = New TextBox()
        MaxDownloadBuffer = New TextBox()
        Label23 = New Label()
        Comparison = New CheckBox()
        TableLayoutPanel5 = New TableLayoutPanel()
        Label17 = New Label()
        TextBox1 = New TextBox()
        MainGroup.SuspendLayout()
        MainLayout.SuspendLayout()
        DirectCast(GridDetailsSplitter, ComponentModel.ISupportInitialize).BeginInit()
        GridDetailsSplitter.Panel1.SuspendLayout()
        GridDetailsSplitter.Panel2.SuspendLayout()
        GridDetailsSplitter.SuspendLayout()
        LyoutGridProgrammazioni.SuspendLayout()
        DirectCast(MemoryMapDataGrid, ComponentModel.ISupportInitialize).BeginInit()
        DirectCast(TabControl_Main_Container, ComponentModel.ISupportInitialize).BeginInit()
        TabControl_Main_Container.SuspendLayout()
        TabControlPanel_Main.SuspendLayout()
        MainTab_OverallLayout.SuspendLayout()
        MainTab_Main_GroupBox.SuspendLayout()
        MainTab_Main_Panel.SuspendLayout()
        Main_MainLayout.SuspendLayout()
        MainTab_IDAndProgrammingTypeLayout.SuspendLayout()
        MainTab_CalibrationTypeAndAttributesLayout.SuspendLayout()
        DesLayout.SuspendLayout()
        TabControlPanel_MainCalibrationParameters.SuspendLayout()
        Main_CalibrationParametersLayout.SuspendLayout()
        MainCalibrationParametersGroup.SuspendLayout()
        TableLayoutPanel7.SuspendLayout()
        learnGB.SuspendLayout()
        DirectCast(LearnDataGrid, ComponentModel.ISupportInitialize).BeginInit()
        TabControlPanel_CalibrationEdit.SuspendLayout()
        TabControlPanel_CalibrationEdit_Layout.SuspendLayout()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.SuspendLayout()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.SuspendLayout()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.SuspendLayout()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.SuspendLayout()
        page_layout.SuspendLayout()
        Pause_Layout.SuspendLayout()
        TabControlPanel_Flashing.SuspendLayout()
        TabControlPanel_Flashing_MainLayout.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.SuspendLayout()
        NK_FlashCode_layout.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.SuspendLayout()
        AP_layout.SuspendLayout()
        ResetLayout.SuspendLayout()
        IndirizziTrasmissioneCalibrazione_layout.SuspendLayout()
        FlashingAddressLayout.SuspendLayout()
        TableLayoutPanel9.SuspendLayout()
        TableLayoutPanel10.SuspendLayout()
        TableLayoutPanel11.SuspendLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.SuspendLayout()
        OK_layout.SuspendLayout()
        TableLayoutPanel1.SuspendLayout()
        OK_OPZlayout.SuspendLayout()
        OK_sendaddresslayout.SuspendLayout()
        OK_generaldata_layout.SuspendLayout()
        OK_POVlayout.SuspendLayout()
        OK_StartByteOrder_Layout.SuspendLayout()
        TabControlPanel_SRecord.SuspendLayout()
        Main_SRecordLayout.SuspendLayout()
        SRecord_GroupBox.SuspendLayout()
        SRecordLayout.SuspendLayout()
        MemoryAreaMenu.SuspendLayout()
        DowloadParLayout.SuspendLayout()
        TableLayoutPanel5.SuspendLayout()
        SuspendLayout()
        ' 
        ' MainGroup
        ' 
        MainGroup.BackColor = Color.Transparent
        MainGroup.Controls.Add(MainLayout)
        MainGroup.Dock = DockStyle.Fill
        MainGroup.Location = New Point(0, 0)
        MainGroup.Margin = New Padding(0)
        MainGroup.Name = "MainGroup"
        MainGroup.Padding = New Padding(0)
        MainGroup.Size = New Size(953, 729)
        MainGroup.TabIndex = 0
        MainGroup.TabStop = False
        ' 
        ' MainLayout
        ' 
        MainLayout.ColumnCount = 1
        MainLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        MainLayout.Controls.Add(GridDetailsSplitter, 0, 1)
        MainLayout.Controls.Add(MemoryAreaMenu, 0, 0)
        MainLayout.Dock = DockStyle.Fill
        MainLayout.Location = New Point(0, 19)
        MainLayout.Name = "MainLayout"
        MainLayout.RowCount = 2
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 35F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        MainLayout.Size = New Size(953, 710)
        MainLayout.TabIndex = 8
        ' 
        ' GridDetailsSplitter
        ' 
        GridDetailsSplitter.Dock = DockStyle.Fill
        GridDetailsSplitter.Location = New Point(3, 38)
        GridDetailsSplitter.Name = "GridDetailsSplitter"
        GridDetailsSplitter.Orientation = Orientation.Horizontal
        ' 
        ' GridDetailsSplitter.Panel1
        ' 
        GridDetailsSplitter.Panel1.Controls.Add(LyoutGridProgrammazioni)
        GridDetailsSplitter.Panel1MinSize = 100
        ' 
        ' GridDetailsSplitter.Panel2
        ' 
        GridDetailsSplitter.Panel2.Controls.Add(TabControl_Main_Container)
        GridDetailsSplitter.Size = New Size(947, 669)
        GridDetailsSplitter.SplitterDistance = 218
        GridDetailsSplitter.TabIndex = 7
        ' 
        ' LyoutGridProgrammazioni
        ' 
        LyoutGridProgrammazioni.ColumnCount = 1
        LyoutGridProgrammazioni.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        LyoutGridProgrammazioni.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        LyoutGridProgrammazioni.Controls.Add(MemoryMapDataGrid, 0, 0)
        LyoutGridProgrammazioni.Dock = DockStyle.Fill
        LyoutGridProgrammazioni.Location = New Point(0, 0)
        LyoutGridProgrammazioni.Name = "LyoutGridProgrammazioni"
        LyoutGridProgrammazioni.RowCount = 1
        LyoutGridProgrammazioni.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        LyoutGridProgrammazioni.Size = New Size(947, 218)
        LyoutGridProgrammazioni.TabIndex = 126
        ' 
        ' MemoryMapDataGrid
        ' 
        MemoryMapDataGrid.AllowUserToAddRows = False
        MemoryMapDataGrid.AllowUserToDeleteRows = False
        MemoryMapDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        MemoryMapDataGrid.BackgroundColor = Color.White
        MemoryMapDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        MemoryMapDataGrid.Dock = DockStyle.Fill
        MemoryMapDataGrid.Location = New Point(3, 3)
        MemoryMapDataGrid.MultiSelect = False
        MemoryMapDataGrid.Name = "MemoryMapDataGrid"
        MemoryMapDataGrid.ReadOnly = True
        MemoryMapDataGrid.RowHeadersWidth = 62
        MemoryMapDataGrid.RowTemplate.Height = 28
        MemoryMapDataGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        MemoryMapDataGrid.Size = New Size(941, 212)
        MemoryMapDataGrid.TabIndex = 0
        ' 
        ' TabControl_Main_Container
        ' 
        TabControl_Main_Container.BackColor = Color.Transparent
        TabControl_Main_Container.CanReorderTabs = True
        TabControl_Main_Container.Controls.Add(TabControlPanel_Main)
        TabControl_Main_Container.Controls.Add(TabControlPanel_MainCalibrationParameters)
        TabControl_Main_Container.Controls.Add(TabControlPanel_CalibrationEdit)
        TabControl_Main_Container.Controls.Add(TabControlPanel_Flashing)
        TabControl_Main_Container.Controls.Add(TabControlPanel_SRecord)
        TabControl_Main_Container.Dock = DockStyle.Fill
        TabControl_Main_Container.Location = New Point(0, 0)
        TabControl_Main_Container.Name = "TabControl_Main_Container"
        TabControl_Main_Container.SelectedTabFont = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold)
        TabControl_Main_Container.SelectedTabIndex = 0
        TabControl_Main_Container.Size = New Size(947, 447)
        TabControl_Main_Container.TabIndex = 0
        TabControl_Main_Container.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        TabControl_Main_Container.Tabs.Add(Tab_Main)
        TabControl_Main_Container.Tabs.Add(Tab_Flashing)
        TabControl_Main_Container.Tabs.Add(Tab_CalibrationEditing)
        TabControl_Main_Container.Tabs.Add(Tab_MainCalibrationParameters)
        TabControl_Main_Container.Tabs.Add(Tab_SRecord)
        ' 
        ' TabControlPanel_Main
        ' 
        TabControlPanel_Main.Controls.Add(MainTab_OverallLayout)
        TabControlPanel_Main.DisabledBackColor = Color.Empty
        TabControlPanel_Main.Dock = DockStyle.Fill
        TabControlPanel_Main.Location = New Point(0, 29)
        TabControlPanel_Main.Name = "TabControlPanel_Main"
        TabControlPanel_Main.Padding = New Padding(3)
        TabControlPanel_Main.Size = New Size(947, 418)
        TabControlPanel_Main.Style.BackColor1.Color = Color.FromArgb(CByte(142), CByte(179), CByte(231))
        TabControlPanel_Main.Style.BackColor2.Color = Color.FromArgb(CByte(223), CByte(237), CByte(254))
        TabControlPanel_Main.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        TabControlPanel_Main.Style.BorderColor.Color = Color.FromArgb(CByte(59), CByte(97), CByte(156))
        TabControlPanel_Main.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Bottom
        TabControlPanel_Main.Style.GradientAngle = 90
        TabControlPanel_Main.TabIndex = 1
        TabControlPanel_Main.TabItem = Tab_Main
        ' 
        ' MainTab_OverallLayout
        ' 
        MainTab_OverallLayout.ColumnCount = 1
        MainTab_OverallLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        MainTab_OverallLayout.Controls.Add(MainTab_Main_GroupBox, 0, 0)
        MainTab_OverallLayout.Dock = DockStyle.Fill
        MainTab_OverallLayout.Location = New Point(3, 3)
        MainTab_OverallLayout.Name = "MainTab_OverallLayout"
        MainTab_OverallLayout.RowCount = 1
        MainTab_OverallLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        MainTab_OverallLayout.Size = New Size(941, 412)
        MainTab_OverallLayout.TabIndex = 2
        ' 
        ' MainTab_Main_GroupBox
        ' 
        MainTab_Main_GroupBox.Controls.Add(MainTab_Main_Panel)
        MainTab_Main_GroupBox.Controls.Add(ToDeviceViaBox)
        MainTab_Main_GroupBox.Dock = DockStyle.Top
        MainTab_Main_GroupBox.Location = New Point(3, 3)
        MainTab_Main_GroupBox.Name = "MainTab_Main_GroupBox"
        MainTab_Main_GroupBox.Padding = New Padding(3, 10, 3, 3)
        MainTab_Main_GroupBox.Size = New Size(935, 405)
        MainTab_Main_GroupBox.TabIndex = 1
        MainTab_Main_GroupBox.TabStop = False
        MainTab_Main_GroupBox.Tag = "FRAME_MM_MAIN"
        MainTab_Main_GroupBox.Text = "main data"
        ' 
        ' MainTab_Main_Panel
        ' 
        MainTab_Main_Panel.Controls.Add(Main_MainLayout)
        MainTab_Main_Panel.Dock = DockStyle.Fill
        MainTab_Main_Panel.Location = New Point(3, 29)
        MainTab_Main_Panel.Name = "MainTab_Main_Panel"
        MainTab_Main_Panel.Size = New Size(929, 373)
        MainTab_Main_Panel.TabIndex = 8
        ' 
        ' Main_MainLayout
        ' 
        Main_MainLayout.ColumnCount = 1
        Main_MainLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Main_MainLayout.Controls.Add(MainTab_IDAndProgrammingTypeLayout, 0, 0)
        Main_MainLayout.Controls.Add(MainTab_CalibrationTypeAndAttributesLayout, 0, 1)
        Main_MainLayout.Controls.Add(DesLayout, 0, 2)
        Main_MainLayout.Dock = DockStyle.Fill
        Main_MainLayout.Location = New Point(0, 0)
        Main_MainLayout.Margin = New Padding(0)
        Main_MainLayout.Name = "Main_MainLayout"
        Main_MainLayout.RowCount = 4
        Main_MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        Main_MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        Main_MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        Main_MainLayout.RowStyles.Add(New RowStyle())
        Main_MainLayout.Size = New Size(929, 373)
        Main_MainLayout.TabIndex = 6
        ' 
        ' MainTab_IDAndProgrammingTypeLayout
        ' 
        MainTab_IDAndProgrammingTypeLayout.ColumnCount = 3
        MainTab_IDAndProgrammingTypeLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        MainTab_IDAndProgrammingTypeLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 6F))
        MainTab_IDAndProgrammingTypeLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 84F))
        MainTab_IDAndProgrammingTypeLayout.Controls.Add(IDLabel, 0, 0)
        MainTab_IDAndProgrammingTypeLayout.Controls.Add(ID_Extension, 1, 0)
        MainTab_IDAndProgrammingTypeLayout.Controls.Add(ToDeviceViaComboBox, 2, 0)
        MainTab_IDAndProgrammingTypeLayout.Location = New Point(0, 0)
        MainTab_IDAndProgrammingTypeLayout.Margin = New Padding(0)
        MainTab_IDAndProgrammingTypeLayout.Name = "MainTab_IDAndProgrammingTypeLayout"
        MainTab_IDAndProgrammingTypeLayout.RowCount = 1
        MainTab_IDAndProgrammingTypeLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        MainTab_IDAndProgrammingTypeLayout.Size = New Size(797, 40)
        MainTab_IDAndProgrammingTypeLayout.TabIndex = 0
        ' 
        ' IDLabel
        ' 
        IDLabel.Dock = DockStyle.Fill
        IDLabel.Location = New Point(3, 0)
        IDLabel.Name = "IDLabel"
        IDLabel.Size = New Size(73, 40)
        IDLabel.TabIndex = 0
        IDLabel.Tag = "TXT201"
        IDLabel.Text = "id"
        IDLabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ID_Extension
        ' 
        ID_Extension.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ID_Extension.Location = New Point(79, 7)
        ID_Extension.Margin = New Padding(0)
        ID_Extension.Name = "ID_Extension"
        ID_Extension.Size = New Size(47, 26)
        ID_Extension.TabIndex = 1
        ID_Extension.Tag = "ID"
        ' 
        ' ToDeviceViaComboBox
        ' 
        ToDeviceViaComboBox.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ToDeviceViaComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ToDeviceViaComboBox.FormattingEnabled = True
        ToDeviceViaComboBox.Location = New Point(126, 6)
        ToDeviceViaComboBox.Margin = New Padding(0)
        ToDeviceViaComboBox.Name = "ToDeviceViaComboBox"
        ToDeviceViaComboBox.Size = New Size(671, 28)
        ToDeviceViaComboBox.TabIndex = 2
        ' 
        ' MainTab_CalibrationTypeAndAttributesLayout
        ' 
        MainTab_CalibrationTypeAndAttributesLayout.ColumnCount = 5
        MainTab_CalibrationTypeAndAttributesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16F))
        MainTab_CalibrationTypeAndAttributesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 24F))
        MainTab_CalibrationTypeAndAttributesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        MainTab_CalibrationTypeAndAttributesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        MainTab_CalibrationTypeAndAttributesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        MainTab_CalibrationTypeAndAttributesLayout.Controls.Add(ModeComboBox, 1, 0)
        MainTab_CalibrationTypeAndAttributesLayout.Controls.Add(EditableBox, 4, 0)
        MainTab_CalibrationTypeAndAttributesLayout.Controls.Add(ModeLabel, 0, 0)
        MainTab_CalibrationTypeAndAttributesLayout.Controls.Add(ReadableByApplicationCheck, 3, 0)
        MainTab_CalibrationTypeAndAttributesLayout.Controls.Add(BinaryBox, 2, 0)
        MainTab_CalibrationTypeAndAttributesLayout.Dock = DockStyle.Fill
        MainTab_CalibrationTypeAndAttributesLayout.Location = New Point(0, 40)
        MainTab_CalibrationTypeAndAttributesLayout.Margin = New Padding(0)
        MainTab_CalibrationTypeAndAttributesLayout.Name = "MainTab_CalibrationTypeAndAttributesLayout"
        MainTab_CalibrationTypeAndAttributesLayout.RowCount = 1
        MainTab_CalibrationTypeAndAttributesLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        MainTab_CalibrationTypeAndAttributesLayout.Size = New Size(929, 40)
        MainTab_CalibrationTypeAndAttributesLayout.TabIndex = 1
        ' 
        ' ModeComboBox
        ' 
        ModeComboBox.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ModeComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ModeComboBox.FormattingEnabled = True
        ModeComboBox.Location = New Point(148, 6)
        ModeComboBox.Margin = New Padding(0)
        ModeComboBox.Name = "ModeComboBox"
        ModeComboBox.Size = New Size(222, 28)
        ModeComboBox.TabIndex = 1
        ' 
        ' EditableBox
        ' 
        EditableBox.CheckAlign = ContentAlignment.MiddleRight
        EditableBox.Dock = DockStyle.Fill
        EditableBox.Enabled = False
        EditableBox.Location = New Point(743, 3)
        EditableBox.Name = "EditableBox"
        EditableBox.Size = New Size(183, 34)
        EditableBox.TabIndex = 4
        EditableBox.Tag = "LABEL_M_EDITABLE"
        EditableBox.Text = "editable"
        EditableBox.TextAlign = ContentAlignment.MiddleCenter
        EditableBox.UseVisualStyleBackColor = True
        ' 
        ' ModeLabel
        ' 
        ModeLabel.Dock = DockStyle.Fill
        ModeLabel.Location = New Point(3, 0)
        ModeLabel.Name = "ModeLabel"
        ModeLabel.Size = New Size(142, 40)
        ModeLabel.TabIndex = 0
        ModeLabel.Tag = "TXT202"
        ModeLabel.Text = "mode"
        ModeLabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ReadableByApplicationCheck
        ' 
        ReadableByApplicationCheck.CheckAlign = ContentAlignment.MiddleRight
        ReadableByApplicationCheck.Dock = DockStyle.Fill
        ReadableByApplicationCheck.Enabled = False
        ReadableByApplicationCheck.Location = New Point(558, 3)
        ReadableByApplicationCheck.Name = "ReadableByApplicationCheck"
        ReadableByApplicationCheck.Size = New Size(179, 34)
        ReadableByApplicationCheck.TabIndex = 3
        ReadableByApplicationCheck.Tag = "LABEL_M_READABLEBYAPPLICATION"
        ReadableByApplicationCheck.Text = "readapp"
        ReadableByApplicationCheck.TextAlign = ContentAlignment.MiddleCenter
        ReadableByApplicationCheck.UseVisualStyleBackColor = True
        ' 
        ' BinaryBox
        ' 
        BinaryBox.CheckAlign = ContentAlignment.MiddleRight
        BinaryBox.Dock = DockStyle.Fill
        BinaryBox.Location = New Point(373, 3)
        BinaryBox.Name = "BinaryBox"
        BinaryBox.Size = New Size(179, 34)
        BinaryBox.TabIndex = 2
        BinaryBox.Tag = "CHECKBOX_M_BINARYCALIBRATION"
        BinaryBox.Text = "binary"
        BinaryBox.TextAlign = ContentAlignment.MiddleCenter
        BinaryBox.UseVisualStyleBackColor = True
        BinaryBox.Visible = False
        ' 
        ' DesLayout
        ' 
        DesLayout.ColumnCount = 2
        DesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16F))
        DesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 84F))
        DesLayout.Controls.Add(desclabel, 0, 0)
        DesLayout.Controls.Add(MemoryItemDescription, 1, 0)
        DesLayout.Dock = DockStyle.Fill
        DesLayout.Location = New Point(0, 80)
        DesLayout.Margin = New Padding(0)
        DesLayout.Name = "DesLayout"
        DesLayout.RowCount = 1
        DesLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        DesLayout.Size = New Size(929, 40)
        DesLayout.TabIndex = 3
        ' 
        ' desclabel
        ' 
        desclabel.Dock = DockStyle.Fill
        desclabel.Location = New Point(3, 0)
        desclabel.Name = "desclabel"
        desclabel.Size = New Size(142, 40)
        desclabel.TabIndex = 0
        desclabel.Tag = "LABEL_MM_DESCRIPTION"
        desclabel.Text = "des"
        desclabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' MemoryItemDescription
        ' 
        MemoryItemDescription.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        MemoryItemDescription.Location = New Point(148, 7)
        MemoryItemDescription.Margin = New Padding(0)
        MemoryItemDescription.Name = "MemoryItemDescription"
        MemoryItemDescription.Size = New Size(781, 26)
        MemoryItemDescription.TabIndex = 1
        MemoryItemDescription.Tag = ""
        ' 
        ' ToDeviceViaBox
        ' 
        ToDeviceViaBox.Location = New Point(275, 25)
        ToDeviceViaBox.Name = "ToDeviceViaBox"
        ToDeviceViaBox.Size = New Size(42, 26)
        ToDeviceViaBox.TabIndex = 3
        ToDeviceViaBox.Tag = "ToDeviceVia"
        ToDeviceViaBox.Visible = False
        ' 
        ' Tab_Main
        ' 
        Tab_Main.AttachedControl = TabControlPanel_Main
        Tab_Main.Name = "Tab_Main"
        Tab_Main.Text = "MainTab"
        ' 
        ' TabControlPanel_MainCalibrationParameters
        ' 
        TabControlPanel_MainCalibrationParameters.Controls.Add(Main_CalibrationParametersLayout)
        TabControlPanel_MainCalibrationParameters.DisabledBackColor = Color.Empty
        TabControlPanel_MainCalibrationParameters.Dock = DockStyle.Fill
        TabControlPanel_MainCalibrationParameters.Location = New Point(0, 29)
        TabControlPanel_MainCalibrationParameters.Name = "TabControlPanel_MainCalibrationParameters"
        TabControlPanel_MainCalibrationParameters.Padding = New Padding(3)
        TabControlPanel_MainCalibrationParameters.Size = New Size(947, 418)
        TabControlPanel_MainCalibrationParameters.Style.BackColor1.Color = Color.FromArgb(CByte(142), CByte(179), CByte(231))
        TabControlPanel_MainCalibrationParameters.Style.BackColor2.Color = Color.FromArgb(CByte(223), CByte(237), CByte(254))
        TabControlPanel_MainCalibrationParameters.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        TabControlPanel_MainCalibrationParameters.Style.BorderColor.Color = Color.FromArgb(CByte(59), CByte(97), CByte(156))
        TabControlPanel_MainCalibrationParameters.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Bottom
        TabControlPanel_MainCalibrationParameters.Style.GradientAngle = 90
        TabControlPanel_MainCalibrationParameters.TabIndex = 13
        TabControlPanel_MainCalibrationParameters.TabItem = Tab_MainCalibrationParameters
        ' 
        ' Main_CalibrationParametersLayout
        ' 
        Main_CalibrationParametersLayout.ColumnCount = 1
        Main_CalibrationParametersLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Main_CalibrationParametersLayout.Controls.Add(MainCalibrationParametersGroup, 0, 0)
        Main_CalibrationParametersLayout.Dock = DockStyle.Fill
        Main_CalibrationParametersLayout.Location = New Point(3, 3)
        Main_CalibrationParametersLayout.Name = "Main_CalibrationParametersLayout"
        Main_CalibrationParametersLayout.RowCount = 1
        Main_CalibrationParametersLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        Main_CalibrationParametersLayout.Size = New Size(941, 412)
        Main_CalibrationParametersLayout.TabIndex = 7
        ' 
        ' MainCalibrationParametersGroup
        ' 
        MainCalibrationParametersGroup.Controls.Add(TableLayoutPanel7)
        MainCalibrationParametersGroup.Controls.Add(learnGB)
        MainCalibrationParametersGroup.Dock = DockStyle.Fill
        MainCalibrationParametersGroup.Location = New Point(3, 3)
        MainCalibrationParametersGroup.Name = "MainCalibrationParametersGroup"
        MainCalibrationParametersGroup.Padding = New Padding(3, 10, 3, 3)
        MainCalibrationParametersGroup.Size = New Size(935, 406)
        MainCalibrationParametersGroup.TabIndex = 6
        MainCalibrationParametersGroup.TabStop = False
        MainCalibrationParametersGroup.Tag = "FRAME_MM_MAINCALIBRATIONPARAMETERS"
        MainCalibrationParametersGroup.Text = "calib data"
        ' 
        ' TableLayoutPanel7
        ' 
        TableLayoutPanel7.BackColor = Color.Transparent
        TableLayoutPanel7.ColumnCount = 2
        TableLayoutPanel7.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 31.96126F))
        TableLayoutPanel7.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 68.03874F))
        TableLayoutPanel7.Controls.Add(LearnEnable, 0, 0)
        TableLayoutPanel7.Dock = DockStyle.Top
        TableLayoutPanel7.Location = New Point(3, 29)
        TableLayoutPanel7.Margin = New Padding(0)
        TableLayoutPanel7.Name = "TableLayoutPanel7"
        TableLayoutPanel7.RowCount = 2
        TableLayoutPanel7.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TableLayoutPanel7.RowStyles.Add(New RowStyle())
        TableLayoutPanel7.Size = New Size(929, 62)
        TableLayoutPanel7.TabIndex = 1
        ' 
        ' LearnEnable
        ' 
        LearnEnable.CheckAlign = ContentAlignment.MiddleRight
        LearnEnable.Dock = DockStyle.Fill
        LearnEnable.Location = New Point(3, 3)
        LearnEnable.Name = "LearnEnable"
        LearnEnable.Size = New Size(290, 34)
        LearnEnable.TabIndex = 4
        LearnEnable.Tag = "TXT230"
        LearnEnable.Text = "learnenable"
        LearnEnable.TextAlign = ContentAlignment.MiddleCenter
        LearnEnable.UseVisualStyleBackColor = True
        ' 
        ' learnGB
        ' 
        learnGB.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        learnGB.Controls.Add(LearnDataGrid)
        learnGB.Location = New Point(3, 88)
        learnGB.Name = "learnGB"
        learnGB.Size = New Size(929, 155)
        learnGB.TabIndex = 6
        learnGB.TabStop = False
        learnGB.Tag = "FRAME6"
        learnGB.Text = "learn"
        ' 
        ' LearnDataGrid
        ' 
        LearnDataGrid.AllowUserToAddRows = False
        LearnDataGrid.AllowUserToDeleteRows = False
        LearnDataGrid.AllowUserToResizeColumns = False
        LearnDataGrid.AllowUserToResizeRows = False
        LearnDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        LearnDataGrid.ColumnHeadersHeight = 40
        LearnDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        LearnDataGrid.Dock = DockStyle.Fill
        LearnDataGrid.Location = New Point(3, 22)
        LearnDataGrid.Name = "LearnDataGrid"
        LearnDataGrid.RowHeadersVisible = False
        LearnDataGrid.RowHeadersWidth = 62
        LearnDataGrid.ScrollBars = ScrollBars.Horizontal
        LearnDataGrid.Size = New Size(923, 130)
        LearnDataGrid.StandardTab = True
        LearnDataGrid.TabIndex = 0
        ' 
        ' Tab_MainCalibrationParameters
        ' 
        Tab_MainCalibrationParameters.AttachedControl = TabControlPanel_MainCalibrationParameters
        Tab_MainCalibrationParameters.Name = "Tab_MainCalibrationParameters"
        Tab_MainCalibrationParameters.Text = "MMainCalibrationParametersTab"
        ' 
        ' TabControlPanel_CalibrationEdit
        ' 
        TabControlPanel_CalibrationEdit.Controls.Add(TabControlPanel_CalibrationEdit_Layout)
        TabControlPanel_CalibrationEdit.DisabledBackColor = Color.Empty
        TabControlPanel_CalibrationEdit.Dock = DockStyle.Fill
        TabControlPanel_CalibrationEdit.Location = New Point(0, 29)
        TabControlPanel_CalibrationEdit.Name = "TabControlPanel_CalibrationEdit"
        TabControlPanel_CalibrationEdit.Padding = New Padding(3)
        TabControlPanel_CalibrationEdit.Size = New Size(947, 418)
        TabControlPanel_CalibrationEdit.Style.BackColor1.Color = Color.FromArgb(CByte(142), CByte(179), CByte(231))
        TabControlPanel_CalibrationEdit.Style.BackColor2.Color = Color.FromArgb(CByte(223), CByte(237), CByte(254))
        TabControlPanel_CalibrationEdit.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        TabControlPanel_CalibrationEdit.Style.BorderColor.Color = Color.FromArgb(CByte(59), CByte(97), CByte(156))
        TabControlPanel_CalibrationEdit.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Bottom
        TabControlPanel_CalibrationEdit.Style.GradientAngle = 90
        TabControlPanel_CalibrationEdit.TabIndex = 9
        TabControlPanel_CalibrationEdit.TabItem = Tab_CalibrationEditing
        ' 
        ' TabControlPanel_CalibrationEdit_Layout
        ' 
        TabControlPanel_CalibrationEdit_Layout.ColumnCount = 1
        TabControlPanel_CalibrationEdit_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TabControlPanel_CalibrationEdit_Layout.Controls.Add(TabControlPanel_CalibrationEdit_Layout_Address_GroupBox, 0, 0)
        TabControlPanel_CalibrationEdit_Layout.Dock = DockStyle.Fill
        TabControlPanel_CalibrationEdit_Layout.Location = New Point(3, 3)
        TabControlPanel_CalibrationEdit_Layout.Margin = New Padding(0)
        TabControlPanel_CalibrationEdit_Layout.Name = "TabControlPanel_CalibrationEdit_Layout"
        TabControlPanel_CalibrationEdit_Layout.RowCount = 3
        TabControlPanel_CalibrationEdit_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 125F))
        TabControlPanel_CalibrationEdit_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 80F))
        TabControlPanel_CalibrationEdit_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TabControlPanel_CalibrationEdit_Layout.Size = New Size(941, 412)
        TabControlPanel_CalibrationEdit_Layout.TabIndex = 4
        ' 
        ' TabControlPanel_CalibrationEdit_Layout_Address_GroupBox
        ' 
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.BackColor = SystemColors.Control
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Controls.Add(TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Dock = DockStyle.Fill
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Location = New Point(3, 3)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Name = "TabControlPanel_CalibrationEdit_Layout_Address_GroupBox"
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Padding = New Padding(3, 10, 3, 3)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Size = New Size(935, 119)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.TabIndex = 3
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.TabStop = False
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Tag = "FRAME_MM_CALIBRATIONEDITINGADDRESSES"
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.Text = "addresses area management via application"
        ' 
        ' TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout
        ' 
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.ColumnCount = 1
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Controls.Add(TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi, 0, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Controls.Add(TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly, 0, 1)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Dock = DockStyle.Fill
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Location = New Point(3, 29)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Margin = New Padding(0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Name = "TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout"
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.RowCount = 3
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.RowStyles.Add(New RowStyle())
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.Size = New Size(929, 87)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.TabIndex = 0
        ' 
        ' TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi
        ' 
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnCount = 6
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Controls.Add(LabelSize, 2, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Controls.Add(XAV_SizeBox, 3, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Controls.Add(LabelStop, 4, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Controls.Add(XA_AMMStopAddress, 5, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Controls.Add(XA_AMMStartAddress, 1, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Controls.Add(Label6, 0, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Dock = DockStyle.Fill
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Location = New Point(0, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Margin = New Padding(0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Name = "TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi"
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.RowCount = 1
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.Size = New Size(929, 40)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.TabIndex = 0
        ' 
        ' LabelSize
        ' 
        LabelSize.Dock = DockStyle.Fill
        LabelSize.Location = New Point(311, 0)
        LabelSize.Name = "LabelSize"
        LabelSize.Size = New Size(148, 40)
        LabelSize.TabIndex = 5
        LabelSize.Tag = "TXT205"
        LabelSize.Text = "size"
        LabelSize.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' XAV_SizeBox
        ' 
        XAV_SizeBox.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XAV_SizeBox.Enabled = False
        XAV_SizeBox.Location = New Point(465, 7)
        XAV_SizeBox.Name = "XAV_SizeBox"
        XAV_SizeBox.Size = New Size(148, 26)
        XAV_SizeBox.TabIndex = 1
        XAV_SizeBox.Tag = "XAV_SizeValue"
        ' 
        ' LabelStop
        ' 
        LabelStop.Dock = DockStyle.Fill
        LabelStop.Location = New Point(619, 0)
        LabelStop.Name = "LabelStop"
        LabelStop.Size = New Size(148, 40)
        LabelStop.TabIndex = 1
        LabelStop.Tag = "TXT206"
        LabelStop.Text = "stop"
        LabelStop.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' XA_AMMStopAddress
        ' 
        XA_AMMStopAddress.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XA_AMMStopAddress.Enabled = False
        XA_AMMStopAddress.Location = New Point(773, 7)
        XA_AMMStopAddress.Name = "XA_AMMStopAddress"
        XA_AMMStopAddress.Size = New Size(153, 26)
        XA_AMMStopAddress.TabIndex = 2
        XA_AMMStopAddress.Tag = "XA_AMMStopAddress"
        ' 
        ' XA_AMMStartAddress
        ' 
        XA_AMMStartAddress.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XA_AMMStartAddress.Location = New Point(157, 7)
        XA_AMMStartAddress.Name = "XA_AMMStartAddress"
        XA_AMMStartAddress.Size = New Size(148, 26)
        XA_AMMStartAddress.TabIndex = 0
        XA_AMMStartAddress.Tag = "XA_AMMStartAddress"
        ' 
        ' Label6
        ' 
        Label6.Dock = DockStyle.Fill
        Label6.Location = New Point(3, 0)
        Label6.Name = "Label6"
        Label6.Size = New Size(148, 40)
        Label6.TabIndex = 3
        Label6.Tag = "TXT204"
        Label6.Text = "start"
        Label6.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly
        ' 
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnCount = 4
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Controls.Add(page_layout, 1, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Controls.Add(Pause_Layout, 0, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Controls.Add(ReadOnlyBox, 3, 0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Dock = DockStyle.Fill
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Location = New Point(0, 40)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Margin = New Padding(0)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Name = "TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly"
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.RowCount = 1
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.Size = New Size(929, 40)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.TabIndex = 2
        ' 
        ' page_layout
        ' 
        page_layout.ColumnCount = 2
        page_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        page_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        page_layout.Controls.Add(XAV_PageSizeValue, 1, 0)
        page_layout.Controls.Add(Label10, 0, 0)
        page_layout.Dock = DockStyle.Fill
        page_layout.Location = New Point(309, 0)
        page_layout.Margin = New Padding(0)
        page_layout.Name = "page_layout"
        page_layout.RowCount = 1
        page_layout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        page_layout.Size = New Size(309, 40)
        page_layout.TabIndex = 1
        ' 
        ' XAV_PageSizeValue
        ' 
        XAV_PageSizeValue.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XAV_PageSizeValue.Location = New Point(157, 7)
        XAV_PageSizeValue.Name = "XAV_PageSizeValue"
        XAV_PageSizeValue.Size = New Size(149, 26)
        XAV_PageSizeValue.TabIndex = 0
        XAV_PageSizeValue.Tag = "XAV_PageSizeValue"
        ' 
        ' Label10
        ' 
        Label10.Dock = DockStyle.Fill
        Label10.Location = New Point(3, 0)
        Label10.Name = "Label10"
        Label10.Size = New Size(148, 40)
        Label10.TabIndex = 1
        Label10.Tag = "TXT224"
        Label10.Text = "pagesize"
        Label10.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Pause_Layout
        ' 
        Pause_Layout.ColumnCount = 2
        Pause_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Pause_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Pause_Layout.Controls.Add(ByteUpdateDelay, 1, 0)
        Pause_Layout.Controls.Add(Label_calibrationpause, 0, 0)
        Pause_Layout.Dock = DockStyle.Fill
        Pause_Layout.Location = New Point(0, 0)
        Pause_Layout.Margin = New Padding(0)
        Pause_Layout.Name = "Pause_Layout"
        Pause_Layout.RowCount = 1
        Pause_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        Pause_Layout.Size = New Size(309, 40)
        Pause_Layout.TabIndex = 0
        ' 
        ' ByteUpdateDelay
        ' 
        ByteUpdateDelay.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ByteUpdateDelay.Location = New Point(157, 7)
        ByteUpdateDelay.Name = "ByteUpdateDelay"
        ByteUpdateDelay.Size = New Size(149, 26)
        ByteUpdateDelay.TabIndex = 0
        ByteUpdateDelay.Tag = "ByteUpdateDelay"
        ' 
        ' Label_calibrationpause
        ' 
        Label_calibrationpause.Dock = DockStyle.Fill
        Label_calibrationpause.Location = New Point(3, 0)
        Label_calibrationpause.Name = "Label_calibrationpause"
        Label_calibrationpause.Size = New Size(148, 40)
        Label_calibrationpause.TabIndex = 1
        Label_calibrationpause.Tag = "TXT225"
        Label_calibrationpause.Text = "editorpause"
        Label_calibrationpause.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ReadOnlyBox
        ' 
        ReadOnlyBox.AutoSize = True
        ReadOnlyBox.CheckAlign = ContentAlignment.MiddleRight
        ReadOnlyBox.Dock = DockStyle.Fill
        ReadOnlyBox.Location = New Point(775, 3)
        ReadOnlyBox.Name = "ReadOnlyBox"
        ReadOnlyBox.Size = New Size(151, 34)
        ReadOnlyBox.TabIndex = 2
        ReadOnlyBox.Tag = "LABEL_M_READONLY"
        ReadOnlyBox.Text = "ro"
        ReadOnlyBox.TextAlign = ContentAlignment.MiddleCenter
        ReadOnlyBox.UseVisualStyleBackColor = True
        ' 
        ' Tab_CalibrationEditing
        ' 
        Tab_CalibrationEditing.AttachedControl = TabControlPanel_CalibrationEdit
        Tab_CalibrationEditing.Name = "Tab_CalibrationEditing"
        Tab_CalibrationEditing.Text = "CalibrationEditingTab"
        ' 
        ' TabControlPanel_Flashing
        ' 
        TabControlPanel_Flashing.Controls.Add(TabControlPanel_Flashing_MainLayout)
        TabControlPanel_Flashing.DisabledBackColor = Color.Empty
        TabControlPanel_Flashing.Dock = DockStyle.Fill
        TabControlPanel_Flashing.Location = New Point(0, 29)
        TabControlPanel_Flashing.Name = "TabControlPanel_Flashing"
        TabControlPanel_Flashing.Padding = New Padding(3)
        TabControlPanel_Flashing.Size = New Size(947, 418)
        TabControlPanel_Flashing.Style.BackColor1.Color = Color.FromArgb(CByte(142), CByte(179), CByte(231))
        TabControlPanel_Flashing.Style.BackColor2.Color = Color.FromArgb(CByte(223), CByte(237), CByte(254))
        TabControlPanel_Flashing.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        TabControlPanel_Flashing.Style.BorderColor.Color = Color.FromArgb(CByte(59), CByte(97), CByte(156))
        TabControlPanel_Flashing.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Bottom
        TabControlPanel_Flashing.Style.GradientAngle = 90
        TabControlPanel_Flashing.TabIndex = 5
        TabControlPanel_Flashing.TabItem = Tab_Flashing
        ' 
        ' TabControlPanel_Flashing_MainLayout
        ' 
        TabControlPanel_Flashing_MainLayout.ColumnCount = 1
        TabControlPanel_Flashing_MainLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TabControlPanel_Flashing_MainLayout.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox, 0, 0)
        TabControlPanel_Flashing_MainLayout.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout.Location = New Point(3, 3)
        TabControlPanel_Flashing_MainLayout.Name = "TabControlPanel_Flashing_MainLayout"
        TabControlPanel_Flashing_MainLayout.RowCount = 1
        TabControlPanel_Flashing_MainLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        TabControlPanel_Flashing_MainLayout.Size = New Size(941, 412)
        TabControlPanel_Flashing_MainLayout.TabIndex = 3
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel)
        TabControlPanel_Flashing_MainLayout_GroupBox.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox.Location = New Point(3, 3)
        TabControlPanel_Flashing_MainLayout_GroupBox.Name = "TabControlPanel_Flashing_MainLayout_GroupBox"
        TabControlPanel_Flashing_MainLayout_GroupBox.Padding = New Padding(3, 10, 3, 3)
        TabControlPanel_Flashing_MainLayout_GroupBox.Size = New Size(935, 406)
        TabControlPanel_Flashing_MainLayout_GroupBox.TabIndex = 2
        TabControlPanel_Flashing_MainLayout_GroupBox.TabStop = False
        TabControlPanel_Flashing_MainLayout_GroupBox.Tag = "FRAME_MM_FLASHING"
        TabControlPanel_Flashing_MainLayout_GroupBox.Text = "pc to device"
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.Location = New Point(2, 26)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.Size = New Size(930, 373)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.TabIndex = 0
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.ColumnCount = 1
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel, 0, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel, 0, 2)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel, 0, 1)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Location = New Point(0, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowCount = 3
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 25F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 25F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.Size = New Size(930, 373)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.TabIndex = 5
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.BackColor = Color.Transparent
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Location = New Point(3, 3)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Size = New Size(924, 87)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.TabIndex = 3
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.Visible = False
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.BackColor = Color.Transparent
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.ColumnCount = 1
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Controls.Add(NK_FlashCode_layout, 0, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout, 0, 1)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Controls.Add(TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout, 0, 2)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Location = New Point(0, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowCount = 4
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.Size = New Size(924, 87)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.TabIndex = 1
        ' 
        ' NK_FlashCode_layout
        ' 
        NK_FlashCode_layout.ColumnCount = 4
        NK_FlashCode_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        NK_FlashCode_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        NK_FlashCode_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        NK_FlashCode_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 101F))
        NK_FlashCode_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        NK_FlashCode_layout.Controls.Add(FlashCodeStart, 1, 0)
        NK_FlashCode_layout.Controls.Add(FlashCodeSize, 3, 0)
        NK_FlashCode_layout.Controls.Add(Label20, 0, 0)
        NK_FlashCode_layout.Controls.Add(Label21, 2, 0)
        NK_FlashCode_layout.Dock = DockStyle.Fill
        NK_FlashCode_layout.Location = New Point(0, 0)
        NK_FlashCode_layout.Margin = New Padding(0)
        NK_FlashCode_layout.Name = "NK_FlashCode_layout"
        NK_FlashCode_layout.RowCount = 1
        NK_FlashCode_layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        NK_FlashCode_layout.Size = New Size(924, 40)
        NK_FlashCode_layout.TabIndex = 0
        ' 
        ' FlashCodeStart
        ' 
        FlashCodeStart.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        FlashCodeStart.Location = New Point(364, 7)
        FlashCodeStart.Name = "FlashCodeStart"
        FlashCodeStart.Size = New Size(94, 26)
        FlashCodeStart.TabIndex = 1
        FlashCodeStart.Tag = "FlashCodeStart"
        ' 
        ' FlashCodeSize
        ' 
        FlashCodeSize.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        FlashCodeSize.Location = New Point(825, 7)
        FlashCodeSize.Name = "FlashCodeSize"
        FlashCodeSize.Size = New Size(96, 26)
        FlashCodeSize.TabIndex = 2
        FlashCodeSize.Tag = "FlashCodeSize"
        ' 
        ' Label20
        ' 
        Label20.Dock = DockStyle.Fill
        Label20.Location = New Point(3, 0)
        Label20.Name = "Label20"
        Label20.Size = New Size(355, 40)
        Label20.TabIndex = 2
        Label20.Tag = "TXT222"
        Label20.Text = "flashcodestart"
        Label20.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label21
        ' 
        Label21.Dock = DockStyle.Fill
        Label21.Location = New Point(464, 0)
        Label21.Name = "Label21"
        Label21.Size = New Size(355, 40)
        Label21.TabIndex = 4
        Label21.Tag = "TXT223"
        Label21.Text = "flashcodesize"
        Label21.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.ColumnCount = 3
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Controls.Add(ApplicationFileNameLabel, 0, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Controls.Add(BrowseExternalApplicationFile, 2, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Controls.Add(ExternalApplicationFileName, 1, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Location = New Point(0, 40)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Margin = New Padding(0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.RowCount = 1
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Size = New Size(924, 40)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.TabIndex = 1
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.Visible = False
        ' 
        ' ApplicationFileNameLabel
        ' 
        ApplicationFileNameLabel.AutoSize = True
        ApplicationFileNameLabel.Dock = DockStyle.Fill
        ApplicationFileNameLabel.Location = New Point(3, 0)
        ApplicationFileNameLabel.Name = "ApplicationFileNameLabel"
        ApplicationFileNameLabel.Size = New Size(144, 40)
        ApplicationFileNameLabel.TabIndex = 0
        ApplicationFileNameLabel.Tag = "LABEL_M_EXTERNALAPPLICATIONFILENAME"
        ApplicationFileNameLabel.Text = "File name:"
        ApplicationFileNameLabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' BrowseExternalApplicationFile
        ' 
        BrowseExternalApplicationFile.Dock = DockStyle.Fill
        BrowseExternalApplicationFile.Location = New Point(884, 0)
        BrowseExternalApplicationFile.Margin = New Padding(0)
        BrowseExternalApplicationFile.Name = "BrowseExternalApplicationFile"
        BrowseExternalApplicationFile.Size = New Size(40, 40)
        BrowseExternalApplicationFile.TabIndex = 1
        BrowseExternalApplicationFile.Tag = "BUTTON_BROWSE"
        BrowseExternalApplicationFile.Text = "..."
        BrowseExternalApplicationFile.UseVisualStyleBackColor = True
        ' 
        ' ExternalApplicationFileName
        ' 
        ExternalApplicationFileName.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ExternalApplicationFileName.Location = New Point(150, 7)
        ExternalApplicationFileName.Margin = New Padding(0)
        ExternalApplicationFileName.Name = "ExternalApplicationFileName"
        ExternalApplicationFileName.Size = New Size(734, 26)
        ExternalApplicationFileName.TabIndex = 0
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnCount = 4
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 80F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 300F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Controls.Add(ExternalApplicationPositiveReturnValues, 3, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Controls.Add(Label29, 2, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Controls.Add(Label28, 0, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Controls.Add(ExternalApplicationParameters, 1, 0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Location = New Point(0, 80)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Margin = New Padding(0)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.RowCount = 1
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Size = New Size(924, 40)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.TabIndex = 2
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.Visible = False
        ' 
        ' ExternalApplicationPositiveReturnValues
        ' 
        ExternalApplicationPositiveReturnValues.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ExternalApplicationPositiveReturnValues.Location = New Point(829, 7)
        ExternalApplicationPositiveReturnValues.Margin = New Padding(0)
        ExternalApplicationPositiveReturnValues.Name = "ExternalApplicationPositiveReturnValues"
        ExternalApplicationPositiveReturnValues.Size = New Size(95, 26)
        ExternalApplicationPositiveReturnValues.TabIndex = 1
        ' 
        ' Label29
        ' 
        Label29.AutoSize = True
        Label29.Dock = DockStyle.Fill
        Label29.Location = New Point(532, 0)
        Label29.Name = "Label29"
        Label29.Size = New Size(294, 40)
        Label29.TabIndex = 2
        Label29.Tag = "LABEL_M_EXTERNALAPPLICATIONPOSITIVERESULTES"
        Label29.Text = "positive return values:"
        Label29.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label28
        ' 
        Label28.AutoSize = True
        Label28.Dock = DockStyle.Fill
        Label28.Location = New Point(3, 0)
        Label28.Name = "Label28"
        Label28.Size = New Size(144, 40)
        Label28.TabIndex = 1
        Label28.Tag = "LABEL_M_EXTERNALAPPLICATIONCOMMANDLINEPARAMETERS"
        Label28.Text = "parameters:"
        Label28.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ExternalApplicationParameters
        ' 
        ExternalApplicationParameters.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ExternalApplicationParameters.Location = New Point(150, 7)
        ExternalApplicationParameters.Margin = New Padding(0)
        ExternalApplicationParameters.Name = "ExternalApplicationParameters"
        ExternalApplicationParameters.Size = New Size(379, 26)
        ExternalApplicationParameters.TabIndex = 0
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.BackColor = Color.Transparent
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Controls.Add(AP_layout)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Location = New Point(3, 282)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Size = New Size(924, 88)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.TabIndex = 4
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.Visible = False
        ' 
        ' AP_layout
        ' 
        AP_layout.BackColor = Color.Transparent
        AP_layout.ColumnCount = 1
        AP_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        AP_layout.Controls.Add(ResetLayout, 0, 1)
        AP_layout.Controls.Add(IndirizziTrasmissioneCalibrazione_layout, 0, 0)
        AP_layout.Dock = DockStyle.Fill
        AP_layout.Location = New Point(0, 0)
        AP_layout.Name = "AP_layout"
        AP_layout.RowCount = 3
        AP_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 80F))
        AP_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        AP_layout.RowStyles.Add(New RowStyle())
        AP_layout.Size = New Size(924, 88)
        AP_layout.TabIndex = 2
        ' 
        ' ResetLayout
        ' 
        ResetLayout.ColumnCount = 2
        ResetLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 84F))
        ResetLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16F))
        ResetLayout.Controls.Add(XA_ResetECUAddress, 1, 0)
        ResetLayout.Controls.Add(LabelReset, 0, 0)
        ResetLayout.Dock = DockStyle.Fill
        ResetLayout.Location = New Point(0, 80)
        ResetLayout.Margin = New Padding(0)
        ResetLayout.Name = "ResetLayout"
        ResetLayout.RowCount = 1
        ResetLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 26F))
        ResetLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 26F))
        ResetLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 26F))
        ResetLayout.Size = New Size(924, 40)
        ResetLayout.TabIndex = 1
        ' 
        ' XA_ResetECUAddress
        ' 
        XA_ResetECUAddress.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XA_ResetECUAddress.Location = New Point(779, 7)
        XA_ResetECUAddress.Name = "XA_ResetECUAddress"
        XA_ResetECUAddress.Size = New Size(142, 26)
        XA_ResetECUAddress.TabIndex = 4
        XA_ResetECUAddress.Tag = "XA_ResetECUAddress"
        ' 
        ' LabelReset
        ' 
        LabelReset.Dock = DockStyle.Fill
        LabelReset.Location = New Point(3, 0)
        LabelReset.Name = "LabelReset"
        LabelReset.Size = New Size(770, 40)
        LabelReset.TabIndex = 3
        LabelReset.Tag = "TXT226"
        LabelReset.Text = "resetvar"
        LabelReset.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' IndirizziTrasmissioneCalibrazione_layout
        ' 
        IndirizziTrasmissioneCalibrazione_layout.ColumnCount = 1
        IndirizziTrasmissioneCalibrazione_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        IndirizziTrasmissioneCalibrazione_layout.Controls.Add(FlashingAddressLayout, 0, 0)
        IndirizziTrasmissioneCalibrazione_layout.Controls.Add(TableLayoutPanel9, 0, 1)
        IndirizziTrasmissioneCalibrazione_layout.Dock = DockStyle.Fill
        IndirizziTrasmissioneCalibrazione_layout.Location = New Point(0, 0)
        IndirizziTrasmissioneCalibrazione_layout.Margin = New Padding(0)
        IndirizziTrasmissioneCalibrazione_layout.Name = "IndirizziTrasmissioneCalibrazione_layout"
        IndirizziTrasmissioneCalibrazione_layout.RowCount = 3
        IndirizziTrasmissioneCalibrazione_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        IndirizziTrasmissioneCalibrazione_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        IndirizziTrasmissioneCalibrazione_layout.RowStyles.Add(New RowStyle())
        IndirizziTrasmissioneCalibrazione_layout.Size = New Size(924, 80)
        IndirizziTrasmissioneCalibrazione_layout.TabIndex = 0
        ' 
        ' FlashingAddressLayout
        ' 
        FlashingAddressLayout.ColumnCount = 6
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        FlashingAddressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        FlashingAddressLayout.Controls.Add(Label19, 2, 0)
        FlashingAddressLayout.Controls.Add(XAV_SizeBox_PermanentWrite, 3, 0)
        FlashingAddressLayout.Controls.Add(Label24, 4, 0)
        FlashingAddressLayout.Controls.Add(XA_AMMStopAddress_PermanentWrite, 5, 0)
        FlashingAddressLayout.Controls.Add(XA_AMMStartAddress_PermanentWrite, 1, 0)
        FlashingAddressLayout.Controls.Add(Label26, 0, 0)
        FlashingAddressLayout.Dock = DockStyle.Fill
        FlashingAddressLayout.Location = New Point(0, 0)
        FlashingAddressLayout.Margin = New Padding(0)
        FlashingAddressLayout.Name = "FlashingAddressLayout"
        FlashingAddressLayout.RowCount = 1
        FlashingAddressLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        FlashingAddressLayout.Size = New Size(924, 40)
        FlashingAddressLayout.TabIndex = 0
        ' 
        ' Label19
        ' 
        Label19.Dock = DockStyle.Fill
        Label19.Location = New Point(311, 0)
        Label19.Name = "Label19"
        Label19.Size = New Size(148, 40)
        Label19.TabIndex = 2
        Label19.Tag = "TXT205"
        Label19.Text = "size"
        Label19.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' XAV_SizeBox_PermanentWrite
        ' 
        XAV_SizeBox_PermanentWrite.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XAV_SizeBox_PermanentWrite.Location = New Point(465, 7)
        XAV_SizeBox_PermanentWrite.Name = "XAV_SizeBox_PermanentWrite"
        XAV_SizeBox_PermanentWrite.Size = New Size(148, 26)
        XAV_SizeBox_PermanentWrite.TabIndex = 1
        XAV_SizeBox_PermanentWrite.Tag = "XAV_SizeValue_PermanentWrite"
        ' 
        ' Label24
        ' 
        Label24.Dock = DockStyle.Fill
        Label24.Location = New Point(619, 0)
        Label24.Name = "Label24"
        Label24.Size = New Size(148, 40)
        Label24.TabIndex = 5
        Label24.Tag = "TXT206"
        Label24.Text = "stop"
        Label24.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' XA_AMMStopAddress_PermanentWrite
        ' 
        XA_AMMStopAddress_PermanentWrite.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XA_AMMStopAddress_PermanentWrite.Location = New Point(773, 7)
        XA_AMMStopAddress_PermanentWrite.Name = "XA_AMMStopAddress_PermanentWrite"
        XA_AMMStopAddress_PermanentWrite.Size = New Size(148, 26)
        XA_AMMStopAddress_PermanentWrite.TabIndex = 2
        XA_AMMStopAddress_PermanentWrite.Tag = "XA_AMMStopAddress_PermanentWrite"
        ' 
        ' XA_AMMStartAddress_PermanentWrite
        ' 
        XA_AMMStartAddress_PermanentWrite.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XA_AMMStartAddress_PermanentWrite.Location = New Point(157, 7)
        XA_AMMStartAddress_PermanentWrite.Name = "XA_AMMStartAddress_PermanentWrite"
        XA_AMMStartAddress_PermanentWrite.Size = New Size(148, 26)
        XA_AMMStartAddress_PermanentWrite.TabIndex = 0
        XA_AMMStartAddress_PermanentWrite.Tag = "XA_AMMStartAddress_PermanentWrite"
        ' 
        ' Label26
        ' 
        Label26.Dock = DockStyle.Fill
        Label26.Location = New Point(3, 0)
        Label26.Name = "Label26"
        Label26.Size = New Size(148, 40)
        Label26.TabIndex = 1
        Label26.Tag = "TXT204"
        Label26.Text = "start"
        Label26.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TableLayoutPanel9
        ' 
        TableLayoutPanel9.ColumnCount = 4
        TableLayoutPanel9.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        TableLayoutPanel9.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        TableLayoutPanel9.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TableLayoutPanel9.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.66667F))
        TableLayoutPanel9.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        TableLayoutPanel9.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        TableLayoutPanel9.Controls.Add(TableLayoutPanel10, 1, 0)
        TableLayoutPanel9.Controls.Add(TableLayoutPanel11, 0, 0)
        TableLayoutPanel9.Dock = DockStyle.Fill
        TableLayoutPanel9.Location = New Point(0, 40)
        TableLayoutPanel9.Margin = New Padding(0)
        TableLayoutPanel9.Name = "TableLayoutPanel9"
        TableLayoutPanel9.RowCount = 1
        TableLayoutPanel9.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TableLayoutPanel9.Size = New Size(924, 40)
        TableLayoutPanel9.TabIndex = 2
        ' 
        ' TableLayoutPanel10
        ' 
        TableLayoutPanel10.ColumnCount = 2
        TableLayoutPanel10.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel10.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel10.Controls.Add(XAV_PageSizeValue_PermanentWrite, 1, 0)
        TableLayoutPanel10.Controls.Add(Label27, 0, 0)
        TableLayoutPanel10.Dock = DockStyle.Fill
        TableLayoutPanel10.Location = New Point(307, 0)
        TableLayoutPanel10.Margin = New Padding(0)
        TableLayoutPanel10.Name = "TableLayoutPanel10"
        TableLayoutPanel10.RowCount = 1
        TableLayoutPanel10.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        TableLayoutPanel10.Size = New Size(307, 40)
        TableLayoutPanel10.TabIndex = 9
        ' 
        ' XAV_PageSizeValue_PermanentWrite
        ' 
        XAV_PageSizeValue_PermanentWrite.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XAV_PageSizeValue_PermanentWrite.Location = New Point(156, 7)
        XAV_PageSizeValue_PermanentWrite.Name = "XAV_PageSizeValue_PermanentWrite"
        XAV_PageSizeValue_PermanentWrite.Size = New Size(148, 26)
        XAV_PageSizeValue_PermanentWrite.TabIndex = 12
        XAV_PageSizeValue_PermanentWrite.Tag = "XAV_PageSizeValue_PermanentWrite"
        ' 
        ' Label27
        ' 
        Label27.Dock = DockStyle.Fill
        Label27.Location = New Point(3, 0)
        Label27.Name = "Label27"
        Label27.Size = New Size(147, 40)
        Label27.TabIndex = 11
        Label27.Tag = "TXT224"
        Label27.Text = "pagesize"
        Label27.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TableLayoutPanel11
        ' 
        TableLayoutPanel11.ColumnCount = 2
        TableLayoutPanel11.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel11.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel11.Controls.Add(ByteUpdateDelay_PermanentWrite, 1, 0)
        TableLayoutPanel11.Controls.Add(ByteUpdateDelayLabel, 0, 0)
        TableLayoutPanel11.Dock = DockStyle.Fill
        TableLayoutPanel11.Location = New Point(0, 0)
        TableLayoutPanel11.Margin = New Padding(0)
        TableLayoutPanel11.Name = "TableLayoutPanel11"
        TableLayoutPanel11.RowCount = 1
        TableLayoutPanel11.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        TableLayoutPanel11.Size = New Size(307, 40)
        TableLayoutPanel11.TabIndex = 0
        ' 
        ' ByteUpdateDelay_PermanentWrite
        ' 
        ByteUpdateDelay_PermanentWrite.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ByteUpdateDelay_PermanentWrite.Location = New Point(156, 7)
        ByteUpdateDelay_PermanentWrite.Name = "ByteUpdateDelay_PermanentWrite"
        ByteUpdateDelay_PermanentWrite.Size = New Size(148, 26)
        ByteUpdateDelay_PermanentWrite.TabIndex = 10
        ByteUpdateDelay_PermanentWrite.Tag = "ByteUpdateDelay_PermanentWrite"
        ' 
        ' ByteUpdateDelayLabel
        ' 
        ByteUpdateDelayLabel.Dock = DockStyle.Fill
        ByteUpdateDelayLabel.Location = New Point(3, 0)
        ByteUpdateDelayLabel.Name = "labebudpw"
        ByteUpdateDelayLabel.Size = New Size(147, 40)
        ByteUpdateDelayLabel.TabIndex = 9
        ByteUpdateDelayLabel.Tag = "TXT225"
        ByteUpdateDelayLabel.Text = "pause"
        ByteUpdateDelayLabel.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel
        ' 
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.BackColor = Color.Transparent
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Controls.Add(OK_layout)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Dock = DockStyle.Fill
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Location = New Point(3, 96)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Name = "TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel"
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Size = New Size(924, 180)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.TabIndex = 2
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.Visible = False
        ' 
        ' OK_layout
        ' 
        OK_layout.CellBorderStyle = TableLayoutPanelCellBorderStyle.[Single]
        OK_layout.ColumnCount = 1
        OK_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        OK_layout.Controls.Add(TableLayoutPanel1, 0, 5)
        OK_layout.Controls.Add(OK_OPZlayout, 0, 3)
        OK_layout.Controls.Add(OK_sendaddresslayout, 0, 1)
        OK_layout.Controls.Add(OK_generaldata_layout, 0, 2)
        OK_layout.Controls.Add(OK_POVlayout, 0, 4)
        OK_layout.Controls.Add(OK_StartByteOrder_Layout, 0, 0)
        OK_layout.Dock = DockStyle.Fill
        OK_layout.Location = New Point(0, 0)
        OK_layout.Name = "OK_layout"
        OK_layout.RowCount = 7
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        OK_layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        OK_layout.Size = New Size(924, 180)
        OK_layout.TabIndex = 0
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.ColumnCount = 4
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 35F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 35F))
        TableLayoutPanel1.Controls.Add(Label25, 0, 0)
        TableLayoutPanel1.Controls.Add(ManualOffOn, 2, 0)
        TableLayoutPanel1.Controls.Add(AllowRetry, 3, 0)
        TableLayoutPanel1.Controls.Add(mSecPauseAfterACK, 1, 0)
        TableLayoutPanel1.Dock = DockStyle.Fill
        TableLayoutPanel1.Location = New Point(1, 206)
        TableLayoutPanel1.Margin = New Padding(0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 1
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.Size = New Size(922, 40)
        TableLayoutPanel1.TabIndex = 4
        ' 
        ' Label25
        ' 
        Label25.AutoSize = True
        Label25.Dock = DockStyle.Fill
        Label25.Location = New Point(3, 0)
        Label25.Name = "Label25"
        Label25.Size = New Size(178, 40)
        Label25.TabIndex = 3
        Label25.Tag = "TXT232"
        Label25.Text = "mSecPauseAfterACK"
        Label25.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ManualOffOn
        ' 
        ManualOffOn.CheckAlign = ContentAlignment.MiddleRight
        ManualOffOn.Dock = DockStyle.Fill
        ManualOffOn.Location = New Point(279, 3)
        ManualOffOn.Name = "ManualOffOn"
        ManualOffOn.Size = New Size(316, 34)
        ManualOffOn.TabIndex = 9
        ManualOffOn.Tag = "TXT233"
        ManualOffOn.Text = "ManualOffOn"
        ManualOffOn.TextAlign = ContentAlignment.MiddleRight
        ManualOffOn.UseVisualStyleBackColor = True
        ' 
        ' AllowRetry
        ' 
        AllowRetry.CheckAlign = ContentAlignment.MiddleRight
        AllowRetry.Dock = DockStyle.Fill
        AllowRetry.Location = New Point(601, 3)
        AllowRetry.Name = "AllowRetry"
        AllowRetry.Size = New Size(318, 34)
        AllowRetry.TabIndex = 10
        AllowRetry.Tag = "TXT231"
        AllowRetry.Text = "AllowRetry"
        AllowRetry.TextAlign = ContentAlignment.MiddleRight
        AllowRetry.UseVisualStyleBackColor = True
        ' 
        ' mSecPauseAfterACK
        ' 
        mSecPauseAfterACK.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        mSecPauseAfterACK.Location = New Point(187, 7)
        mSecPauseAfterACK.Name = "mSecPauseAfterACK"
        mSecPauseAfterACK.Size = New Size(86, 26)
        mSecPauseAfterACK.TabIndex = 8
        mSecPauseAfterACK.Tag = "mSecPauseAfterACK"
        ' 
        ' OK_OPZlayout
        ' 
        OK_OPZlayout.ColumnCount = 6
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30F))
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        OK_OPZlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        OK_OPZlayout.Controls.Add(Label15, 0, 0)
        OK_OPZlayout.Controls.Add(Label16, 3, 0)
        OK_OPZlayout.Controls.Add(TogetherWith, 4, 0)
        OK_OPZlayout.Controls.Add(MaxSize, 1, 0)
        OK_OPZlayout.Controls.Add(TestIdDevice, 2, 0)
        OK_OPZlayout.Dock = DockStyle.Fill
        OK_OPZlayout.Location = New Point(1, 124)
        OK_OPZlayout.Margin = New Padding(0)
        OK_OPZlayout.Name = "OK_OPZlayout"
        OK_OPZlayout.RowCount = 1
        OK_OPZlayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        OK_OPZlayout.Size = New Size(922, 40)
        OK_OPZlayout.TabIndex = 2
        ' 
        ' Label15
        ' 
        Label15.Dock = DockStyle.Fill
        Label15.Location = New Point(3, 0)
        Label15.Name = "Label15"
        Label15.Size = New Size(178, 40)
        Label15.TabIndex = 2
        Label15.Tag = "TXT213"
        Label15.Text = "ms"
        Label15.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label16
        ' 
        Label16.Dock = DockStyle.Fill
        Label16.Location = New Point(555, 0)
        Label16.Name = "Label16"
        Label16.Size = New Size(178, 40)
        Label16.TabIndex = 6
        Label16.Tag = "TXT215"
        Label16.Text = "tw"
        Label16.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TogetherWith
        ' 
        TogetherWith.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        TogetherWith.Location = New Point(739, 7)
        TogetherWith.Name = "TogetherWith"
        TogetherWith.Size = New Size(86, 26)
        TogetherWith.TabIndex = 2
        TogetherWith.Tag = "TogetherWith"
        ' 
        ' MaxSize
        ' 
        MaxSize.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        MaxSize.Location = New Point(187, 7)
        MaxSize.Name = "MaxSize"
        MaxSize.Size = New Size(86, 26)
        MaxSize.TabIndex = 0
        MaxSize.Tag = "MaxSize"
        ' 
        ' TestIdDevice
        ' 
        TestIdDevice.CheckAlign = ContentAlignment.MiddleRight
        TestIdDevice.Dock = DockStyle.Fill
        TestIdDevice.Location = New Point(279, 3)
        TestIdDevice.Name = "TestIdDevice"
        TestIdDevice.Size = New Size(270, 34)
        TestIdDevice.TabIndex = 1
        TestIdDevice.Tag = "TXT214"
        TestIdDevice.Text = "tid"
        TestIdDevice.TextAlign = ContentAlignment.MiddleRight
        TestIdDevice.UseVisualStyleBackColor = True
        ' 
        ' OK_sendaddresslayout
        ' 
        OK_sendaddresslayout.ColumnCount = 4
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30F))
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30F))
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30F))
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        OK_sendaddresslayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        OK_sendaddresslayout.Controls.Add(SendStartAddressAndSizeAfterACK, 2, 0)
        OK_sendaddresslayout.Controls.Add(SendSizeAfterACK, 1, 0)
        OK_sendaddresslayout.Controls.Add(SendStartAddressAndSize, 0, 0)
        OK_sendaddresslayout.Dock = DockStyle.Fill
        OK_sendaddresslayout.Location = New Point(1, 42)
        OK_sendaddresslayout.Margin = New Padding(0)
        OK_sendaddresslayout.Name = "OK_sendaddresslayout"
        OK_sendaddresslayout.RowCount = 1
        OK_sendaddresslayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        OK_sendaddresslayout.Size = New Size(922, 40)
        OK_sendaddresslayout.TabIndex = 1
        ' 
        ' SendStartAddressAndSizeAfterACK
        ' 
        SendStartAddressAndSizeAfterACK.AutoSize = True
        SendStartAddressAndSizeAfterACK.Dock = DockStyle.Fill
        SendStartAddressAndSizeAfterACK.Location = New Point(555, 3)
        SendStartAddressAndSizeAfterACK.Name = "SendStartAddressAndSizeAfterACK"
        SendStartAddressAndSizeAfterACK.Size = New Size(270, 34)
        SendStartAddressAndSizeAfterACK.TabIndex = 2
        SendStartAddressAndSizeAfterACK.TabStop = True
        SendStartAddressAndSizeAfterACK.Tag = "TXT210"
        SendStartAddressAndSizeAfterACK.Text = "SSAASAA"
        SendStartAddressAndSizeAfterACK.UseVisualStyleBackColor = True
        ' 
        ' SendSizeAfterACK
        ' 
        SendSizeAfterACK.AutoSize = True
        SendSizeAfterACK.Dock = DockStyle.Fill
        SendSizeAfterACK.Location = New Point(279, 3)
        SendSizeAfterACK.Name = "SendSizeAfterACK"
        SendSizeAfterACK.Size = New Size(270, 34)
        SendSizeAfterACK.TabIndex = 1
        SendSizeAfterACK.TabStop = True
        SendSizeAfterACK.Tag = "TXT209"
        SendSizeAfterACK.Text = "SSAA"
        SendSizeAfterACK.UseVisualStyleBackColor = True
        ' 
        ' SendStartAddressAndSize
        ' 
        SendStartAddressAndSize.AutoSize = True
        SendStartAddressAndSize.Dock = DockStyle.Fill
        SendStartAddressAndSize.Location = New Point(3, 3)
        SendStartAddressAndSize.Name = "SendStartAddressAndSize"
        SendStartAddressAndSize.Size = New Size(270, 34)
        SendStartAddressAndSize.TabIndex = 0
        SendStartAddressAndSize.TabStop = True
        SendStartAddressAndSize.Tag = "TXT208"
        SendStartAddressAndSize.Text = "SSAASBA"
        SendStartAddressAndSize.UseVisualStyleBackColor = True
        ' 
        ' OK_generaldata_layout
        ' 
        OK_generaldata_layout.ColumnCount = 4
        OK_generaldata_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40F))
        OK_generaldata_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        OK_generaldata_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40F))
        OK_generaldata_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        OK_generaldata_layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        OK_generaldata_layout.Controls.Add(Label5, 0, 0)
        OK_generaldata_layout.Controls.Add(TimeOutToCheckSum, 3, 0)
        OK_generaldata_layout.Controls.Add(Label7, 2, 0)
        OK_generaldata_layout.Controls.Add(PacketPacketuSecInterval, 1, 0)
        OK_generaldata_layout.Dock = DockStyle.Fill
        OK_generaldata_layout.Location = New Point(1, 83)
        OK_generaldata_layout.Margin = New Padding(0)
        OK_generaldata_layout.Name = "OK_generaldata_layout"
        OK_generaldata_layout.RowCount = 1
        OK_generaldata_layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        OK_generaldata_layout.Size = New Size(922, 40)
        OK_generaldata_layout.TabIndex = 1
        ' 
        ' Label5
        ' 
        Label5.Dock = DockStyle.Fill
        Label5.Location = New Point(3, 0)
        Label5.Name = "Label5"
        Label5.Size = New Size(362, 40)
        Label5.TabIndex = 2
        Label5.Tag = "TXT211"
        Label5.Text = "PPusecInterval"
        Label5.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TimeOutToCheckSum
        ' 
        TimeOutToCheckSum.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        TimeOutToCheckSum.Location = New Point(831, 7)
        TimeOutToCheckSum.Name = "TimeOutToCheckSum"
        TimeOutToCheckSum.Size = New Size(88, 26)
        TimeOutToCheckSum.TabIndex = 1
        TimeOutToCheckSum.Tag = "TimeOutToCheckSum"
        ' 
        ' Label7
        ' 
        Label7.Dock = DockStyle.Fill
        Label7.Location = New Point(463, 0)
        Label7.Name = "Label7"
        Label7.Size = New Size(362, 40)
        Label7.TabIndex = 4
        Label7.Tag = "TXT212"
        Label7.Text = "TimeOutToCheckSum"
        Label7.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' PacketPacketuSecInterval
        ' 
        PacketPacketuSecInterval.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        PacketPacketuSecInterval.Location = New Point(371, 7)
        PacketPacketuSecInterval.Name = "PacketPacketuSecInterval"
        PacketPacketuSecInterval.Size = New Size(86, 26)
        PacketPacketuSecInterval.TabIndex = 0
        PacketPacketuSecInterval.Tag = "PacketPacketuSecInterval"
        ' 
        ' OK_POVlayout
        ' 
        OK_POVlayout.ColumnCount = 12
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 5F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 5F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 5F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 5F))
        OK_POVlayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 8F))
        OK_POVlayout.Controls.Add(Label1, 0, 0)
        OK_POVlayout.Controls.Add(Label12, 2, 0)
        OK_POVlayout.Controls.Add(G1ScalingShutDownTime, 5, 0)
        OK_POVlayout.Controls.Add(O1ScalingShutDownTime, 7, 0)
        OK_POVlayout.Controls.Add(Label14, 4, 0)
        OK_POVlayout.Controls.Add(XA_ShutDownTimeAddressBox, 3, 0)
        OK_POVlayout.Controls.Add(Label13, 6, 0)
        OK_POVlayout.Controls.Add(Label8, 8, 0)
        OK_POVlayout.Controls.Add(G2ScalingShutDownTime, 9, 0)
        OK_POVlayout.Controls.Add(Label9, 10, 0)
        OK_POVlayout.Controls.Add(O2ScalingShutDownTime, 11, 0)
        OK_POVlayout.Controls.Add(MaxShutDownTime, 1, 0)
        OK_POVlayout.Dock = DockStyle.Fill
        OK_POVlayout.Location = New Point(1, 165)
        OK_POVlayout.Margin = New Padding(0)
        OK_POVlayout.Name = "OK_POVlayout"
        OK_POVlayout.RowCount = 1
        OK_POVlayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        OK_POVlayout.Size = New Size(922, 40)
        OK_POVlayout.TabIndex = 3
        ' 
        ' Label1
        ' 
        Label1.Dock = DockStyle.Fill
        Label1.Location = New Point(3, 0)
        Label1.Name = "Label1"
        Label1.Size = New Size(141, 40)
        Label1.TabIndex = 12
        Label1.Tag = "LABEL_M_MAXSHUTDOWNTIME"
        Label1.Text = "msdt"
        Label1.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label12
        ' 
        Label12.Dock = DockStyle.Fill
        Label12.Location = New Point(223, 0)
        Label12.Name = "Label12"
        Label12.Size = New Size(141, 40)
        Label12.TabIndex = 2
        Label12.Tag = "TXT216"
        Label12.Text = "pov"
        Label12.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' G1ScalingShutDownTime
        ' 
        G1ScalingShutDownTime.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        G1ScalingShutDownTime.Location = New Point(489, 7)
        G1ScalingShutDownTime.Name = "G1ScalingShutDownTime"
        G1ScalingShutDownTime.Size = New Size(67, 26)
        G1ScalingShutDownTime.TabIndex = 2
        G1ScalingShutDownTime.Tag = "G1ScalingShutDownTime"
        ' 
        ' O1ScalingShutDownTime
        ' 
        O1ScalingShutDownTime.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        O1ScalingShutDownTime.Location = New Point(608, 7)
        O1ScalingShutDownTime.Name = "O1ScalingShutDownTime"
        O1ScalingShutDownTime.Size = New Size(67, 26)
        O1ScalingShutDownTime.TabIndex = 3
        O1ScalingShutDownTime.Tag = "O1ScalingShutDownTime"
        ' 
        ' Label14
        ' 
        Label14.Dock = DockStyle.Fill
        Label14.Location = New Point(443, 0)
        Label14.Name = "Label14"
        Label14.Size = New Size(40, 40)
        Label14.TabIndex = 4
        Label14.Tag = "LABEL_X_G1_SHORT"
        Label14.Text = "g1"
        Label14.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' XA_ShutDownTimeAddressBox
        ' 
        XA_ShutDownTimeAddressBox.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        XA_ShutDownTimeAddressBox.Location = New Point(370, 7)
        XA_ShutDownTimeAddressBox.Name = "XA_ShutDownTimeAddressBox"
        XA_ShutDownTimeAddressBox.Size = New Size(67, 26)
        XA_ShutDownTimeAddressBox.TabIndex = 1
        XA_ShutDownTimeAddressBox.Tag = "XA_ShutDownTimeAddress"
        ' 
        ' Label13
        ' 
        Label13.Dock = DockStyle.Fill
        Label13.Location = New Point(562, 0)
        Label13.Name = "Label13"
        Label13.Size = New Size(40, 40)
        Label13.TabIndex = 6
        Label13.Tag = "LABEL_X_O1_SHORT"
        Label13.Text = "o1"
        Label13.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label8
        ' 
        Label8.Dock = DockStyle.Fill
        Label8.Location = New Point(681, 0)
        Label8.Name = "Label8"
        Label8.Size = New Size(40, 40)
        Label8.TabIndex = 8
        Label8.Tag = "LABEL_X_G2_SHORT"
        Label8.Text = "g2"
        Label8.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' G2ScalingShutDownTime
        ' 
        G2ScalingShutDownTime.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        G2ScalingShutDownTime.Location = New Point(727, 7)
        G2ScalingShutDownTime.Name = "G2ScalingShutDownTime"
        G2ScalingShutDownTime.Size = New Size(67, 26)
        G2ScalingShutDownTime.TabIndex = 4
        G2ScalingShutDownTime.Tag = "G2ScalingShutDownTime"
        ' 
        ' Label9
        ' 
        Label9.Dock = DockStyle.Fill
        Label9.Location = New Point(800, 0)
        Label9.Name = "Label9"
        Label9.Size = New Size(40, 40)
        Label9.TabIndex = 10
        Label9.Tag = "LABEL_X_O2_SHORT"
        Label9.Text = "o2"
        Label9.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' O2ScalingShutDownTime
        ' 
        O2ScalingShutDownTime.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        O2ScalingShutDownTime.Location = New Point(846, 7)
        O2ScalingShutDownTime.Name = "O2ScalingShutDownTime"
        O2ScalingShutDownTime.Size = New Size(73, 26)
        O2ScalingShutDownTime.TabIndex = 5
        O2ScalingShutDownTime.Tag = "O2ScalingShutDownTime"
        ' 
        ' MaxShutDownTime
        ' 
        MaxShutDownTime.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        MaxShutDownTime.Location = New Point(150, 7)
        MaxShutDownTime.Name = "MaxShutDownTime"
        MaxShutDownTime.Size = New Size(67, 26)
        MaxShutDownTime.TabIndex = 0
        MaxShutDownTime.Tag = "MaxShutDownTime"
        ' 
        ' OK_StartByteOrder_Layout
        ' 
        OK_StartByteOrder_Layout.ColumnCount = 3
        OK_StartByteOrder_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        OK_StartByteOrder_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40F))
        OK_StartByteOrder_Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40F))
        OK_StartByteOrder_Layout.Controls.Add(XA_FlashStartAddress, 1, 0)
        OK_StartByteOrder_Layout.Controls.Add(Label22, 0, 0)
        OK_StartByteOrder_Layout.Controls.Add(ByteOrderComboBox, 2, 0)
        OK_StartByteOrder_Layout.Dock = DockStyle.Fill
        OK_StartByteOrder_Layout.Location = New Point(1, 1)
        OK_StartByteOrder_Layout.Margin = New Padding(0)
        OK_StartByteOrder_Layout.Name = "OK_StartByteOrder_Layout"
        OK_StartByteOrder_Layout.RowCount = 1
        OK_StartByteOrder_Layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        OK_StartByteOrder_Layout.Size = New Size(922, 40)
        OK_StartByteOrder_Layout.TabIndex = 0
        ' 
        ' XA_FlashStartAddress
        ' 
        XA_FlashStartAddress.Anchor = AnchorStyles.Left
        XA_FlashStartAddress.Location = New Point(187, 7)
        XA_FlashStartAddress.Name = "XA_FlashStartAddress"
        XA_FlashStartAddress.Size = New Size(214, 26)
        XA_FlashStartAddress.TabIndex = 0
        XA_FlashStartAddress.Tag = "XA_FlashStartAddress"
        ' 
        ' Label22
        ' 
        Label22.Dock = DockStyle.Fill
        Label22.Location = New Point(3, 0)
        Label22.Name = "Label22"
        Label22.Size = New Size(178, 40)
        Label22.TabIndex = 8
        Label22.Tag = "TXT200"
        Label22.Text = "start"
        Label22.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ByteOrderComboBox
        ' 
        ByteOrderComboBox.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ByteOrderComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ByteOrderComboBox.FormattingEnabled = True
        ByteOrderComboBox.Items.AddRange(New Object() {"MSB-LSB", "LSB-MSB"})
        ByteOrderComboBox.Location = New Point(555, 6)
        ByteOrderComboBox.Name = "ByteOrderComboBox"
        ByteOrderComboBox.Size = New Size(364, 28)
        ByteOrderComboBox.TabIndex = 1
        ' 
        ' Tab_Flashing
        ' 
        Tab_Flashing.AttachedControl = TabControlPanel_Flashing
        Tab_Flashing.Name = "Tab_Flashing"
        Tab_Flashing.Text = "FlashingTab"
        ' 
        ' TabControlPanel_SRecord
        ' 
        TabControlPanel_SRecord.Controls.Add(Main_SRecordLayout)
        TabControlPanel_SRecord.DisabledBackColor = Color.Empty
        TabControlPanel_SRecord.Dock = DockStyle.Fill
        TabControlPanel_SRecord.Location = New Point(0, 29)
        TabControlPanel_SRecord.Name = "TabControlPanel_SRecord"
        TabControlPanel_SRecord.Padding = New Padding(3)
        TabControlPanel_SRecord.Size = New Size(947, 418)
        TabControlPanel_SRecord.Style.BackColor1.Color = Color.FromArgb(CByte(142), CByte(179), CByte(231))
        TabControlPanel_SRecord.Style.BackColor2.Color = Color.FromArgb(CByte(223), CByte(237), CByte(254))
        TabControlPanel_SRecord.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        TabControlPanel_SRecord.Style.BorderColor.Color = Color.FromArgb(CByte(59), CByte(97), CByte(156))
        TabControlPanel_SRecord.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Bottom
        TabControlPanel_SRecord.Style.GradientAngle = 90
        TabControlPanel_SRecord.TabIndex = 17
        TabControlPanel_SRecord.TabItem = Tab_SRecord
        ' 
        ' Main_SRecordLayout
        ' 
        Main_SRecordLayout.ColumnCount = 1
        Main_SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        Main_SRecordLayout.Controls.Add(SRecord_GroupBox, 0, 0)
        Main_SRecordLayout.Dock = DockStyle.Fill
        Main_SRecordLayout.Location = New Point(3, 3)
        Main_SRecordLayout.Name = "Main_SRecordLayout"
        Main_SRecordLayout.RowCount = 1
        Main_SRecordLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        Main_SRecordLayout.Size = New Size(941, 412)
        Main_SRecordLayout.TabIndex = 5
        ' 
        ' SRecord_GroupBox
        ' 
        SRecord_GroupBox.Controls.Add(SRecordLayout)
        SRecord_GroupBox.Dock = DockStyle.Fill
        SRecord_GroupBox.Location = New Point(3, 3)
        SRecord_GroupBox.Name = "SRecord_GroupBox"
        SRecord_GroupBox.Padding = New Padding(3, 10, 3, 3)
        SRecord_GroupBox.Size = New Size(935, 406)
        SRecord_GroupBox.TabIndex = 4
        SRecord_GroupBox.TabStop = False
        SRecord_GroupBox.Tag = "FRAME_MM_SRecordSection"
        SRecord_GroupBox.Text = "SRecord"
        ' 
        ' SRecordLayout
        ' 
        SRecordLayout.ColumnCount = 7
        SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33332F))
        SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33334F))
        SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        SRecordLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100F))
        SRecordLayout.ColumnStyles.Add(New ColumnStyle())
        SRecordLayout.Controls.Add(SRecordStartAddress, 1, 0)
        SRecordLayout.Controls.Add(SRecordMaxSize, 3, 0)
        SRecordLayout.Controls.Add(Label2, 0, 0)
        SRecordLayout.Controls.Add(Label3, 2, 0)
        SRecordLayout.Controls.Add(Label4, 4, 0)
        SRecordLayout.Controls.Add(SRecordFill, 5, 0)
        SRecordLayout.Controls.Add(AutomaticallyCreateS19CopyOfHdrCptFile, 6, 0)
        SRecordLayout.Dock = DockStyle.Fill
        SRecordLayout.Location = New Point(3, 29)
        SRecordLayout.Name = "SRecordLayout"
        SRecordLayout.RowCount = 2
        SRecordLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        SRecordLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        SRecordLayout.Size = New Size(929, 374)
        SRecordLayout.TabIndex = 0
        ' 
        ' SRecordStartAddress
        ' 
        SRecordStartAddress.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SRecordStartAddress.Location = New Point(154, 7)
        SRecordStartAddress.Name = "SRecordStartAddress"
        SRecordStartAddress.Size = New Size(144, 26)
        SRecordStartAddress.TabIndex = 0
        SRecordStartAddress.Tag = "SRecordStartAddress"
        ' 
        ' SRecordMaxSize
        ' 
        SRecordMaxSize.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SRecordMaxSize.Location = New Point(456, 7)
        SRecordMaxSize.Name = "SRecordMaxSize"
        SRecordMaxSize.Size = New Size(144, 26)
        SRecordMaxSize.TabIndex = 1
        SRecordMaxSize.Tag = "SRecordMaxSize"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Dock = DockStyle.Fill
        Label2.Location = New Point(3, 0)
        Label2.Name = "Label2"
        Label2.Size = New Size(145, 40)
        Label2.TabIndex = 2
        Label2.Tag = "LABEL_MM_SRecordStartAddress"
        Label2.Text = "SRSA"
        Label2.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Dock = DockStyle.Fill
        Label3.Location = New Point(304, 0)
        Label3.Name = "Label3"
        Label3.Size = New Size(146, 40)
        Label3.TabIndex = 3
        Label3.Tag = "LABEL_MM_SRecordMaxSize"
        Label3.Text = "SRMS"
        Label3.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Dock = DockStyle.Fill
        Label4.Location = New Point(606, 0)
        Label4.Name = "Label4"
        Label4.Size = New Size(146, 40)
        Label4.TabIndex = 4
        Label4.Tag = "LABEL_MM_SRecordFill"
        Label4.Text = "SRFILL"
        Label4.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' SRecordFill
        ' 
        SRecordFill.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SRecordFill.Location = New Point(758, 7)
        SRecordFill.MaxLength = 4
        SRecordFill.Name = "SRecordFill"
        SRecordFill.Size = New Size(94, 26)
        SRecordFill.TabIndex = 5
        SRecordFill.Tag = "SRecordFill"
        ' 
        ' AutomaticallyCreateS19CopyOfHdrCptFile
        ' 
        AutomaticallyCreateS19CopyOfHdrCptFile.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        AutomaticallyCreateS19CopyOfHdrCptFile.AutoSize = True
        AutomaticallyCreateS19CopyOfHdrCptFile.CheckAlign = ContentAlignment.MiddleRight
        AutomaticallyCreateS19CopyOfHdrCptFile.Location = New Point(858, 8)
        AutomaticallyCreateS19CopyOfHdrCptFile.Name = "AutomaticallyCreateS19CopyOfHdrCptFile"
        AutomaticallyCreateS19CopyOfHdrCptFile.Size = New Size(68, 24)
        AutomaticallyCreateS19CopyOfHdrCptFile.TabIndex = 6
        AutomaticallyCreateS19CopyOfHdrCptFile.Tag = "CHECK_AUTO_SRecord"
        AutomaticallyCreateS19CopyOfHdrCptFile.Text = "auto"
        AutomaticallyCreateS19CopyOfHdrCptFile.TextAlign = ContentAlignment.MiddleRight
        AutomaticallyCreateS19CopyOfHdrCptFile.UseVisualStyleBackColor = True
        ' 
        ' Tab_SRecord
        ' 
        Tab_SRecord.AttachedControl = TabControlPanel_SRecord
        Tab_SRecord.Name = "Tab_SRecord"
        Tab_SRecord.Text = "MSRecordTab"
        ' 
        ' MemoryAreaMenu
        ' 
        MemoryAreaMenu.GripStyle = ToolStripGripStyle.Hidden
        MemoryAreaMenu.ImageScalingSize = New Size(24, 24)
        MemoryAreaMenu.Items.AddRange(New ToolStripItem() {AddMemoryArea, DeleteMemoryArea})
        MemoryAreaMenu.Location = New Point(0, 0)
        MemoryAreaMenu.Name = "MemoryAreaMenu"
        MemoryAreaMenu.Size = New Size(953, 35)
        MemoryAreaMenu.TabIndex = 8
        MemoryAreaMenu.Text = "ToolStrip1"
        ' 
        ' AddMemoryArea
        ' 
        AddMemoryArea.DisplayStyle = ToolStripItemDisplayStyle.Image
        AddMemoryArea.Image = My.Resources.Resources.aggiunta
        AddMemoryArea.ImageScaling = ToolStripItemImageScaling.None
        AddMemoryArea.ImageTransparentColor = Color.Magenta
        AddMemoryArea.Name = "AddMemoryArea"
        AddMemoryArea.Size = New Size(34, 30)
        ' 
        ' DeleteMemoryArea
        ' 
        DeleteMemoryArea.DisplayStyle = ToolStripItemDisplayStyle.Image
        DeleteMemoryArea.Image = My.Resources.Resources.Elimina
        DeleteMemoryArea.ImageScaling = ToolStripItemImageScaling.None
        DeleteMemoryArea.ImageTransparentColor = Color.Magenta
        DeleteMemoryArea.Name = "DeleteMemoryArea"
        DeleteMemoryArea.Size = New Size(34, 30)
        ' 
        ' DowloadParLayout
        ' 
        DowloadParLayout.ColumnCount = 5
        DowloadParLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        DowloadParLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15F))
        DowloadParLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20F))
        DowloadParLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 35F))
        DowloadParLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 10F))
        DowloadParLayout.Controls.Add(Label18, 0, 0)
        DowloadParLayout.Controls.Add(OutputMode, 4, 0)
        DowloadParLayout.Controls.Add(MaxDownloadBuffer, 1, 0)
        DowloadParLayout.Controls.Add(Label23, 3, 0)
        DowloadParLayout.Controls.Add(Comparison, 2, 0)
        DowloadParLayout.Dock = DockStyle.Fill
        DowloadParLayout.Location = New Point(3, 16)
        DowloadParLayout.Margin = New Padding(0)
        DowloadParLayout.Name = "DowloadParLayout"
        DowloadParLayout.RowCount = 2
        DowloadParLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        DowloadParLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        DowloadParLayout.Size = New Size(933, 55)
        DowloadParLayout.TabIndex = 3
        ' 
        ' Label18
        ' 
        Label18.Dock = DockStyle.Fill
        Label18.Location = New Point(3, 0)
        Label18.Name = "Label18"
        Label18.Size = New Size(180, 40)
        Label18.TabIndex = 2
        Label18.Tag = "TXT227"
        Label18.Text = "maxdownloadbuffer"
        Label18.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' OutputMode
        ' 
        OutputMode.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        OutputMode.Location = New Point(840, 7)
        OutputMode.Name = "OutputMode"
        OutputMode.Size = New Size(90, 26)
        OutputMode.TabIndex = 2
        OutputMode.Tag = "OutputMode"
        ' 
        ' MaxDownloadBuffer
        ' 
        MaxDownloadBuffer.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        MaxDownloadBuffer.Location = New Point(189, 7)
        MaxDownloadBuffer.Name = "MaxDownloadBuffer"
        MaxDownloadBuffer.Size = New Size(133, 26)
        MaxDownloadBuffer.TabIndex = 0
        MaxDownloadBuffer.Tag = "MaxDownloadBuffer"
        ' 
        ' Label23
        ' 
        Label23.Dock = DockStyle.Fill
        Label23.Location = New Point(514, 0)
        Label23.Name = "Label23"
        Label23.Size = New Size(320, 40)
        Label23.TabIndex = 6
        Label23.Tag = "TXT229"
        Label23.Text = "outputmode"
        Label23.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Comparison
        ' 
        Comparison.CheckAlign = ContentAlignment.MiddleRight
        Comparison.Dock = DockStyle.Fill
        Comparison.Location = New Point(328, 3)
        Comparison.Name = "Comparison"
        Comparison.Size = New Size(180, 34)
        Comparison.TabIndex = 1
        Comparison.Tag = "TXT228"
        Comparison.Text = "Comparison"
        Comparison.TextAlign = ContentAlignment.MiddleRight
        Comparison.UseVisualStyleBackColor = True
        ' 
        ' TableLayoutPanel5
        ' 
        TableLayoutPanel5.ColumnCount = 2
        TableLayoutPanel5.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16F))
        TableLayoutPanel5.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 84F))
        TableLayoutPanel5.Controls.Add(Label17, 0, 0)
        TableLayoutPanel5.Dock = DockStyle.Fill
        TableLayoutPanel5.Location = New Point(0, 0)
        TableLayoutPanel5.Margin = New Padding(0)
        TableLayoutPanel5.Name = "TableLayoutPanel5"
        TableLayoutPanel5.RowCount = 1
        TableLayoutPanel5.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TableLayoutPanel5.Size = New Size(200, 100)
        TableLayoutPanel5.TabIndex = 0
        ' 
        ' Label17
        ' 
        Label17.Dock = DockStyle.Fill
        Label17.Location = New Point(3, 0)
        Label17.Name = "Label17"
        Label17.Size = New Size(26, 100)
        Label17.TabIndex = 0
        Label17.Tag = "LABEL_MM_DESCRIPTION"
        Label17.Text = "des"
        Label17.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TextBox1
        ' 
        TextBox1.Dock = DockStyle.Fill
        TextBox1.Location = New Point(135, 3)
        TextBox1.Name = "TextBox1"
        TextBox1.Size = New Size(692, 26)
        TextBox1.TabIndex = 1
        TextBox1.Tag = "Description"
        ' 
        ' Memory_Control
        ' 
        AutoScaleMode = AutoScaleMode.None
        AutoSize = True
        BackColor = Color.Transparent
        Controls.Add(MainGroup)
        Margin = New Padding(0)
        Name = "Memory_Control"
        Size = New Size(953, 729)
        MainGroup.ResumeLayout(False)
        MainLayout.ResumeLayout(False)
        MainLayout.PerformLayout()
        GridDetailsSplitter.Panel1.ResumeLayout(False)
        GridDetailsSplitter.Panel2.ResumeLayout(False)
        DirectCast(GridDetailsSplitter, ComponentModel.ISupportInitialize).EndInit()
        GridDetailsSplitter.ResumeLayout(False)
        LyoutGridProgrammazioni.ResumeLayout(False)
        DirectCast(MemoryMapDataGrid, ComponentModel.ISupportInitialize).EndInit()
        DirectCast(TabControl_Main_Container, ComponentModel.ISupportInitialize).EndInit()
        TabControl_Main_Container.ResumeLayout(False)
        TabControlPanel_Main.ResumeLayout(False)
        MainTab_OverallLayout.ResumeLayout(False)
        MainTab_Main_GroupBox.ResumeLayout(False)
        MainTab_Main_GroupBox.PerformLayout()
        MainTab_Main_Panel.ResumeLayout(False)
        Main_MainLayout.ResumeLayout(False)
        MainTab_IDAndProgrammingTypeLayout.ResumeLayout(False)
        MainTab_IDAndProgrammingTypeLayout.PerformLayout()
        MainTab_CalibrationTypeAndAttributesLayout.ResumeLayout(False)
        DesLayout.ResumeLayout(False)
        DesLayout.PerformLayout()
        TabControlPanel_MainCalibrationParameters.ResumeLayout(False)
        Main_CalibrationParametersLayout.ResumeLayout(False)
        MainCalibrationParametersGroup.ResumeLayout(False)
        TableLayoutPanel7.ResumeLayout(False)
        learnGB.ResumeLayout(False)
        DirectCast(LearnDataGrid, ComponentModel.ISupportInitialize).EndInit()
        TabControlPanel_CalibrationEdit.ResumeLayout(False)
        TabControlPanel_CalibrationEdit_Layout.ResumeLayout(False)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox.ResumeLayout(False)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout.ResumeLayout(False)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.ResumeLayout(False)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_LayOutIndirizzi.PerformLayout()
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.ResumeLayout(False)
        TabControlPanel_CalibrationEdit_Layout_Address_GroupBox_IndirizziLetturaEditazione_Layout_PagePauseReadonly.PerformLayout()
        page_layout.ResumeLayout(False)
        page_layout.PerformLayout()
        Pause_Layout.ResumeLayout(False)
        Pause_Layout.PerformLayout()
        TabControlPanel_Flashing.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout.ResumeLayout(False)
        NK_FlashCode_layout.ResumeLayout(False)
        NK_FlashCode_layout.PerformLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplication_Layout.PerformLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.ResumeLayout(False)
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_NewKernelPanel_Layout_ExternalApplicationParameters_Layout.PerformLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_ApplicationPanel.ResumeLayout(False)
        AP_layout.ResumeLayout(False)
        ResetLayout.ResumeLayout(False)
        ResetLayout.PerformLayout()
        IndirizziTrasmissioneCalibrazione_layout.ResumeLayout(False)
        FlashingAddressLayout.ResumeLayout(False)
        FlashingAddressLayout.PerformLayout()
        TableLayoutPanel9.ResumeLayout(False)
        TableLayoutPanel10.ResumeLayout(False)
        TableLayoutPanel10.PerformLayout()
        TableLayoutPanel11.ResumeLayout(False)
        TableLayoutPanel11.PerformLayout()
        TabControlPanel_Flashing_MainLayout_GroupBox_Panel_Layout_OldKernelPanel.ResumeLayout(False)
        OK_layout.ResumeLayout(False)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        OK_OPZlayout.ResumeLayout(False)
        OK_OPZlayout.PerformLayout()
        OK_sendaddresslayout.ResumeLayout(False)
        OK_sendaddresslayout.PerformLayout()
        OK_generaldata_layout.ResumeLayout(False)
        OK_generaldata_layout.PerformLayout()
        OK_POVlayout.ResumeLayout(False)
        OK_POVlayout.PerformLayout()
        OK_StartByteOrder_Layout.ResumeLayout(False)
        OK_StartByteOrder_Layout.PerformLayout()
        TabControlPanel_SRecord.ResumeLayout(False)
        Main_SRecordLayout.ResumeLayout(False)
        SRecord_GroupBox.ResumeLayout(False)
        SRecordLayout.ResumeLayout(False)
        SRecordLayout.PerformLayout()
        MemoryAreaMenu.ResumeLayout(False)
        MemoryAreaMenu.PerformLayout()
        DowloadParLayout.ResumeLayout(False)
        DowloadParLayout.PerformLayout()
        TableLayoutPanel5.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
End Namespace
