Namespace CanIdEditor
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FontChooser As System.Windows.Forms.FontDialog

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeviceEditorForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Toolbarmain = New System.Windows.Forms.ToolStrip()
        BackToDeviceList = New System.Windows.Forms.ToolStripMenuItem()
        validaIstantaneo = New System.Windows.Forms.ToolStripMenuItem()
        salvaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ASAP2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        HTMLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        ExpertMode = New System.Windows.Forms.ToolStripMenuItem()
        SpecialFunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        TestButton = New System.Windows.Forms.ToolStripButton()
        TopProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        TopMessage = New System.Windows.Forms.ToolStripLabel()
        OpenDialog = New System.Windows.Forms.OpenFileDialog()
        SaveDialog = New System.Windows.Forms.SaveFileDialog()
        FontChooser = New System.Windows.Forms.FontDialog()
        Panel1 = New System.Windows.Forms.Panel()
        MainTabs = New System.Windows.Forms.TabControl()
        TabPageGeneral = New System.Windows.Forms.TabPage()
        ContenitorePrimaPagina = New System.Windows.Forms.TableLayoutPanel()
        TopLayout = New System.Windows.Forms.TableLayoutPanel()
        GroupDesc = New System.Windows.Forms.GroupBox()
        ModificaDes = New System.Windows.Forms.Button()
        DescrizioneDiTabCan = New System.Windows.Forms.TextBox()
        ByteOrderGroup = New System.Windows.Forms.GroupBox()
        xSBLayout = New System.Windows.Forms.TableLayoutPanel()
        MSBLSB = New System.Windows.Forms.RadioButton()
        LSBMSB = New System.Windows.Forms.RadioButton()
        IgnoreByteOrderForHexAndBin = New System.Windows.Forms.CheckBox()
        CommunicationGroup = New System.Windows.Forms.GroupBox()
        ContenitoreIDCAN1 = New System.Windows.Forms.TableLayoutPanel()
        IDListLayout = New System.Windows.Forms.TableLayoutPanel()
        IDGrid = New System.Windows.Forms.DataGridView()
        APP_ELVENO_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        APP_PC_ECU = New System.Windows.Forms.DataGridViewTextBoxColumn()
        APP_ECU_PC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        KernelPcEcuColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        KernelEcuPcColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        IDCommandLayout = New System.Windows.Forms.TableLayoutPanel()
        RemoveID = New System.Windows.Forms.Button()
        AddID = New System.Windows.Forms.Button()
        ContenitoreIDCAN2 = New System.Windows.Forms.TableLayoutPanel()
        GruppoCanidsApplicativo = New System.Windows.Forms.GroupBox()
        LineBitrateIdLayout = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        LabelDataBitrate_App = New System.Windows.Forms.Label()
        DataBitRate_App = New System.Windows.Forms.ComboBox()
        LayoutExtendedID_App = New System.Windows.Forms.TableLayoutPanel()
        Label6 = New System.Windows.Forms.Label()
        CANFRAMEFORMATLIST_APP = New System.Windows.Forms.ComboBox()
        TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel()
        Label5 = New System.Windows.Forms.Label()
        Line_App = New System.Windows.Forms.ComboBox()
        TableLayoutPanel18 = New System.Windows.Forms.TableLayoutPanel()
        LabelBitrateApp = New System.Windows.Forms.Label()
        BitRate_App = New System.Windows.Forms.ComboBox()
        TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        LabelIndcanbaseLabel_PC_ECU = New System.Windows.Forms.Label()
        CanIDBaseToEcu_App = New System.Windows.Forms.TextBox()
        TableLayoutPanel15 = New System.Windows.Forms.TableLayoutPanel()
        LabelIndcanbaseLabel_ECU_PC = New System.Windows.Forms.Label()
        CanIDBaseToPC_App = New System.Windows.Forms.TextBox()
        TableLayout_ID_ELVENO = New System.Windows.Forms.TableLayoutPanel()
        ELVENO_id_label = New System.Windows.Forms.Label()
        CanAdrBox = New System.Windows.Forms.TextBox()
        ConfirmButton = New System.Windows.Forms.Button()
        GruppoCanidsKernel = New System.Windows.Forms.GroupBox()
        LineBitrateIdLayout_Kernel = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel16 = New System.Windows.Forms.TableLayoutPanel()
        LabelDataBitrate_Kernel = New System.Windows.Forms.Label()
        DataBitRate_Kernel = New System.Windows.Forms.ComboBox()
        TableLayoutPanel12 = New System.Windows.Forms.TableLayoutPanel()
        EcuInfoBox = New System.Windows.Forms.TextBox()
        EcuInfoLabel = New System.Windows.Forms.Label()
        TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        FrameDelayBox = New System.Windows.Forms.TextBox()
        ProtocolTypeLabel = New System.Windows.Forms.Label()
        FrameDelayLabel = New System.Windows.Forms.Label()
        ProtocolTypeBox = New System.Windows.Forms.TextBox()
        TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        KernelIdLabel = New System.Windows.Forms.Label()
        KernelIdBox = New System.Windows.Forms.TextBox()
        TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        LabelIndcanbaseLabel_ECU_PC_K = New System.Windows.Forms.Label()
        CanIDBaseToPC_Kernel = New System.Windows.Forms.TextBox()
        TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        LabelBitrateKernel = New System.Windows.Forms.Label()
        BitRate_Kernel = New System.Windows.Forms.ComboBox()
        TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        CanIDBaseToEcu_Kernel = New System.Windows.Forms.TextBox()
        LabelIndcanbaseLabel_PC_ECU_K = New System.Windows.Forms.Label()
        TableLayoutPanel19 = New System.Windows.Forms.TableLayoutPanel()
        Label8 = New System.Windows.Forms.Label()
        Line_Kernel = New System.Windows.Forms.ComboBox()
        TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        KernelCombo = New System.Windows.Forms.ComboBox()
        LayoutExtendedID_Kernel = New System.Windows.Forms.TableLayoutPanel()
        Label7 = New System.Windows.Forms.Label()
        CANFRAMEFORMATLIST_KER = New System.Windows.Forms.ComboBox()
        TranslationGroup = New System.Windows.Forms.GroupBox()
        TranslationPanel = New System.Windows.Forms.TableLayoutPanel()
        TranslationPicture = New System.Windows.Forms.PictureBox()
        TraslationOptionsLayout = New System.Windows.Forms.TableLayoutPanel()
        TranslationOptionsPanel = New System.Windows.Forms.Panel()
        bottomoptionslayout = New System.Windows.Forms.TableLayoutPanel()
        TranslationEnabled = New System.Windows.Forms.RadioButton()
        TranslationDisabled = New System.Windows.Forms.RadioButton()
        TabPageELF = New System.Windows.Forms.TabPage()
        ContenitorePaginaELF = New System.Windows.Forms.TableLayoutPanel()
        ELFGroup = New System.Windows.Forms.GroupBox()
        ElfMainDataLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Panel16 = New System.Windows.Forms.Panel()
        CambiaVariabileID = New System.Windows.Forms.Button()
        Panel19 = New System.Windows.Forms.Panel()
        ButtonLoadElf = New System.Windows.Forms.Button()
        ButtonElfOriented = New System.Windows.Forms.Button()
        ELFValidationGroup = New System.Windows.Forms.GroupBox()
        InclusionsGroup = New System.Windows.Forms.GroupBox()
        TableLayoutPanel17 = New System.Windows.Forms.TableLayoutPanel()
        IncludedAddressRanges = New System.Windows.Forms.TextBox()
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION = New System.Windows.Forms.Label()
        useIncludedAddresses = New System.Windows.Forms.CheckBox()
        ExclusionsGroup = New System.Windows.Forms.GroupBox()
        ExclusionsLayout = New System.Windows.Forms.TableLayoutPanel()
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION = New System.Windows.Forms.Label()
        ExcludedPrefixes = New System.Windows.Forms.TextBox()
        ElfValidationLayout = New System.Windows.Forms.TableLayoutPanel()
        StatoELF = New System.Windows.Forms.Label()
        Panel3 = New System.Windows.Forms.Panel()
        AutomaticValidationIsEnabledDuringCurrentSession = New System.Windows.Forms.CheckBox()
        Panel2 = New System.Windows.Forms.Panel()
        AutomaticValidationIsRequiredByUser = New System.Windows.Forms.CheckBox()
        LABEL_V_LASTVALIDATIONRESULT = New System.Windows.Forms.Label()
        Panel4 = New System.Windows.Forms.Panel()
        LABEL_V_ENABLEAUTOVALIDATION = New System.Windows.Forms.Label()
        Panel5 = New System.Windows.Forms.Panel()
        LABEL_V_VALIDATIONISENABLED = New System.Windows.Forms.Label()
        ElfMainDataLayout = New System.Windows.Forms.TableLayoutPanel()
        Panel13 = New System.Windows.Forms.Panel()
        ElfIdBox = New System.Windows.Forms.TextBox()
        Panel12 = New System.Windows.Forms.Panel()
        Label4 = New System.Windows.Forms.Label()
        Panel10 = New System.Windows.Forms.Panel()
        TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        ElfStringIDSize = New System.Windows.Forms.TextBox()
        ElfStringIDNameBox = New System.Windows.Forms.TextBox()
        ElfStringIDAddress = New System.Windows.Forms.TextBox()
        Panel9 = New System.Windows.Forms.Panel()
        Label26 = New System.Windows.Forms.Label()
        Panel7 = New System.Windows.Forms.Panel()
        TableLayout_ELFName_ELFDate = New System.Windows.Forms.TableLayoutPanel()
        ELFDateBox = New System.Windows.Forms.TextBox()
        ElfNameBox = New System.Windows.Forms.TextBox()
        Panel6 = New System.Windows.Forms.Panel()
        Label3 = New System.Windows.Forms.Label()
        TabPageScalings = New System.Windows.Forms.TabPage()
        Scalings_Sfondo = New System.Windows.Forms.Panel()
        TabPageIncrements = New System.Windows.Forms.TabPage()
        Increments_Sfondo = New System.Windows.Forms.Panel()
        TabPageGroups = New System.Windows.Forms.TabPage()
        Groups_Sfondo = New System.Windows.Forms.Panel()
        TabPageChannels = New System.Windows.Forms.TabPage()
        Channels_Sfondo = New System.Windows.Forms.Panel()
        TabPageVirtualChannels = New System.Windows.Forms.TabPage()
        VirtualChannels_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrations = New System.Windows.Forms.TabPage()
        TabCalibrationsObjects = New System.Windows.Forms.TabControl()
        TabPageCalibrationTypes = New System.Windows.Forms.TabPage()
        Types_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationLimits = New System.Windows.Forms.TabPage()
        Limits_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationFormulas = New System.Windows.Forms.TabPage()
        Formulas_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationValues = New System.Windows.Forms.TabPage()
        Values_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationCurves = New System.Windows.Forms.TabPage()
        Curves_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationMaps = New System.Windows.Forms.TabPage()
        Maps_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationCuboids = New System.Windows.Forms.TabPage()
        Cuboids_Sfondo = New System.Windows.Forms.Panel()
        TabPageCalibrationSharedAxes = New System.Windows.Forms.TabPage()
        SharedAxes_Sfondo = New System.Windows.Forms.Panel()
        TabPageMemoryMap = New System.Windows.Forms.TabPage()
        MainLayOut = New System.Windows.Forms.TableLayoutPanel()
        Info = New System.Windows.Forms.StatusStrip()
        UsedMemory = New System.Windows.Forms.ToolStripStatusLabel()
        GeneralProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Label24 = New System.Windows.Forms.Label()
        TextBox2 = New System.Windows.Forms.TextBox()
        GroupBox1 = New System.Windows.Forms.GroupBox()
        TextBox1 = New System.Windows.Forms.TextBox()
        TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Label1 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        SetToolTipComponent(New System.Windows.Forms.ToolTip(_components))
        SetValuesSource(New System.Windows.Forms.BindingSource(_components))
        SetTypesSource(New System.Windows.Forms.BindingSource(_components))
        SetScalingsSource(New System.Windows.Forms.BindingSource(_components))
        SetIncrementsSource(New System.Windows.Forms.BindingSource(_components))
        SetGroupsSource(New System.Windows.Forms.BindingSource(_components))
        SetLimitsSource(New System.Windows.Forms.BindingSource(_components))
        SetFormulasSource(New System.Windows.Forms.BindingSource(_components))
        SetCurvesSource(New System.Windows.Forms.BindingSource(_components))
        SetMapsSource(New System.Windows.Forms.BindingSource(_components))
        SetCuboidsSource(New System.Windows.Forms.BindingSource(_components))
        SetChannelsSource(New System.Windows.Forms.BindingSource(_components))
        SetMemoryMapSource(New System.Windows.Forms.BindingSource(_components))
        SetMemoryDownloadSource(New System.Windows.Forms.BindingSource(_components))
        SetCalibrationBindingSource(New System.Windows.Forms.BindingSource(_components))
        SetIdListBindingSource(New System.Windows.Forms.BindingSource(_components))
        SetMainTimer(New System.Windows.Forms.Timer(_components))
        Toolbarmain.SuspendLayout()
        Panel1.SuspendLayout()
        MainTabs.SuspendLayout()
        TabPageGeneral.SuspendLayout()
        ContenitorePrimaPagina.SuspendLayout()
        TopLayout.SuspendLayout()
        GroupDesc.SuspendLayout()
        ByteOrderGroup.SuspendLayout()
        xSBLayout.SuspendLayout()
        CommunicationGroup.SuspendLayout()
        ContenitoreIDCAN1.SuspendLayout()
        IDListLayout.SuspendLayout()
        CType(IDGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        IDCommandLayout.SuspendLayout()
        ContenitoreIDCAN2.SuspendLayout()
        GruppoCanidsApplicativo.SuspendLayout()
        LineBitrateIdLayout.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        LayoutExtendedID_App.SuspendLayout()
        TableLayoutPanel13.SuspendLayout()
        TableLayoutPanel18.SuspendLayout()
        TableLayoutPanel14.SuspendLayout()
        TableLayoutPanel15.SuspendLayout()
        TableLayout_ID_ELVENO.SuspendLayout()
        GruppoCanidsKernel.SuspendLayout()
        LineBitrateIdLayout_Kernel.SuspendLayout()
        TableLayoutPanel16.SuspendLayout()
        TableLayoutPanel12.SuspendLayout()
        TableLayoutPanel11.SuspendLayout()
        TableLayoutPanel10.SuspendLayout()
        TableLayoutPanel8.SuspendLayout()
        TableLayoutPanel6.SuspendLayout()
        TableLayoutPanel7.SuspendLayout()
        TableLayoutPanel19.SuspendLayout()
        TableLayoutPanel9.SuspendLayout()
        LayoutExtendedID_Kernel.SuspendLayout()
        TranslationGroup.SuspendLayout()
        TranslationPanel.SuspendLayout()
        CType(TranslationPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        TraslationOptionsLayout.SuspendLayout()
        TranslationOptionsPanel.SuspendLayout()
        bottomoptionslayout.SuspendLayout()
        TabPageELF.SuspendLayout()
        ContenitorePaginaELF.SuspendLayout()
        ELFGroup.SuspendLayout()
        ElfMainDataLayout2.SuspendLayout()
        Panel16.SuspendLayout()
        Panel19.SuspendLayout()
        ELFValidationGroup.SuspendLayout()
        InclusionsGroup.SuspendLayout()
        TableLayoutPanel17.SuspendLayout()
        ExclusionsGroup.SuspendLayout()
        ExclusionsLayout.SuspendLayout()
        ElfValidationLayout.SuspendLayout()
        Panel3.SuspendLayout()
        Panel2.SuspendLayout()
        Panel4.SuspendLayout()
        Panel5.SuspendLayout()
        ElfMainDataLayout.SuspendLayout()
        Panel13.SuspendLayout()
        Panel12.SuspendLayout()
        Panel10.SuspendLayout()
        TableLayoutPanel3.SuspendLayout()
        Panel9.SuspendLayout()
        Panel7.SuspendLayout()
        TableLayout_ELFName_ELFDate.SuspendLayout()
        Panel6.SuspendLayout()
        TabPageScalings.SuspendLayout()
        TabPageIncrements.SuspendLayout()
        TabPageGroups.SuspendLayout()
        TabPageChannels.SuspendLayout()
        TabPageVirtualChannels.SuspendLayout()
        TabPageCalibrations.SuspendLayout()
        TabCalibrationsObjects.SuspendLayout()
        TabPageCalibrationTypes.SuspendLayout()
        TabPageCalibrationLimits.SuspendLayout()
        TabPageCalibrationFormulas.SuspendLayout()
        TabPageCalibrationValues.SuspendLayout()
        TabPageCalibrationCurves.SuspendLayout()
        TabPageCalibrationMaps.SuspendLayout()
        TabPageCalibrationCuboids.SuspendLayout()
        TabPageCalibrationSharedAxes.SuspendLayout()
        MainLayOut.SuspendLayout()
        Info.SuspendLayout()
        TableLayoutPanel5.SuspendLayout()
        GroupBox1.SuspendLayout()
        TableLayoutPanel4.SuspendLayout()
        CType(GetValuesSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetTypesSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetScalingsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetIncrementsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetGroupsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetLimitsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetFormulasSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetCurvesSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetMapsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetCuboidsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetChannelsSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetMemoryMapSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetMemoryDownloadSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetCalibrationBindingSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GetIdListBindingSource(), System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Toolbarmain
        '
        Toolbarmain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Toolbarmain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Toolbarmain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {BackToDeviceList, validaIstantaneo, salvaToolStripMenuItem, ASAP2ToolStripMenuItem, HTMLToolStripMenuItem, ExpertMode, SpecialFunctionToolStripMenuItem, TestButton, TopProgressBar, TopMessage})
        Toolbarmain.Location = New System.Drawing.Point(0, 0)
        Toolbarmain.Name = "Toolbarmain"
        Toolbarmain.Size = New System.Drawing.Size(1018, 29)
        Toolbarmain.TabIndex = 0
        Toolbarmain.Tag = "TOOLBAR"
        '
        'BackToDeviceList
        '
        BackToDeviceList.Image = CType(resources.GetObject("BackToDeviceList.Image"), System.Drawing.Image)
        BackToDeviceList.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        BackToDeviceList.Name = "BackToDeviceList"
        BackToDeviceList.Size = New System.Drawing.Size(75, 29)
        BackToDeviceList.Text = "lista"
        '
        'validaIstantaneo
        '
        validaIstantaneo.Image = CType(resources.GetObject("validaIstantaneo.Image"), System.Drawing.Image)
        validaIstantaneo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        validaIstantaneo.Name = "validaIstantaneo"
        validaIstantaneo.Size = New System.Drawing.Size(90, 29)
        validaIstantaneo.Text = "valida"
        '
        'salvaToolStripMenuItem
        '
        salvaToolStripMenuItem.Enabled = False
        salvaToolStripMenuItem.Image = CType(resources.GetObject("salvaToolStripMenuItem.Image"), System.Drawing.Image)
        salvaToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        salvaToolStripMenuItem.Name = "salvaToolStripMenuItem"
        salvaToolStripMenuItem.Size = New System.Drawing.Size(83, 29)
        salvaToolStripMenuItem.Tag = "CMD2"
        salvaToolStripMenuItem.Text = "salva"
        '
        'ASAP2ToolStripMenuItem
        '
        ASAP2ToolStripMenuItem.Image = CType(resources.GetObject("ASAP2ToolStripMenuItem.Image"), System.Drawing.Image)
        ASAP2ToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        ASAP2ToolStripMenuItem.Name = "ASAP2ToolStripMenuItem"
        ASAP2ToolStripMenuItem.Size = New System.Drawing.Size(98, 34)
        ASAP2ToolStripMenuItem.Text = "ASAP2"
        ASAP2ToolStripMenuItem.Visible = False
        '
        'HTMLToolStripMenuItem
        '
        HTMLToolStripMenuItem.Image = My.Resources.html_16
        HTMLToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        HTMLToolStripMenuItem.Name = "HTMLToolStripMenuItem"
        HTMLToolStripMenuItem.Size = New System.Drawing.Size(90, 34)
        HTMLToolStripMenuItem.Text = "HTML"
        HTMLToolStripMenuItem.Visible = False
        '
        'ExpertMode
        '
        ExpertMode.Image = My.Resources.glasses_disable_16
        ExpertMode.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        ExpertMode.Name = "ExpertMode"
        ExpertMode.Size = New System.Drawing.Size(32, 29)
        '
        'SpecialFunctionToolStripMenuItem
        '
        SpecialFunctionToolStripMenuItem.Name = "SpecialFunctionToolStripMenuItem"
        SpecialFunctionToolStripMenuItem.Size = New System.Drawing.Size(130, 34)
        SpecialFunctionToolStripMenuItem.Tag = "BUTTON_SPECIAL_TABLES_MANAGEMENT"
        SpecialFunctionToolStripMenuItem.Text = "Spe Tab Man"
        SpecialFunctionToolStripMenuItem.Visible = False
        '
        'TestButton
        '
        TestButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        TestButton.Image = CType(resources.GetObject("TestButton.Image"), System.Drawing.Image)
        TestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        TestButton.Name = "TestButton"
        TestButton.Size = New System.Drawing.Size(46, 29)
        TestButton.Text = "Test"
        TestButton.Visible = False
        '
        'TopProgressBar
        '
        TopProgressBar.Name = "TopProgressBar"
        TopProgressBar.Size = New System.Drawing.Size(150, 25)
        TopProgressBar.Visible = False
        '
        'TopMessage
        '
        TopMessage.Name = "TopMessage"
        TopMessage.Size = New System.Drawing.Size(19, 25)
        TopMessage.Text = "-"
        TopMessage.Visible = False
        '
        'Panel1
        '
        Panel1.Controls.Add(MainTabs)
        Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Panel1.Location = New System.Drawing.Point(2, 2)
        Panel1.Margin = New System.Windows.Forms.Padding(2)
        Panel1.Name = "Panel1"
        Panel1.Size = New System.Drawing.Size(1014, 743)
        Panel1.TabIndex = 1
        '
        'MainTabs
        '
        MainTabs.Controls.Add(TabPageGeneral)
        MainTabs.Controls.Add(TabPageELF)
        MainTabs.Controls.Add(TabPageScalings)
        MainTabs.Controls.Add(TabPageIncrements)
        MainTabs.Controls.Add(TabPageGroups)
        MainTabs.Controls.Add(TabPageChannels)
        MainTabs.Controls.Add(TabPageVirtualChannels)
        MainTabs.Controls.Add(TabPageCalibrations)
        MainTabs.Controls.Add(TabPageMemoryMap)
        MainTabs.Dock = System.Windows.Forms.DockStyle.Fill
        MainTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        MainTabs.Location = New System.Drawing.Point(0, 0)
        MainTabs.Margin = New System.Windows.Forms.Padding(0)
        MainTabs.Name = "MainTabs"
        MainTabs.SelectedIndex = 0
        MainTabs.Size = New System.Drawing.Size(1014, 743)
        MainTabs.TabIndex = 0
        '
        'TabPageGeneral
        '
        TabPageGeneral.Controls.Add(ContenitorePrimaPagina)
        TabPageGeneral.Location = New System.Drawing.Point(4, 31)
        TabPageGeneral.Margin = New System.Windows.Forms.Padding(2)
        TabPageGeneral.Name = "TabPageGeneral"
        TabPageGeneral.Size = New System.Drawing.Size(1006, 708)
        TabPageGeneral.TabIndex = 0
        TabPageGeneral.Text = "generale"
        TabPageGeneral.UseVisualStyleBackColor = True
        '
        'ContenitorePrimaPagina
        '
        ContenitorePrimaPagina.ColumnCount = 1
        ContenitorePrimaPagina.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ContenitorePrimaPagina.Controls.Add(TopLayout, 0, 0)
        ContenitorePrimaPagina.Controls.Add(ByteOrderGroup, 0, 1)
        ContenitorePrimaPagina.Controls.Add(CommunicationGroup, 0, 2)
        ContenitorePrimaPagina.Controls.Add(TranslationGroup, 0, 3)
        ContenitorePrimaPagina.Dock = System.Windows.Forms.DockStyle.Fill
        ContenitorePrimaPagina.Location = New System.Drawing.Point(0, 0)
        ContenitorePrimaPagina.Margin = New System.Windows.Forms.Padding(0)
        ContenitorePrimaPagina.Name = "ContenitorePrimaPagina"
        ContenitorePrimaPagina.RowCount = 4
        ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        ContenitorePrimaPagina.Size = New System.Drawing.Size(1006, 708)
        ContenitorePrimaPagina.TabIndex = 0
        '
        'TopLayout
        '
        TopLayout.ColumnCount = 1
        TopLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TopLayout.Controls.Add(GroupDesc, 0, 0)
        TopLayout.Dock = System.Windows.Forms.DockStyle.Fill
        TopLayout.Location = New System.Drawing.Point(2, 2)
        TopLayout.Margin = New System.Windows.Forms.Padding(2)
        TopLayout.Name = "TopLayout"
        TopLayout.RowCount = 1
        TopLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TopLayout.Size = New System.Drawing.Size(1002, 66)
        TopLayout.TabIndex = 4
        '
        'GroupDesc
        '
        GroupDesc.Controls.Add(ModificaDes)
        GroupDesc.Controls.Add(DescrizioneDiTabCan)
        GroupDesc.Dock = System.Windows.Forms.DockStyle.Fill
        GroupDesc.Location = New System.Drawing.Point(0, 0)
        GroupDesc.Margin = New System.Windows.Forms.Padding(0)
        GroupDesc.Name = "GroupDesc"
        GroupDesc.Padding = New System.Windows.Forms.Padding(2)
        GroupDesc.Size = New System.Drawing.Size(1002, 66)
        GroupDesc.TabIndex = 0
        GroupDesc.TabStop = False
        GroupDesc.Tag = "GROUP_DESCRIPTION"
        GroupDesc.Text = "des"
        '
        'ModificaDes
        '
        ModificaDes.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ModificaDes.BackColor = System.Drawing.Color.Transparent
        ModificaDes.Location = New System.Drawing.Point(714, 16)
        ModificaDes.Margin = New System.Windows.Forms.Padding(2)
        ModificaDes.Name = "ModificaDes"
        ModificaDes.Size = New System.Drawing.Size(278, 31)
        ModificaDes.TabIndex = 22
        ModificaDes.Tag = "BUTTON_CHANGEDESCRIPTION"
        ModificaDes.Text = "md"
        ModificaDes.UseVisualStyleBackColor = False
        '
        'DescrizioneDiTabCan
        '
        DescrizioneDiTabCan.AcceptsReturn = True
        DescrizioneDiTabCan.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        DescrizioneDiTabCan.BackColor = System.Drawing.Color.Teal
        DescrizioneDiTabCan.Cursor = System.Windows.Forms.Cursors.IBeam
        DescrizioneDiTabCan.ForeColor = System.Drawing.Color.White
        DescrizioneDiTabCan.Location = New System.Drawing.Point(6, 26)
        DescrizioneDiTabCan.Margin = New System.Windows.Forms.Padding(2)
        DescrizioneDiTabCan.MaxLength = 0
        DescrizioneDiTabCan.Name = "DescrizioneDiTabCan"
        DescrizioneDiTabCan.ReadOnly = True
        DescrizioneDiTabCan.RightToLeft = System.Windows.Forms.RightToLeft.No
        DescrizioneDiTabCan.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        DescrizioneDiTabCan.Size = New System.Drawing.Size(700, 28)
        DescrizioneDiTabCan.TabIndex = 21
        DescrizioneDiTabCan.TabStop = False
        DescrizioneDiTabCan.Text = "---"
        '
        'ByteOrderGroup
        '
        ByteOrderGroup.Controls.Add(xSBLayout)
        ByteOrderGroup.Dock = System.Windows.Forms.DockStyle.Fill
        ByteOrderGroup.Location = New System.Drawing.Point(2, 72)
        ByteOrderGroup.Margin = New System.Windows.Forms.Padding(2)
        ByteOrderGroup.Name = "ByteOrderGroup"
        ByteOrderGroup.Padding = New System.Windows.Forms.Padding(2)
        ByteOrderGroup.Size = New System.Drawing.Size(1002, 56)
        ByteOrderGroup.TabIndex = 0
        ByteOrderGroup.TabStop = False
        ByteOrderGroup.Tag = "BYTEORDERGROUP"
        ByteOrderGroup.Text = "bog"
        '
        'xSBLayout
        '
        xSBLayout.ColumnCount = 4
        xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        xSBLayout.Controls.Add(MSBLSB, 0, 0)
        xSBLayout.Controls.Add(LSBMSB, 2, 0)
        xSBLayout.Controls.Add(IgnoreByteOrderForHexAndBin, 3, 0)
        xSBLayout.Dock = System.Windows.Forms.DockStyle.Fill
        xSBLayout.Location = New System.Drawing.Point(2, 23)
        xSBLayout.Margin = New System.Windows.Forms.Padding(2)
        xSBLayout.Name = "xSBLayout"
        xSBLayout.RowCount = 1
        xSBLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        xSBLayout.Size = New System.Drawing.Size(998, 31)
        xSBLayout.TabIndex = 0
        '
        'MSBLSB
        '
        MSBLSB.AutoSize = True
        MSBLSB.Checked = True
        MSBLSB.Dock = System.Windows.Forms.DockStyle.Fill
        MSBLSB.Location = New System.Drawing.Point(2, 2)
        MSBLSB.Margin = New System.Windows.Forms.Padding(2)
        MSBLSB.Name = "MSBLSB"
        MSBLSB.Size = New System.Drawing.Size(242, 27)
        MSBLSB.TabIndex = 0
        MSBLSB.TabStop = True
        MSBLSB.Tag = "MC_MSBLSB"
        MSBLSB.Text = "ml"
        MSBLSB.UseVisualStyleBackColor = True
        '
        'LSBMSB
        '
        LSBMSB.AutoSize = True
        LSBMSB.Dock = System.Windows.Forms.DockStyle.Fill
        LSBMSB.Location = New System.Drawing.Point(262, 2)
        LSBMSB.Margin = New System.Windows.Forms.Padding(2)
        LSBMSB.Name = "LSBMSB"
        LSBMSB.Size = New System.Drawing.Size(242, 27)
        LSBMSB.TabIndex = 1
        LSBMSB.Tag = "MC_LSBMSB"
        LSBMSB.Text = "lm"
        LSBMSB.UseVisualStyleBackColor = True
        '
        'IgnoreByteOrderForHexAndBin
        '
        IgnoreByteOrderForHexAndBin.AutoSize = True
        IgnoreByteOrderForHexAndBin.Dock = System.Windows.Forms.DockStyle.Fill
        IgnoreByteOrderForHexAndBin.Location = New System.Drawing.Point(508, 2)
        IgnoreByteOrderForHexAndBin.Margin = New System.Windows.Forms.Padding(2)
        IgnoreByteOrderForHexAndBin.Name = "IgnoreByteOrderForHexAndBin"
        IgnoreByteOrderForHexAndBin.Size = New System.Drawing.Size(488, 27)
        IgnoreByteOrderForHexAndBin.TabIndex = 3
        IgnoreByteOrderForHexAndBin.Tag = "MC_IGNOREBYTEORDERFORHEXANDBIN"
        IgnoreByteOrderForHexAndBin.Text = "IBOFHAB"
        IgnoreByteOrderForHexAndBin.UseVisualStyleBackColor = True
        IgnoreByteOrderForHexAndBin.Visible = False
        '
        'CommunicationGroup
        '
        CommunicationGroup.Controls.Add(ContenitoreIDCAN1)
        CommunicationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        CommunicationGroup.Location = New System.Drawing.Point(2, 132)
        CommunicationGroup.Margin = New System.Windows.Forms.Padding(2)
        CommunicationGroup.Name = "CommunicationGroup"
        CommunicationGroup.Padding = New System.Windows.Forms.Padding(2)
        CommunicationGroup.Size = New System.Drawing.Size(1002, 474)
        CommunicationGroup.TabIndex = 1
        CommunicationGroup.TabStop = False
        CommunicationGroup.Tag = "GROUP_COMMUNICATION"
        CommunicationGroup.Text = "CP"
        '
        'ContenitoreIDCAN1
        '
        ContenitoreIDCAN1.ColumnCount = 1
        ContenitoreIDCAN1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ContenitoreIDCAN1.Controls.Add(IDListLayout, 0, 1)
        ContenitoreIDCAN1.Controls.Add(ContenitoreIDCAN2, 0, 0)
        ContenitoreIDCAN1.Dock = System.Windows.Forms.DockStyle.Fill
        ContenitoreIDCAN1.Location = New System.Drawing.Point(2, 23)
        ContenitoreIDCAN1.Margin = New System.Windows.Forms.Padding(2)
        ContenitoreIDCAN1.Name = "ContenitoreIDCAN1"
        ContenitoreIDCAN1.RowCount = 2
        ContenitoreIDCAN1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 280.0!))
        ContenitoreIDCAN1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ContenitoreIDCAN1.Size = New System.Drawing.Size(998, 449)
        ContenitoreIDCAN1.TabIndex = 2
        '
        'IDListLayout
        '
        IDListLayout.ColumnCount = 2
        IDListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        IDListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        IDListLayout.Controls.Add(IDGrid, 1, 0)
        IDListLayout.Controls.Add(IDCommandLayout, 0, 0)
        IDListLayout.Dock = System.Windows.Forms.DockStyle.Fill
        IDListLayout.Location = New System.Drawing.Point(0, 280)
        IDListLayout.Margin = New System.Windows.Forms.Padding(0)
        IDListLayout.Name = "IDListLayout"
        IDListLayout.RowCount = 1
        IDListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        IDListLayout.Size = New System.Drawing.Size(998, 169)
        IDListLayout.TabIndex = 7
        IDListLayout.Visible = False
        '
        'IDGrid
        '
        IDGrid.AllowUserToAddRows = False
        IDGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(224, 224, 224)
        IDGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        IDGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        IDGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {APP_ELVENO_ID, APP_PC_ECU, APP_ECU_PC, KernelPcEcuColumn, KernelEcuPcColumn})
        IDGrid.Dock = System.Windows.Forms.DockStyle.Fill
        IDGrid.Location = New System.Drawing.Point(48, 2)
        IDGrid.Margin = New System.Windows.Forms.Padding(2)
        IDGrid.Name = "IDGrid"
        IDGrid.RowHeadersVisible = False
        IDGrid.RowHeadersWidth = 62
        IDGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        IDGrid.Size = New System.Drawing.Size(948, 165)
        IDGrid.TabIndex = 5
        '
        'APP_ELVENO_ID
        '
        APP_ELVENO_ID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        APP_ELVENO_ID.HeaderText = "app elveno id"
        APP_ELVENO_ID.MinimumWidth = 55
        APP_ELVENO_ID.Name = "APP_ELVENO_ID"
        APP_ELVENO_ID.ReadOnly = True
        APP_ELVENO_ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'APP_PC_ECU
        '
        APP_PC_ECU.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        APP_PC_ECU.FillWeight = 50.0!
        APP_PC_ECU.HeaderText = "app pc ecu"
        APP_PC_ECU.MinimumWidth = 8
        APP_PC_ECU.Name = "APP_PC_ECU"
        APP_PC_ECU.ReadOnly = True
        APP_PC_ECU.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        APP_PC_ECU.Width = 104
        '
        'APP_ECU_PC
        '
        APP_ECU_PC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        APP_ECU_PC.FillWeight = 50.0!
        APP_ECU_PC.HeaderText = "app ecu pc"
        APP_ECU_PC.MinimumWidth = 8
        APP_ECU_PC.Name = "APP_ECU_PC"
        APP_ECU_PC.ReadOnly = True
        APP_ECU_PC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        APP_ECU_PC.Width = 104
        '
        'KernelPcEcuColumn
        '
        KernelPcEcuColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        KernelPcEcuColumn.HeaderText = "ker pc ecu"
        KernelPcEcuColumn.MinimumWidth = 8
        KernelPcEcuColumn.Name = "KER_PC_ECU"
        KernelPcEcuColumn.ReadOnly = True
        KernelPcEcuColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        KernelPcEcuColumn.Width = 99
        '
        'KernelEcuPcColumn
        '
        KernelEcuPcColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        KernelEcuPcColumn.HeaderText = "ker ecu pc"
        KernelEcuPcColumn.MinimumWidth = 8
        KernelEcuPcColumn.Name = "KER_ECU_PC"
        KernelEcuPcColumn.ReadOnly = True
        KernelEcuPcColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        KernelEcuPcColumn.Width = 99
        '
        'IDCommandLayout
        '
        IDCommandLayout.ColumnCount = 1
        IDCommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        IDCommandLayout.Controls.Add(RemoveID, 0, 1)
        IDCommandLayout.Controls.Add(AddID, 0, 0)
        IDCommandLayout.Dock = System.Windows.Forms.DockStyle.Fill
        IDCommandLayout.Location = New System.Drawing.Point(0, 0)
        IDCommandLayout.Margin = New System.Windows.Forms.Padding(0)
        IDCommandLayout.Name = "IDCommandLayout"
        IDCommandLayout.RowCount = 3
        IDCommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        IDCommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        IDCommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        IDCommandLayout.Size = New System.Drawing.Size(46, 169)
        IDCommandLayout.TabIndex = 6
        '
        'RemoveID
        '
        RemoveID.Dock = System.Windows.Forms.DockStyle.Fill
        RemoveID.Enabled = False
        RemoveID.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        RemoveID.Location = New System.Drawing.Point(0, 46)
        RemoveID.Margin = New System.Windows.Forms.Padding(0)
        RemoveID.Name = "RemoveID"
        RemoveID.Size = New System.Drawing.Size(46, 46)
        RemoveID.TabIndex = 1
        RemoveID.Text = "-"
        RemoveID.UseVisualStyleBackColor = True
        '
        'AddID
        '
        AddID.Dock = System.Windows.Forms.DockStyle.Fill
        AddID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        AddID.Location = New System.Drawing.Point(0, 0)
        AddID.Margin = New System.Windows.Forms.Padding(0)
        AddID.Name = "AddID"
        AddID.Size = New System.Drawing.Size(46, 46)
        AddID.TabIndex = 0
        AddID.Text = "+"
        AddID.UseVisualStyleBackColor = True
        '
        'ContenitoreIDCAN2
        '
        ContenitoreIDCAN2.ColumnCount = 2
        ContenitoreIDCAN2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ContenitoreIDCAN2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ContenitoreIDCAN2.Controls.Add(GruppoCanidsApplicativo, 0, 0)
        ContenitoreIDCAN2.Controls.Add(GruppoCanidsKernel, 1, 0)
        ContenitoreIDCAN2.Dock = System.Windows.Forms.DockStyle.Fill
        ContenitoreIDCAN2.Location = New System.Drawing.Point(2, 2)
        ContenitoreIDCAN2.Margin = New System.Windows.Forms.Padding(2)
        ContenitoreIDCAN2.Name = "ContenitoreIDCAN2"
        ContenitoreIDCAN2.RowCount = 1
        ContenitoreIDCAN2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ContenitoreIDCAN2.Size = New System.Drawing.Size(994, 276)
        ContenitoreIDCAN2.TabIndex = 1
        '
        'GruppoCanidsApplicativo
        '
        GruppoCanidsApplicativo.BackColor = System.Drawing.Color.Transparent
        GruppoCanidsApplicativo.Controls.Add(LineBitrateIdLayout)
        GruppoCanidsApplicativo.Dock = System.Windows.Forms.DockStyle.Fill
        GruppoCanidsApplicativo.Location = New System.Drawing.Point(2, 2)
        GruppoCanidsApplicativo.Margin = New System.Windows.Forms.Padding(2)
        GruppoCanidsApplicativo.Name = "GruppoCanidsApplicativo"
        GruppoCanidsApplicativo.Padding = New System.Windows.Forms.Padding(0)
        GruppoCanidsApplicativo.RightToLeft = System.Windows.Forms.RightToLeft.No
        GruppoCanidsApplicativo.Size = New System.Drawing.Size(493, 272)
        GruppoCanidsApplicativo.TabIndex = 23
        GruppoCanidsApplicativo.TabStop = False
        GruppoCanidsApplicativo.Tag = "FRAME0"
        GruppoCanidsApplicativo.Text = "A  id"
        '
        'LineBitrateIdLayout
        '
        LineBitrateIdLayout.ColumnCount = 1
        LineBitrateIdLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        LineBitrateIdLayout.Controls.Add(TableLayoutPanel2, 0, 3)
        LineBitrateIdLayout.Controls.Add(LayoutExtendedID_App, 0, 0)
        LineBitrateIdLayout.Controls.Add(TableLayoutPanel13, 0, 1)
        LineBitrateIdLayout.Controls.Add(TableLayoutPanel18, 0, 2)
        LineBitrateIdLayout.Controls.Add(TableLayoutPanel14, 0, 4)
        LineBitrateIdLayout.Controls.Add(TableLayoutPanel15, 0, 5)
        LineBitrateIdLayout.Controls.Add(TableLayout_ID_ELVENO, 0, 6)
        LineBitrateIdLayout.Controls.Add(ConfirmButton, 0, 8)
        LineBitrateIdLayout.Dock = System.Windows.Forms.DockStyle.Fill
        LineBitrateIdLayout.Location = New System.Drawing.Point(0, 21)
        LineBitrateIdLayout.Margin = New System.Windows.Forms.Padding(2)
        LineBitrateIdLayout.Name = "LineBitrateIdLayout"
        LineBitrateIdLayout.RowCount = 9
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        LineBitrateIdLayout.Size = New System.Drawing.Size(493, 251)
        LineBitrateIdLayout.TabIndex = 29
        '
        'TableLayoutPanel2
        '
        TableLayoutPanel2.ColumnCount = 2
        TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel2.Controls.Add(LabelDataBitrate_App, 0, 0)
        TableLayoutPanel2.Controls.Add(DataBitRate_App, 1, 0)
        TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel2.Location = New System.Drawing.Point(0, 75)
        TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel2.RowCount = 1
        TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel2.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel2.TabIndex = 2
        '
        'LabelDataBitrate_App
        '
        LabelDataBitrate_App.BackColor = System.Drawing.Color.Transparent
        LabelDataBitrate_App.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelDataBitrate_App.ForeColor = System.Drawing.SystemColors.ControlText
        LabelDataBitrate_App.Location = New System.Drawing.Point(2, 0)
        LabelDataBitrate_App.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelDataBitrate_App.Name = "LabelDataBitrate_App"
        LabelDataBitrate_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelDataBitrate_App.Size = New System.Drawing.Size(291, 25)
        LabelDataBitrate_App.TabIndex = 28
        LabelDataBitrate_App.Tag = "DATABITRATE"
        LabelDataBitrate_App.Text = "data bitrate"
        LabelDataBitrate_App.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'DataBitRate_App
        '
        DataBitRate_App.BackColor = System.Drawing.Color.White
        DataBitRate_App.Dock = System.Windows.Forms.DockStyle.Bottom
        DataBitRate_App.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        DataBitRate_App.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        DataBitRate_App.ForeColor = System.Drawing.SystemColors.WindowText
        DataBitRate_App.Items.AddRange(New Object() {"100", "125", "250", "500", "1000", "2000", "5000"})
        DataBitRate_App.Location = New System.Drawing.Point(297, 0)
        DataBitRate_App.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        DataBitRate_App.Name = "DataBitRate_App"
        DataBitRate_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        DataBitRate_App.Size = New System.Drawing.Size(194, 30)
        DataBitRate_App.TabIndex = 1
        '
        'LayoutExtendedID_App
        '
        LayoutExtendedID_App.ColumnCount = 2
        LayoutExtendedID_App.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        LayoutExtendedID_App.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        LayoutExtendedID_App.Controls.Add(Label6, 0, 0)
        LayoutExtendedID_App.Controls.Add(CANFRAMEFORMATLIST_APP, 1, 0)
        LayoutExtendedID_App.Dock = System.Windows.Forms.DockStyle.Fill
        LayoutExtendedID_App.Location = New System.Drawing.Point(0, 0)
        LayoutExtendedID_App.Margin = New System.Windows.Forms.Padding(0)
        LayoutExtendedID_App.Name = "LayoutExtendedID_App"
        LayoutExtendedID_App.RowCount = 1
        LayoutExtendedID_App.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        LayoutExtendedID_App.Size = New System.Drawing.Size(493, 25)
        LayoutExtendedID_App.TabIndex = 0
        LayoutExtendedID_App.Visible = False
        '
        'Label6
        '
        Label6.BackColor = System.Drawing.Color.Transparent
        Label6.Dock = System.Windows.Forms.DockStyle.Bottom
        Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Label6.Location = New System.Drawing.Point(2, 0)
        Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Label6.Name = "Label6"
        Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label6.Size = New System.Drawing.Size(291, 25)
        Label6.TabIndex = 28
        Label6.Tag = "CANFRAMEFORMAT"
        Label6.Text = "-"
        Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CANFRAMEFORMATLIST_APP
        '
        CANFRAMEFORMATLIST_APP.BackColor = System.Drawing.Color.White
        CANFRAMEFORMATLIST_APP.Dock = System.Windows.Forms.DockStyle.Bottom
        CANFRAMEFORMATLIST_APP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        CANFRAMEFORMATLIST_APP.Enabled = False
        CANFRAMEFORMATLIST_APP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        CANFRAMEFORMATLIST_APP.ForeColor = System.Drawing.SystemColors.WindowText
        CANFRAMEFORMATLIST_APP.Location = New System.Drawing.Point(297, 0)
        CANFRAMEFORMATLIST_APP.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        CANFRAMEFORMATLIST_APP.Name = "CANFRAMEFORMATLIST_APP"
        CANFRAMEFORMATLIST_APP.RightToLeft = System.Windows.Forms.RightToLeft.No
        CANFRAMEFORMATLIST_APP.Size = New System.Drawing.Size(194, 30)
        CANFRAMEFORMATLIST_APP.TabIndex = 1
        '
        'TableLayoutPanel13
        '
        TableLayoutPanel13.ColumnCount = 2
        TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel13.Controls.Add(Label5, 0, 0)
        TableLayoutPanel13.Controls.Add(Line_App, 1, 0)
        TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel13.Location = New System.Drawing.Point(0, 25)
        TableLayoutPanel13.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel13.Name = "TableLayoutPanel13"
        TableLayoutPanel13.RowCount = 1
        TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel13.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel13.TabIndex = 1
        '
        'Label5
        '
        Label5.BackColor = System.Drawing.Color.Transparent
        Label5.Dock = System.Windows.Forms.DockStyle.Bottom
        Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Label5.Location = New System.Drawing.Point(2, 0)
        Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Label5.Name = "Label5"
        Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label5.Size = New System.Drawing.Size(291, 25)
        Label5.TabIndex = 28
        Label5.Tag = "LINE"
        Label5.Text = "line"
        Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Line_App
        '
        Line_App.BackColor = System.Drawing.Color.White
        Line_App.Dock = System.Windows.Forms.DockStyle.Bottom
        Line_App.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Line_App.Enabled = False
        Line_App.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Line_App.ForeColor = System.Drawing.SystemColors.WindowText
        Line_App.Location = New System.Drawing.Point(297, 0)
        Line_App.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Line_App.Name = "Line_App"
        Line_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        Line_App.Size = New System.Drawing.Size(194, 30)
        Line_App.TabIndex = 1
        '
        'TableLayoutPanel18
        '
        TableLayoutPanel18.ColumnCount = 2
        TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel18.Controls.Add(LabelBitrateApp, 0, 0)
        TableLayoutPanel18.Controls.Add(BitRate_App, 1, 0)
        TableLayoutPanel18.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel18.Location = New System.Drawing.Point(0, 50)
        TableLayoutPanel18.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel18.Name = "TableLayoutPanel18"
        TableLayoutPanel18.RowCount = 1
        TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel18.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel18.TabIndex = 2
        '
        'LabelBitrateApp
        '
        LabelBitrateApp.BackColor = System.Drawing.Color.Transparent
        LabelBitrateApp.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelBitrateApp.ForeColor = System.Drawing.SystemColors.ControlText
        LabelBitrateApp.Location = New System.Drawing.Point(2, 0)
        LabelBitrateApp.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelBitrateApp.Name = "LabelBitrateApp"
        LabelBitrateApp.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelBitrateApp.Size = New System.Drawing.Size(291, 25)
        LabelBitrateApp.TabIndex = 28
        LabelBitrateApp.Tag = "BITRATE"
        LabelBitrateApp.Text = "bitrate"
        LabelBitrateApp.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'BitRate_App
        '
        BitRate_App.BackColor = System.Drawing.Color.White
        BitRate_App.Dock = System.Windows.Forms.DockStyle.Bottom
        BitRate_App.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        BitRate_App.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        BitRate_App.ForeColor = System.Drawing.SystemColors.WindowText
        BitRate_App.Items.AddRange(New Object() {"100", "125", "250", "500", "1000"})
        BitRate_App.Location = New System.Drawing.Point(297, 0)
        BitRate_App.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        BitRate_App.Name = "BitRate_App"
        BitRate_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        BitRate_App.Size = New System.Drawing.Size(194, 30)
        BitRate_App.TabIndex = 1
        '
        'TableLayoutPanel14
        '
        TableLayoutPanel14.ColumnCount = 2
        TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel14.Controls.Add(LabelIndcanbaseLabel_PC_ECU, 0, 0)
        TableLayoutPanel14.Controls.Add(CanIDBaseToEcu_App, 1, 0)
        TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel14.Location = New System.Drawing.Point(0, 100)
        TableLayoutPanel14.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel14.Name = "TableLayoutPanel14"
        TableLayoutPanel14.RowCount = 1
        TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel14.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel14.TabIndex = 4
        '
        'LabelIndcanbaseLabel_PC_ECU
        '
        LabelIndcanbaseLabel_PC_ECU.BackColor = System.Drawing.Color.Transparent
        LabelIndcanbaseLabel_PC_ECU.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelIndcanbaseLabel_PC_ECU.ForeColor = System.Drawing.SystemColors.ControlText
        LabelIndcanbaseLabel_PC_ECU.Location = New System.Drawing.Point(2, 0)
        LabelIndcanbaseLabel_PC_ECU.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelIndcanbaseLabel_PC_ECU.Name = "LabelIndcanbaseLabel_PC_ECU"
        LabelIndcanbaseLabel_PC_ECU.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelIndcanbaseLabel_PC_ECU.Size = New System.Drawing.Size(291, 25)
        LabelIndcanbaseLabel_PC_ECU.TabIndex = 24
        LabelIndcanbaseLabel_PC_ECU.Tag = "LABEL_M_CANBASEADDRESS_PCTOECU"
        LabelIndcanbaseLabel_PC_ECU.Text = "Id base PC ECU:"
        LabelIndcanbaseLabel_PC_ECU.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanIDBaseToEcu_App
        '
        CanIDBaseToEcu_App.AcceptsReturn = True
        CanIDBaseToEcu_App.BackColor = System.Drawing.Color.White
        CanIDBaseToEcu_App.Cursor = System.Windows.Forms.Cursors.IBeam
        CanIDBaseToEcu_App.Dock = System.Windows.Forms.DockStyle.Bottom
        CanIDBaseToEcu_App.ForeColor = System.Drawing.SystemColors.WindowText
        CanIDBaseToEcu_App.Location = New System.Drawing.Point(297, 2)
        CanIDBaseToEcu_App.Margin = New System.Windows.Forms.Padding(2)
        CanIDBaseToEcu_App.MaxLength = 0
        CanIDBaseToEcu_App.Name = "CanIDBaseToEcu_App"
        CanIDBaseToEcu_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        CanIDBaseToEcu_App.Size = New System.Drawing.Size(194, 28)
        CanIDBaseToEcu_App.TabIndex = 2
        '
        'TableLayoutPanel15
        '
        TableLayoutPanel15.ColumnCount = 2
        TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel15.Controls.Add(LabelIndcanbaseLabel_ECU_PC, 0, 0)
        TableLayoutPanel15.Controls.Add(CanIDBaseToPC_App, 1, 0)
        TableLayoutPanel15.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel15.Location = New System.Drawing.Point(0, 125)
        TableLayoutPanel15.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel15.Name = "TableLayoutPanel15"
        TableLayoutPanel15.RowCount = 1
        TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel15.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel15.TabIndex = 5
        '
        'LabelIndcanbaseLabel_ECU_PC
        '
        LabelIndcanbaseLabel_ECU_PC.BackColor = System.Drawing.Color.Transparent
        LabelIndcanbaseLabel_ECU_PC.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelIndcanbaseLabel_ECU_PC.ForeColor = System.Drawing.SystemColors.ControlText
        LabelIndcanbaseLabel_ECU_PC.Location = New System.Drawing.Point(2, 0)
        LabelIndcanbaseLabel_ECU_PC.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelIndcanbaseLabel_ECU_PC.Name = "LabelIndcanbaseLabel_ECU_PC"
        LabelIndcanbaseLabel_ECU_PC.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelIndcanbaseLabel_ECU_PC.Size = New System.Drawing.Size(291, 25)
        LabelIndcanbaseLabel_ECU_PC.TabIndex = 25
        LabelIndcanbaseLabel_ECU_PC.Tag = "LABEL_M_CANBASEADDRESS_ECUTOPC"
        LabelIndcanbaseLabel_ECU_PC.Text = "Id base ECU PC:"
        LabelIndcanbaseLabel_ECU_PC.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanIDBaseToPC_App
        '
        CanIDBaseToPC_App.AcceptsReturn = True
        CanIDBaseToPC_App.BackColor = System.Drawing.Color.White
        CanIDBaseToPC_App.Cursor = System.Windows.Forms.Cursors.IBeam
        CanIDBaseToPC_App.Dock = System.Windows.Forms.DockStyle.Bottom
        CanIDBaseToPC_App.ForeColor = System.Drawing.SystemColors.WindowText
        CanIDBaseToPC_App.Location = New System.Drawing.Point(297, 2)
        CanIDBaseToPC_App.Margin = New System.Windows.Forms.Padding(2)
        CanIDBaseToPC_App.MaxLength = 0
        CanIDBaseToPC_App.Name = "CanIDBaseToPC_App"
        CanIDBaseToPC_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        CanIDBaseToPC_App.Size = New System.Drawing.Size(194, 28)
        CanIDBaseToPC_App.TabIndex = 3
        '
        'TableLayout_ID_ELVENO
        '
        TableLayout_ID_ELVENO.ColumnCount = 2
        TableLayout_ID_ELVENO.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayout_ID_ELVENO.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayout_ID_ELVENO.Controls.Add(ELVENO_id_label, 0, 0)
        TableLayout_ID_ELVENO.Controls.Add(CanAdrBox, 1, 0)
        TableLayout_ID_ELVENO.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayout_ID_ELVENO.Location = New System.Drawing.Point(0, 150)
        TableLayout_ID_ELVENO.Margin = New System.Windows.Forms.Padding(0)
        TableLayout_ID_ELVENO.Name = "TableLayout_ID_ELVENO"
        TableLayout_ID_ELVENO.RowCount = 1
        TableLayout_ID_ELVENO.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayout_ID_ELVENO.Size = New System.Drawing.Size(493, 25)
        TableLayout_ID_ELVENO.TabIndex = 6
        '
        'ELVENO_id_label
        '
        ELVENO_id_label.BackColor = System.Drawing.Color.Transparent
        ELVENO_id_label.Dock = System.Windows.Forms.DockStyle.Bottom
        ELVENO_id_label.ForeColor = System.Drawing.SystemColors.ControlText
        ELVENO_id_label.Location = New System.Drawing.Point(2, 0)
        ELVENO_id_label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        ELVENO_id_label.Name = "ELVENO_id_label"
        ELVENO_id_label.RightToLeft = System.Windows.Forms.RightToLeft.No
        ELVENO_id_label.Size = New System.Drawing.Size(291, 25)
        ELVENO_id_label.TabIndex = 27
        ELVENO_id_label.Tag = "LABEL_M_APPEFIID"
        ELVENO_id_label.Text = "id elveno"
        ELVENO_id_label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanAdrBox
        '
        CanAdrBox.AcceptsReturn = True
        CanAdrBox.BackColor = System.Drawing.Color.FromArgb(0, 128, 128)
        CanAdrBox.Cursor = System.Windows.Forms.Cursors.IBeam
        CanAdrBox.Dock = System.Windows.Forms.DockStyle.Bottom
        CanAdrBox.ForeColor = System.Drawing.Color.White
        CanAdrBox.Location = New System.Drawing.Point(297, 2)
        CanAdrBox.Margin = New System.Windows.Forms.Padding(2)
        CanAdrBox.MaxLength = 0
        CanAdrBox.Name = "CanAdrBox"
        CanAdrBox.ReadOnly = True
        CanAdrBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        CanAdrBox.Size = New System.Drawing.Size(194, 28)
        CanAdrBox.TabIndex = 4
        CanAdrBox.TabStop = False
        '
        'ConfirmButton
        '
        ConfirmButton.Location = New System.Drawing.Point(0, 251)
        ConfirmButton.Margin = New System.Windows.Forms.Padding(0)
        ConfirmButton.Name = "onk"
        ConfirmButton.Size = New System.Drawing.Size(210, 1)
        ConfirmButton.TabIndex = 13
        ConfirmButton.Text = "onk"
        ConfirmButton.UseVisualStyleBackColor = True
        ConfirmButton.Visible = False
        '
        'GruppoCanidsKernel
        '
        GruppoCanidsKernel.BackColor = System.Drawing.Color.Transparent
        GruppoCanidsKernel.Controls.Add(LineBitrateIdLayout_Kernel)
        GruppoCanidsKernel.Dock = System.Windows.Forms.DockStyle.Fill
        GruppoCanidsKernel.Location = New System.Drawing.Point(499, 2)
        GruppoCanidsKernel.Margin = New System.Windows.Forms.Padding(2)
        GruppoCanidsKernel.Name = "GruppoCanidsKernel"
        GruppoCanidsKernel.Padding = New System.Windows.Forms.Padding(0)
        GruppoCanidsKernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        GruppoCanidsKernel.Size = New System.Drawing.Size(493, 272)
        GruppoCanidsKernel.TabIndex = 28
        GruppoCanidsKernel.TabStop = False
        GruppoCanidsKernel.Tag = "FRAME1"
        GruppoCanidsKernel.Text = "K  id"
        '
        'LineBitrateIdLayout_Kernel
        '
        LineBitrateIdLayout_Kernel.ColumnCount = 1
        LineBitrateIdLayout_Kernel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel16, 0, 3)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel12, 0, 9)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel11, 0, 8)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel10, 0, 7)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel8, 0, 5)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel6, 0, 2)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel7, 0, 4)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel19, 0, 1)
        LineBitrateIdLayout_Kernel.Controls.Add(TableLayoutPanel9, 0, 6)
        LineBitrateIdLayout_Kernel.Controls.Add(LayoutExtendedID_Kernel, 0, 0)
        LineBitrateIdLayout_Kernel.Dock = System.Windows.Forms.DockStyle.Fill
        LineBitrateIdLayout_Kernel.Location = New System.Drawing.Point(0, 21)
        LineBitrateIdLayout_Kernel.Margin = New System.Windows.Forms.Padding(2)
        LineBitrateIdLayout_Kernel.Name = "LineBitrateIdLayout_Kernel"
        LineBitrateIdLayout_Kernel.RowCount = 11
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        LineBitrateIdLayout_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        LineBitrateIdLayout_Kernel.Size = New System.Drawing.Size(493, 251)
        LineBitrateIdLayout_Kernel.TabIndex = 41
        '
        'TableLayoutPanel16
        '
        TableLayoutPanel16.ColumnCount = 2
        TableLayoutPanel16.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel16.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel16.Controls.Add(LabelDataBitrate_Kernel, 0, 0)
        TableLayoutPanel16.Controls.Add(DataBitRate_Kernel, 1, 0)
        TableLayoutPanel16.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel16.Location = New System.Drawing.Point(0, 75)
        TableLayoutPanel16.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel16.Name = "TableLayoutPanel16"
        TableLayoutPanel16.RowCount = 1
        TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel16.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel16.TabIndex = 3
        '
        'LabelDataBitrate_Kernel
        '
        LabelDataBitrate_Kernel.BackColor = System.Drawing.Color.Transparent
        LabelDataBitrate_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelDataBitrate_Kernel.ForeColor = System.Drawing.SystemColors.ControlText
        LabelDataBitrate_Kernel.Location = New System.Drawing.Point(2, 0)
        LabelDataBitrate_Kernel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelDataBitrate_Kernel.Name = "LabelDataBitrate_Kernel"
        LabelDataBitrate_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelDataBitrate_Kernel.Size = New System.Drawing.Size(291, 25)
        LabelDataBitrate_Kernel.TabIndex = 31
        LabelDataBitrate_Kernel.Tag = "DATABITRATE"
        LabelDataBitrate_Kernel.Text = "data bitrate"
        LabelDataBitrate_Kernel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'DataBitRate_Kernel
        '
        DataBitRate_Kernel.BackColor = System.Drawing.Color.White
        DataBitRate_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        DataBitRate_Kernel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        DataBitRate_Kernel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        DataBitRate_Kernel.Items.AddRange(New Object() {"100", "125", "250", "500", "1000", "2000", "5000"})
        DataBitRate_Kernel.Location = New System.Drawing.Point(297, 0)
        DataBitRate_Kernel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        DataBitRate_Kernel.Name = "DataBitRate_Kernel"
        DataBitRate_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        DataBitRate_Kernel.Size = New System.Drawing.Size(194, 30)
        DataBitRate_Kernel.TabIndex = 1
        '
        'TableLayoutPanel12
        '
        TableLayoutPanel12.ColumnCount = 2
        TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        TableLayoutPanel12.Controls.Add(EcuInfoBox, 1, 0)
        TableLayoutPanel12.Controls.Add(EcuInfoLabel, 0, 0)
        TableLayoutPanel12.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel12.Location = New System.Drawing.Point(0, 230)
        TableLayoutPanel12.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel12.Name = "TableLayoutPanel12"
        TableLayoutPanel12.RowCount = 1
        TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel12.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel12.TabIndex = 6
        '
        'EcuInfoBox
        '
        EcuInfoBox.AcceptsReturn = True
        EcuInfoBox.BackColor = System.Drawing.Color.White
        EcuInfoBox.Cursor = System.Windows.Forms.Cursors.IBeam
        EcuInfoBox.Dock = System.Windows.Forms.DockStyle.Bottom
        EcuInfoBox.ForeColor = System.Drawing.SystemColors.WindowText
        EcuInfoBox.Location = New System.Drawing.Point(149, 2)
        EcuInfoBox.Margin = New System.Windows.Forms.Padding(2)
        EcuInfoBox.MaxLength = 0
        EcuInfoBox.Name = "EcuInfoBox"
        EcuInfoBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        EcuInfoBox.Size = New System.Drawing.Size(342, 28)
        EcuInfoBox.TabIndex = 40
        EcuInfoBox.Visible = False
        '
        'EcuInfoLabel
        '
        EcuInfoLabel.BackColor = System.Drawing.Color.Transparent
        EcuInfoLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        EcuInfoLabel.ForeColor = System.Drawing.SystemColors.ControlText
        EcuInfoLabel.Location = New System.Drawing.Point(2, 0)
        EcuInfoLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        EcuInfoLabel.Name = "EcuInfoLabel"
        EcuInfoLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        EcuInfoLabel.Size = New System.Drawing.Size(143, 25)
        EcuInfoLabel.TabIndex = 41
        EcuInfoLabel.Tag = "LABEL_M_ECUINFO"
        EcuInfoLabel.Text = "ecu info"
        EcuInfoLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        EcuInfoLabel.Visible = False
        '
        'TableLayoutPanel11
        '
        TableLayoutPanel11.ColumnCount = 4
        TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        TableLayoutPanel11.Controls.Add(FrameDelayBox, 3, 0)
        TableLayoutPanel11.Controls.Add(ProtocolTypeLabel, 0, 0)
        TableLayoutPanel11.Controls.Add(FrameDelayLabel, 2, 0)
        TableLayoutPanel11.Controls.Add(ProtocolTypeBox, 1, 0)
        TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel11.Location = New System.Drawing.Point(0, 205)
        TableLayoutPanel11.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel11.Name = "TableLayoutPanel11"
        TableLayoutPanel11.RowCount = 1
        TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel11.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel11.TabIndex = 5
        '
        'FrameDelayBox
        '
        FrameDelayBox.AcceptsReturn = True
        FrameDelayBox.BackColor = System.Drawing.Color.White
        FrameDelayBox.Cursor = System.Windows.Forms.Cursors.IBeam
        FrameDelayBox.Dock = System.Windows.Forms.DockStyle.Bottom
        FrameDelayBox.ForeColor = System.Drawing.SystemColors.WindowText
        FrameDelayBox.Location = New System.Drawing.Point(394, 2)
        FrameDelayBox.Margin = New System.Windows.Forms.Padding(2)
        FrameDelayBox.MaxLength = 0
        FrameDelayBox.Name = "FrameDelayBox"
        FrameDelayBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        FrameDelayBox.Size = New System.Drawing.Size(97, 28)
        FrameDelayBox.TabIndex = 16
        FrameDelayBox.Visible = False
        '
        'ProtocolTypeLabel
        '
        ProtocolTypeLabel.BackColor = System.Drawing.Color.Transparent
        ProtocolTypeLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        ProtocolTypeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        ProtocolTypeLabel.Location = New System.Drawing.Point(2, 0)
        ProtocolTypeLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        ProtocolTypeLabel.Name = "ProtocolTypeLabel"
        ProtocolTypeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        ProtocolTypeLabel.Size = New System.Drawing.Size(143, 25)
        ProtocolTypeLabel.TabIndex = 36
        ProtocolTypeLabel.Tag = "LABEL_M_PROTOCOLTYPE"
        ProtocolTypeLabel.Text = "ProtocolType"
        ProtocolTypeLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        ProtocolTypeLabel.Visible = False
        '
        'FrameDelayLabel
        '
        FrameDelayLabel.BackColor = System.Drawing.Color.Transparent
        FrameDelayLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        FrameDelayLabel.ForeColor = System.Drawing.SystemColors.ControlText
        FrameDelayLabel.Location = New System.Drawing.Point(247, 0)
        FrameDelayLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        FrameDelayLabel.Name = "FrameDelayLabel"
        FrameDelayLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        FrameDelayLabel.Size = New System.Drawing.Size(143, 25)
        FrameDelayLabel.TabIndex = 38
        FrameDelayLabel.Tag = "LABEL_M_FRAMEDELAY"
        FrameDelayLabel.Text = "frame delay"
        FrameDelayLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        FrameDelayLabel.Visible = False
        '
        'ProtocolTypeBox
        '
        ProtocolTypeBox.AcceptsReturn = True
        ProtocolTypeBox.BackColor = System.Drawing.Color.White
        ProtocolTypeBox.Cursor = System.Windows.Forms.Cursors.IBeam
        ProtocolTypeBox.Dock = System.Windows.Forms.DockStyle.Bottom
        ProtocolTypeBox.ForeColor = System.Drawing.SystemColors.WindowText
        ProtocolTypeBox.Location = New System.Drawing.Point(149, 2)
        ProtocolTypeBox.Margin = New System.Windows.Forms.Padding(2)
        ProtocolTypeBox.MaxLength = 0
        ProtocolTypeBox.Name = "ProtocolTypeBox"
        ProtocolTypeBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        ProtocolTypeBox.Size = New System.Drawing.Size(94, 28)
        ProtocolTypeBox.TabIndex = 15
        ProtocolTypeBox.Visible = False
        '
        'TableLayoutPanel10
        '
        TableLayoutPanel10.ColumnCount = 2
        TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80.0!))
        TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        TableLayoutPanel10.Controls.Add(KernelIdLabel, 0, 0)
        TableLayoutPanel10.Controls.Add(KernelIdBox, 1, 0)
        TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel10.Location = New System.Drawing.Point(0, 180)
        TableLayoutPanel10.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel10.Name = "TableLayoutPanel10"
        TableLayoutPanel10.RowCount = 1
        TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel10.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel10.TabIndex = 4
        '
        'KernelIdLabel
        '
        KernelIdLabel.BackColor = System.Drawing.Color.Transparent
        KernelIdLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        KernelIdLabel.ForeColor = System.Drawing.SystemColors.ControlText
        KernelIdLabel.Location = New System.Drawing.Point(2, 0)
        KernelIdLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        KernelIdLabel.Name = "KernelIdLabel"
        KernelIdLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        KernelIdLabel.Size = New System.Drawing.Size(390, 25)
        KernelIdLabel.TabIndex = 33
        KernelIdLabel.Tag = "LABEL_M_KERNELEFIID"
        KernelIdLabel.Text = "id elveno"
        KernelIdLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        KernelIdLabel.Visible = False
        '
        'KernelIdBox
        '
        KernelIdBox.AcceptsReturn = True
        KernelIdBox.BackColor = System.Drawing.Color.White
        KernelIdBox.Cursor = System.Windows.Forms.Cursors.IBeam
        KernelIdBox.Dock = System.Windows.Forms.DockStyle.Bottom
        KernelIdBox.ForeColor = System.Drawing.SystemColors.WindowText
        KernelIdBox.Location = New System.Drawing.Point(396, 2)
        KernelIdBox.Margin = New System.Windows.Forms.Padding(2)
        KernelIdBox.MaxLength = 0
        KernelIdBox.Name = "KernelIdBox"
        KernelIdBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        KernelIdBox.Size = New System.Drawing.Size(95, 28)
        KernelIdBox.TabIndex = 14
        KernelIdBox.Visible = False
        '
        'TableLayoutPanel8
        '
        TableLayoutPanel8.ColumnCount = 2
        TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel8.Controls.Add(LabelIndcanbaseLabel_ECU_PC_K, 0, 0)
        TableLayoutPanel8.Controls.Add(CanIDBaseToPC_Kernel, 1, 0)
        TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel8.Location = New System.Drawing.Point(0, 125)
        TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel8.Name = "TableLayoutPanel8"
        TableLayoutPanel8.RowCount = 1
        TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel8.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel8.TabIndex = 5
        '
        'LabelIndcanbaseLabel_ECU_PC_K
        '
        LabelIndcanbaseLabel_ECU_PC_K.BackColor = System.Drawing.Color.Transparent
        LabelIndcanbaseLabel_ECU_PC_K.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelIndcanbaseLabel_ECU_PC_K.ForeColor = System.Drawing.SystemColors.ControlText
        LabelIndcanbaseLabel_ECU_PC_K.Location = New System.Drawing.Point(2, 0)
        LabelIndcanbaseLabel_ECU_PC_K.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelIndcanbaseLabel_ECU_PC_K.Name = "LabelIndcanbaseLabel_ECU_PC_K"
        LabelIndcanbaseLabel_ECU_PC_K.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelIndcanbaseLabel_ECU_PC_K.Size = New System.Drawing.Size(291, 25)
        LabelIndcanbaseLabel_ECU_PC_K.TabIndex = 29
        LabelIndcanbaseLabel_ECU_PC_K.Tag = "LABEL_M_CANBASEADDRESS_ECUTOPC"
        LabelIndcanbaseLabel_ECU_PC_K.Text = "Ind base:"
        LabelIndcanbaseLabel_ECU_PC_K.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanIDBaseToPC_Kernel
        '
        CanIDBaseToPC_Kernel.AcceptsReturn = True
        CanIDBaseToPC_Kernel.BackColor = System.Drawing.Color.White
        CanIDBaseToPC_Kernel.Cursor = System.Windows.Forms.Cursors.IBeam
        CanIDBaseToPC_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        CanIDBaseToPC_Kernel.ForeColor = System.Drawing.SystemColors.WindowText
        CanIDBaseToPC_Kernel.Location = New System.Drawing.Point(297, 2)
        CanIDBaseToPC_Kernel.Margin = New System.Windows.Forms.Padding(2)
        CanIDBaseToPC_Kernel.MaxLength = 0
        CanIDBaseToPC_Kernel.Name = "CanIDBaseToPC_Kernel"
        CanIDBaseToPC_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        CanIDBaseToPC_Kernel.Size = New System.Drawing.Size(194, 28)
        CanIDBaseToPC_Kernel.TabIndex = 12
        '
        'TableLayoutPanel6
        '
        TableLayoutPanel6.ColumnCount = 2
        TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel6.Controls.Add(LabelBitrateKernel, 0, 0)
        TableLayoutPanel6.Controls.Add(BitRate_Kernel, 1, 0)
        TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel6.Location = New System.Drawing.Point(0, 50)
        TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel6.Name = "TableLayoutPanel6"
        TableLayoutPanel6.RowCount = 1
        TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel6.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel6.TabIndex = 2
        '
        'LabelBitrateKernel
        '
        LabelBitrateKernel.BackColor = System.Drawing.Color.Transparent
        LabelBitrateKernel.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelBitrateKernel.ForeColor = System.Drawing.SystemColors.ControlText
        LabelBitrateKernel.Location = New System.Drawing.Point(2, 0)
        LabelBitrateKernel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelBitrateKernel.Name = "LabelBitrateKernel"
        LabelBitrateKernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelBitrateKernel.Size = New System.Drawing.Size(291, 25)
        LabelBitrateKernel.TabIndex = 31
        LabelBitrateKernel.Tag = "BITRATE"
        LabelBitrateKernel.Text = "bitrate"
        LabelBitrateKernel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'BitRate_Kernel
        '
        BitRate_Kernel.BackColor = System.Drawing.Color.White
        BitRate_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        BitRate_Kernel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        BitRate_Kernel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        BitRate_Kernel.Items.AddRange(New Object() {"100", "125", "250", "500", "1000"})
        BitRate_Kernel.Location = New System.Drawing.Point(297, 0)
        BitRate_Kernel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        BitRate_Kernel.Name = "BitRate_Kernel"
        BitRate_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        BitRate_Kernel.Size = New System.Drawing.Size(194, 30)
        BitRate_Kernel.TabIndex = 1
        '
        'TableLayoutPanel7
        '
        TableLayoutPanel7.ColumnCount = 2
        TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel7.Controls.Add(CanIDBaseToEcu_Kernel, 1, 0)
        TableLayoutPanel7.Controls.Add(LabelIndcanbaseLabel_PC_ECU_K, 0, 0)
        TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel7.Location = New System.Drawing.Point(0, 100)
        TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel7.Name = "TableLayoutPanel7"
        TableLayoutPanel7.RowCount = 1
        TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel7.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel7.TabIndex = 4
        '
        'CanIDBaseToEcu_Kernel
        '
        CanIDBaseToEcu_Kernel.AcceptsReturn = True
        CanIDBaseToEcu_Kernel.BackColor = System.Drawing.Color.White
        CanIDBaseToEcu_Kernel.Cursor = System.Windows.Forms.Cursors.IBeam
        CanIDBaseToEcu_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        CanIDBaseToEcu_Kernel.ForeColor = System.Drawing.SystemColors.WindowText
        CanIDBaseToEcu_Kernel.Location = New System.Drawing.Point(297, 2)
        CanIDBaseToEcu_Kernel.Margin = New System.Windows.Forms.Padding(2)
        CanIDBaseToEcu_Kernel.MaxLength = 0
        CanIDBaseToEcu_Kernel.Name = "CanIDBaseToEcu_Kernel"
        CanIDBaseToEcu_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        CanIDBaseToEcu_Kernel.Size = New System.Drawing.Size(194, 28)
        CanIDBaseToEcu_Kernel.TabIndex = 11
        '
        'LabelIndcanbaseLabel_PC_ECU_K
        '
        LabelIndcanbaseLabel_PC_ECU_K.BackColor = System.Drawing.Color.Transparent
        LabelIndcanbaseLabel_PC_ECU_K.Dock = System.Windows.Forms.DockStyle.Bottom
        LabelIndcanbaseLabel_PC_ECU_K.ForeColor = System.Drawing.SystemColors.ControlText
        LabelIndcanbaseLabel_PC_ECU_K.Location = New System.Drawing.Point(2, 0)
        LabelIndcanbaseLabel_PC_ECU_K.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LabelIndcanbaseLabel_PC_ECU_K.Name = "LabelIndcanbaseLabel_PC_ECU_K"
        LabelIndcanbaseLabel_PC_ECU_K.RightToLeft = System.Windows.Forms.RightToLeft.No
        LabelIndcanbaseLabel_PC_ECU_K.Size = New System.Drawing.Size(291, 25)
        LabelIndcanbaseLabel_PC_ECU_K.TabIndex = 30
        LabelIndcanbaseLabel_PC_ECU_K.Tag = "LABEL_M_CANBASEADDRESS_PCTOECU"
        LabelIndcanbaseLabel_PC_ECU_K.Text = "Ind base:"
        LabelIndcanbaseLabel_PC_ECU_K.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TableLayoutPanel19
        '
        TableLayoutPanel19.ColumnCount = 2
        TableLayoutPanel19.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        TableLayoutPanel19.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        TableLayoutPanel19.Controls.Add(Label8, 0, 0)
        TableLayoutPanel19.Controls.Add(Line_Kernel, 1, 0)
        TableLayoutPanel19.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel19.Location = New System.Drawing.Point(0, 25)
        TableLayoutPanel19.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel19.Name = "TableLayoutPanel19"
        TableLayoutPanel19.RowCount = 1
        TableLayoutPanel19.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel19.Size = New System.Drawing.Size(493, 25)
        TableLayoutPanel19.TabIndex = 1
        '
        'Label8
        '
        Label8.BackColor = System.Drawing.Color.Transparent
        Label8.Dock = System.Windows.Forms.DockStyle.Bottom
        Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Label8.Location = New System.Drawing.Point(2, 0)
        Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Label8.Name = "Label8"
        Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label8.Size = New System.Drawing.Size(291, 25)
        Label8.TabIndex = 28
        Label8.Tag = "LINE"
        Label8.Text = "line"
        Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Line_Kernel
        '
        Line_Kernel.BackColor = System.Drawing.Color.White
        Line_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        Line_Kernel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Line_Kernel.Enabled = False
        Line_Kernel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Line_Kernel.ForeColor = System.Drawing.SystemColors.WindowText
        Line_Kernel.Location = New System.Drawing.Point(297, 0)
        Line_Kernel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Line_Kernel.Name = "Line_Kernel"
        Line_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Line_Kernel.Size = New System.Drawing.Size(194, 30)
        Line_Kernel.TabIndex = 1
        '
        'TableLayoutPanel9
        '
        TableLayoutPanel9.ColumnCount = 1
        TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        TableLayoutPanel9.Controls.Add(KernelCombo, 0, 0)
        TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel9.Location = New System.Drawing.Point(0, 150)
        TableLayoutPanel9.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel9.Name = "TableLayoutPanel9"
        TableLayoutPanel9.RowCount = 1
        TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel9.Size = New System.Drawing.Size(493, 30)
        TableLayoutPanel9.TabIndex = 3
        '
        'KernelCombo
        '
        KernelCombo.Dock = System.Windows.Forms.DockStyle.Fill
        KernelCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        KernelCombo.FormattingEnabled = True
        KernelCombo.Location = New System.Drawing.Point(2, 2)
        KernelCombo.Margin = New System.Windows.Forms.Padding(2)
        KernelCombo.Name = "KernelCombo"
        KernelCombo.Size = New System.Drawing.Size(489, 30)
        KernelCombo.TabIndex = 0
        '
        'LayoutExtendedID_Kernel
        '
        LayoutExtendedID_Kernel.ColumnCount = 2
        LayoutExtendedID_Kernel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        LayoutExtendedID_Kernel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        LayoutExtendedID_Kernel.Controls.Add(Label7, 0, 0)
        LayoutExtendedID_Kernel.Controls.Add(CANFRAMEFORMATLIST_KER, 1, 0)
        LayoutExtendedID_Kernel.Dock = System.Windows.Forms.DockStyle.Fill
        LayoutExtendedID_Kernel.Location = New System.Drawing.Point(0, 0)
        LayoutExtendedID_Kernel.Margin = New System.Windows.Forms.Padding(0)
        LayoutExtendedID_Kernel.Name = "LayoutExtendedID_Kernel"
        LayoutExtendedID_Kernel.RowCount = 1
        LayoutExtendedID_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        LayoutExtendedID_Kernel.Size = New System.Drawing.Size(493, 25)
        LayoutExtendedID_Kernel.TabIndex = 0
        LayoutExtendedID_Kernel.Visible = False
        '
        'Label7
        '
        Label7.BackColor = System.Drawing.Color.Transparent
        Label7.Dock = System.Windows.Forms.DockStyle.Bottom
        Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Label7.Location = New System.Drawing.Point(2, 0)
        Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Label7.Name = "Label7"
        Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label7.Size = New System.Drawing.Size(291, 25)
        Label7.TabIndex = 28
        Label7.Tag = "CANFRAMEFORMAT"
        Label7.Text = "-"
        Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CANFRAMEFORMATLIST_KER
        '
        CANFRAMEFORMATLIST_KER.BackColor = System.Drawing.Color.White
        CANFRAMEFORMATLIST_KER.Dock = System.Windows.Forms.DockStyle.Bottom
        CANFRAMEFORMATLIST_KER.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        CANFRAMEFORMATLIST_KER.Enabled = False
        CANFRAMEFORMATLIST_KER.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        CANFRAMEFORMATLIST_KER.ForeColor = System.Drawing.SystemColors.WindowText
        CANFRAMEFORMATLIST_KER.Location = New System.Drawing.Point(297, 0)
        CANFRAMEFORMATLIST_KER.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        CANFRAMEFORMATLIST_KER.Name = "CANFRAMEFORMATLIST_KER"
        CANFRAMEFORMATLIST_KER.RightToLeft = System.Windows.Forms.RightToLeft.No
        CANFRAMEFORMATLIST_KER.Size = New System.Drawing.Size(194, 30)
        CANFRAMEFORMATLIST_KER.TabIndex = 1
        '
        'TranslationGroup
        '
        TranslationGroup.Controls.Add(TranslationPanel)
        TranslationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        TranslationGroup.Location = New System.Drawing.Point(2, 610)
        TranslationGroup.Margin = New System.Windows.Forms.Padding(2)
        TranslationGroup.Name = "TranslationGroup"
        TranslationGroup.Padding = New System.Windows.Forms.Padding(2)
        TranslationGroup.Size = New System.Drawing.Size(1002, 96)
        TranslationGroup.TabIndex = 6
        TranslationGroup.TabStop = False
        TranslationGroup.Tag = "TRANSLATION_GROUP"
        TranslationGroup.Text = "translation"
        '
        'TranslationPanel
        '
        TranslationPanel.ColumnCount = 2
        TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        TranslationPanel.Controls.Add(TranslationPicture, 0, 0)
        TranslationPanel.Controls.Add(TraslationOptionsLayout, 1, 0)
        TranslationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        TranslationPanel.Location = New System.Drawing.Point(2, 23)
        TranslationPanel.Margin = New System.Windows.Forms.Padding(0)
        TranslationPanel.Name = "TranslationPanel"
        TranslationPanel.RowCount = 1
        TranslationPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TranslationPanel.Size = New System.Drawing.Size(998, 71)
        TranslationPanel.TabIndex = 5
        '
        'TranslationPicture
        '
        TranslationPicture.Dock = System.Windows.Forms.DockStyle.Fill
        TranslationPicture.ErrorImage = Nothing
        TranslationPicture.Image = CType(resources.GetObject("TranslationPicture.Image"), System.Drawing.Image)
        TranslationPicture.Location = New System.Drawing.Point(0, 10)
        TranslationPicture.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        TranslationPicture.Name = "TranslationPicture"
        TranslationPicture.Size = New System.Drawing.Size(60, 61)
        TranslationPicture.TabIndex = 0
        TranslationPicture.TabStop = False
        '
        'TraslationOptionsLayout
        '
        TraslationOptionsLayout.ColumnCount = 1
        TraslationOptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TraslationOptionsLayout.Controls.Add(TranslationOptionsPanel, 0, 0)
        TraslationOptionsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        TraslationOptionsLayout.Location = New System.Drawing.Point(60, 0)
        TraslationOptionsLayout.Margin = New System.Windows.Forms.Padding(0)
        TraslationOptionsLayout.Name = "TraslationOptionsLayout"
        TraslationOptionsLayout.RowCount = 1
        TraslationOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TraslationOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        TraslationOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 71.0!))
        TraslationOptionsLayout.Size = New System.Drawing.Size(938, 71)
        TraslationOptionsLayout.TabIndex = 3
        '
        'TranslationOptionsPanel
        '
        TranslationOptionsPanel.Controls.Add(bottomoptionslayout)
        TranslationOptionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        TranslationOptionsPanel.Location = New System.Drawing.Point(0, 0)
        TranslationOptionsPanel.Margin = New System.Windows.Forms.Padding(0)
        TranslationOptionsPanel.Name = "TranslationOptionsPanel"
        TranslationOptionsPanel.Size = New System.Drawing.Size(938, 71)
        TranslationOptionsPanel.TabIndex = 3
        '
        'bottomoptionslayout
        '
        bottomoptionslayout.ColumnCount = 1
        bottomoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        bottomoptionslayout.Controls.Add(TranslationEnabled, 0, 0)
        bottomoptionslayout.Controls.Add(TranslationDisabled, 0, 1)
        bottomoptionslayout.Dock = System.Windows.Forms.DockStyle.Fill
        bottomoptionslayout.Location = New System.Drawing.Point(0, 0)
        bottomoptionslayout.Name = "bottomoptionslayout"
        bottomoptionslayout.RowCount = 2
        bottomoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        bottomoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        bottomoptionslayout.Size = New System.Drawing.Size(938, 71)
        bottomoptionslayout.TabIndex = 3
        '
        'TranslationEnabled
        '
        TranslationEnabled.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        TranslationEnabled.Location = New System.Drawing.Point(2, 2)
        TranslationEnabled.Margin = New System.Windows.Forms.Padding(2)
        TranslationEnabled.Name = "TranslationEnabled"
        TranslationEnabled.Size = New System.Drawing.Size(934, 25)
        TranslationEnabled.TabIndex = 1
        TranslationEnabled.TabStop = True
        TranslationEnabled.Tag = "TRANSLATION_ENABLED"
        TranslationEnabled.Text = "Translations for Display identifiers and Descriptions are enabled"
        TranslationEnabled.UseVisualStyleBackColor = True
        '
        'TranslationDisabled
        '
        TranslationDisabled.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        TranslationDisabled.Location = New System.Drawing.Point(2, 37)
        TranslationDisabled.Margin = New System.Windows.Forms.Padding(2)
        TranslationDisabled.Name = "TranslationDisabled"
        TranslationDisabled.Size = New System.Drawing.Size(934, 25)
        TranslationDisabled.TabIndex = 2
        TranslationDisabled.TabStop = True
        TranslationDisabled.Tag = "TRANSLATION_DISABLED"
        TranslationDisabled.Text = "A single version of Display identifier and Description regardless of the language selected"
        TranslationDisabled.UseVisualStyleBackColor = True
        '
        'TabPageELF
        '
        TabPageELF.Controls.Add(ContenitorePaginaELF)
        TabPageELF.Location = New System.Drawing.Point(4, 31)
        TabPageELF.Margin = New System.Windows.Forms.Padding(2)
        TabPageELF.Name = "TabPageELF"
        TabPageELF.Padding = New System.Windows.Forms.Padding(2)
        TabPageELF.Size = New System.Drawing.Size(1006, 708)
        TabPageELF.TabIndex = 7
        TabPageELF.Text = "ELF"
        TabPageELF.UseVisualStyleBackColor = True
        '
        'ContenitorePaginaELF
        '
        ContenitorePaginaELF.ColumnCount = 1
        ContenitorePaginaELF.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ContenitorePaginaELF.Controls.Add(ELFGroup, 0, 0)
        ContenitorePaginaELF.Dock = System.Windows.Forms.DockStyle.Fill
        ContenitorePaginaELF.Location = New System.Drawing.Point(2, 2)
        ContenitorePaginaELF.Margin = New System.Windows.Forms.Padding(0)
        ContenitorePaginaELF.Name = "ContenitorePaginaELF"
        ContenitorePaginaELF.RowCount = 1
        ContenitorePaginaELF.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ContenitorePaginaELF.Size = New System.Drawing.Size(1002, 704)
        ContenitorePaginaELF.TabIndex = 0
        '
        'ELFGroup
        '
        ELFGroup.Controls.Add(ElfMainDataLayout2)
        ELFGroup.Controls.Add(ButtonElfOriented)
        ELFGroup.Controls.Add(ELFValidationGroup)
        ELFGroup.Controls.Add(ElfMainDataLayout)
        ELFGroup.Dock = System.Windows.Forms.DockStyle.Top
        ELFGroup.Location = New System.Drawing.Point(2, 2)
        ELFGroup.Margin = New System.Windows.Forms.Padding(2)
        ELFGroup.Name = "ELFGroup"
        ELFGroup.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        ELFGroup.Size = New System.Drawing.Size(998, 434)
        ELFGroup.TabIndex = 3
        ELFGroup.TabStop = False
        ELFGroup.Tag = "TXT70"
        ELFGroup.Text = "elf"
        '
        'ElfMainDataLayout2
        '
        ElfMainDataLayout2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ElfMainDataLayout2.ColumnCount = 1
        ElfMainDataLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 278.0!))
        ElfMainDataLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout2.Controls.Add(Panel16, 0, 1)
        ElfMainDataLayout2.Controls.Add(Panel19, 0, 0)
        ElfMainDataLayout2.Location = New System.Drawing.Point(713, 50)
        ElfMainDataLayout2.Margin = New System.Windows.Forms.Padding(2)
        ElfMainDataLayout2.Name = "ElfMainDataLayout2"
        ElfMainDataLayout2.RowCount = 4
        ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ElfMainDataLayout2.Size = New System.Drawing.Size(278, 106)
        ElfMainDataLayout2.TabIndex = 115
        '
        'Panel16
        '
        Panel16.Controls.Add(CambiaVariabileID)
        Panel16.Dock = System.Windows.Forms.DockStyle.Fill
        Panel16.Location = New System.Drawing.Point(0, 34)
        Panel16.Margin = New System.Windows.Forms.Padding(0)
        Panel16.Name = "Panel16"
        Panel16.Size = New System.Drawing.Size(278, 34)
        Panel16.TabIndex = 5
        '
        'CambiaVariabileID
        '
        CambiaVariabileID.BackColor = System.Drawing.Color.Transparent
        CambiaVariabileID.Dock = System.Windows.Forms.DockStyle.Fill
        CambiaVariabileID.ForeColor = System.Drawing.SystemColors.ControlText
        CambiaVariabileID.Location = New System.Drawing.Point(0, 0)
        CambiaVariabileID.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        CambiaVariabileID.Name = "CambiaVariabileID"
        CambiaVariabileID.RightToLeft = System.Windows.Forms.RightToLeft.No
        CambiaVariabileID.Size = New System.Drawing.Size(278, 34)
        CambiaVariabileID.TabIndex = 1
        CambiaVariabileID.Tag = "CMD33"
        CambiaVariabileID.Text = "..."
        CambiaVariabileID.UseVisualStyleBackColor = False
        '
        'Panel19
        '
        Panel19.Controls.Add(ButtonLoadElf)
        Panel19.Dock = System.Windows.Forms.DockStyle.Fill
        Panel19.Location = New System.Drawing.Point(0, 0)
        Panel19.Margin = New System.Windows.Forms.Padding(0)
        Panel19.Name = "Panel19"
        Panel19.Size = New System.Drawing.Size(278, 34)
        Panel19.TabIndex = 2
        '
        'ButtonLoadElf
        '
        ButtonLoadElf.BackColor = System.Drawing.Color.Transparent
        ButtonLoadElf.Dock = System.Windows.Forms.DockStyle.Fill
        ButtonLoadElf.ForeColor = System.Drawing.SystemColors.ControlText
        ButtonLoadElf.Location = New System.Drawing.Point(0, 0)
        ButtonLoadElf.Margin = New System.Windows.Forms.Padding(0)
        ButtonLoadElf.Name = "ButtonLoadElf"
        ButtonLoadElf.RightToLeft = System.Windows.Forms.RightToLeft.No
        ButtonLoadElf.Size = New System.Drawing.Size(278, 34)
        ButtonLoadElf.TabIndex = 1
        ButtonLoadElf.Tag = "CMD30"
        ButtonLoadElf.Text = "load new elf"
        ButtonLoadElf.UseVisualStyleBackColor = False
        '
        'ButtonElfOriented
        '
        ButtonElfOriented.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        ButtonElfOriented.Location = New System.Drawing.Point(713, 14)
        ButtonElfOriented.Margin = New System.Windows.Forms.Padding(2)
        ButtonElfOriented.Name = "ButtonElfOriented"
        ButtonElfOriented.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ButtonElfOriented.Size = New System.Drawing.Size(278, 34)
        ButtonElfOriented.TabIndex = 1
        ButtonElfOriented.TabStop = False
        ButtonElfOriented.Text = "eo"
        ButtonElfOriented.UseVisualStyleBackColor = True
        '
        'ELFValidationGroup
        '
        ELFValidationGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ELFValidationGroup.Controls.Add(InclusionsGroup)
        ELFValidationGroup.Controls.Add(ExclusionsGroup)
        ELFValidationGroup.Controls.Add(ElfValidationLayout)
        ELFValidationGroup.Location = New System.Drawing.Point(6, 158)
        ELFValidationGroup.Margin = New System.Windows.Forms.Padding(2)
        ELFValidationGroup.Name = "ELFValidationGroup"
        ELFValidationGroup.Padding = New System.Windows.Forms.Padding(2)
        ELFValidationGroup.Size = New System.Drawing.Size(986, 274)
        ELFValidationGroup.TabIndex = 114
        ELFValidationGroup.TabStop = False
        ELFValidationGroup.Tag = "GROUP_M_VALIDATION"
        ELFValidationGroup.Text = "v"
        '
        'InclusionsGroup
        '
        InclusionsGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        InclusionsGroup.Controls.Add(TableLayoutPanel17)
        InclusionsGroup.Location = New System.Drawing.Point(2, 202)
        InclusionsGroup.Margin = New System.Windows.Forms.Padding(2)
        InclusionsGroup.Name = "InclusionsGroup"
        InclusionsGroup.Padding = New System.Windows.Forms.Padding(2)
        InclusionsGroup.Size = New System.Drawing.Size(980, 66)
        InclusionsGroup.TabIndex = 117
        InclusionsGroup.TabStop = False
        InclusionsGroup.Tag = "GROUP_INCLUSIONS"
        InclusionsGroup.Text = "GROUP_INCLUSIONS"
        '
        'TableLayoutPanel17
        '
        TableLayoutPanel17.ColumnCount = 3
        TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        TableLayoutPanel17.Controls.Add(IncludedAddressRanges, 2, 0)
        TableLayoutPanel17.Controls.Add(LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION, 1, 0)
        TableLayoutPanel17.Controls.Add(useIncludedAddresses, 0, 0)
        TableLayoutPanel17.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel17.Location = New System.Drawing.Point(2, 23)
        TableLayoutPanel17.Margin = New System.Windows.Forms.Padding(2)
        TableLayoutPanel17.Name = "TableLayoutPanel17"
        TableLayoutPanel17.RowCount = 2
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel17.Size = New System.Drawing.Size(976, 41)
        TableLayoutPanel17.TabIndex = 114
        '
        'IncludedAddressRanges
        '
        IncludedAddressRanges.Dock = System.Windows.Forms.DockStyle.Fill
        IncludedAddressRanges.Enabled = False
        IncludedAddressRanges.Location = New System.Drawing.Point(734, 2)
        IncludedAddressRanges.Margin = New System.Windows.Forms.Padding(2)
        IncludedAddressRanges.Name = "IncludedAddressRanges"
        IncludedAddressRanges.Size = New System.Drawing.Size(240, 28)
        IncludedAddressRanges.TabIndex = 117
        '
        'LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION
        '
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.AutoSize = True
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Dock = System.Windows.Forms.DockStyle.Fill
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Enabled = False
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Location = New System.Drawing.Point(246, 0)
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Name = "LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION"
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Size = New System.Drawing.Size(484, 34)
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.TabIndex = 0
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Tag = "LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION"
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Text = "LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION"
        LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'useIncludedAddresses
        '
        useIncludedAddresses.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        useIncludedAddresses.AutoSize = True
        useIncludedAddresses.Location = New System.Drawing.Point(2, 8)
        useIncludedAddresses.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        useIncludedAddresses.Name = "useIncludedAddresses"
        useIncludedAddresses.Size = New System.Drawing.Size(240, 26)
        useIncludedAddresses.TabIndex = 118
        useIncludedAddresses.Tag = "LABEL_V_USEADDRESSRANGESINCLUDEDINVALIDATION"
        useIncludedAddresses.Text = "LABEL_V_USEADDRESSRANGESINCLUDEDINVALIDATION"
        useIncludedAddresses.UseVisualStyleBackColor = True
        '
        'ExclusionsGroup
        '
        ExclusionsGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ExclusionsGroup.Controls.Add(ExclusionsLayout)
        ExclusionsGroup.Location = New System.Drawing.Point(2, 130)
        ExclusionsGroup.Margin = New System.Windows.Forms.Padding(2)
        ExclusionsGroup.Name = "ExclusionsGroup"
        ExclusionsGroup.Padding = New System.Windows.Forms.Padding(2)
        ExclusionsGroup.Size = New System.Drawing.Size(980, 66)
        ExclusionsGroup.TabIndex = 116
        ExclusionsGroup.TabStop = False
        ExclusionsGroup.Tag = "GROUP_EXCLUSIONS"
        ExclusionsGroup.Text = "exclusions"
        '
        'ExclusionsLayout
        '
        ExclusionsLayout.ColumnCount = 2
        ExclusionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.74747!))
        ExclusionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.25253!))
        ExclusionsLayout.Controls.Add(LABEL_V_PREFIXESEXCLUDEDINVALIDATION, 0, 0)
        ExclusionsLayout.Controls.Add(ExcludedPrefixes, 1, 0)
        ExclusionsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        ExclusionsLayout.Location = New System.Drawing.Point(2, 23)
        ExclusionsLayout.Margin = New System.Windows.Forms.Padding(2)
        ExclusionsLayout.Name = "ExclusionsLayout"
        ExclusionsLayout.RowCount = 2
        ExclusionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ExclusionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ExclusionsLayout.Size = New System.Drawing.Size(976, 41)
        ExclusionsLayout.TabIndex = 114
        '
        'LABEL_V_PREFIXESEXCLUDEDINVALIDATION
        '
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.AutoSize = True
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Dock = System.Windows.Forms.DockStyle.Fill
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Location = New System.Drawing.Point(2, 0)
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Name = "LABEL_V_PREFIXESEXCLUDEDINVALIDATION"
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Size = New System.Drawing.Size(725, 34)
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.TabIndex = 0
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Tag = "LABEL_V_PREFIXESEXCLUDEDINVALIDATION"
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Text = "LABEL_V_PREFIXESEXCLUDEDINVALIDATION"
        LABEL_V_PREFIXESEXCLUDEDINVALIDATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ExcludedPrefixes
        '
        ExcludedPrefixes.Dock = System.Windows.Forms.DockStyle.Fill
        ExcludedPrefixes.Location = New System.Drawing.Point(731, 2)
        ExcludedPrefixes.Margin = New System.Windows.Forms.Padding(2)
        ExcludedPrefixes.Name = "ExcludedPrefixes"
        ExcludedPrefixes.Size = New System.Drawing.Size(243, 28)
        ExcludedPrefixes.TabIndex = 1
        '
        'ElfValidationLayout
        '
        ElfValidationLayout.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ElfValidationLayout.ColumnCount = 2
        ElfValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ElfValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        ElfValidationLayout.Controls.Add(StatoELF, 1, 2)
        ElfValidationLayout.Controls.Add(Panel3, 1, 1)
        ElfValidationLayout.Controls.Add(Panel2, 1, 0)
        ElfValidationLayout.Controls.Add(LABEL_V_LASTVALIDATIONRESULT, 0, 2)
        ElfValidationLayout.Controls.Add(Panel4, 0, 0)
        ElfValidationLayout.Controls.Add(Panel5, 0, 1)
        ElfValidationLayout.Location = New System.Drawing.Point(2, 24)
        ElfValidationLayout.Margin = New System.Windows.Forms.Padding(2)
        ElfValidationLayout.Name = "ElfValidationLayout"
        ElfValidationLayout.RowCount = 4
        ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        ElfValidationLayout.Size = New System.Drawing.Size(974, 98)
        ElfValidationLayout.TabIndex = 113
        '
        'StatoELF
        '
        StatoELF.BackColor = System.Drawing.Color.Transparent
        StatoELF.Dock = System.Windows.Forms.DockStyle.Fill
        StatoELF.ForeColor = System.Drawing.SystemColors.ControlText
        StatoELF.Image = CType(resources.GetObject("StatoELF.Image"), System.Drawing.Image)
        StatoELF.Location = New System.Drawing.Point(868, 68)
        StatoELF.Margin = New System.Windows.Forms.Padding(0)
        StatoELF.Name = "StatoELF"
        StatoELF.RightToLeft = System.Windows.Forms.RightToLeft.No
        StatoELF.Size = New System.Drawing.Size(106, 34)
        StatoELF.TabIndex = 109
        StatoELF.Tag = ""
        '
        'Panel3
        '
        Panel3.Controls.Add(AutomaticValidationIsEnabledDuringCurrentSession)
        Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Panel3.Location = New System.Drawing.Point(868, 34)
        Panel3.Margin = New System.Windows.Forms.Padding(0)
        Panel3.Name = "Panel3"
        Panel3.Size = New System.Drawing.Size(106, 34)
        Panel3.TabIndex = 115
        '
        'AutomaticValidationIsEnabledDuringCurrentSession
        '
        AutomaticValidationIsEnabledDuringCurrentSession.AutoSize = True
        AutomaticValidationIsEnabledDuringCurrentSession.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        AutomaticValidationIsEnabledDuringCurrentSession.Dock = System.Windows.Forms.DockStyle.Fill
        AutomaticValidationIsEnabledDuringCurrentSession.Location = New System.Drawing.Point(0, 0)
        AutomaticValidationIsEnabledDuringCurrentSession.Margin = New System.Windows.Forms.Padding(2)
        AutomaticValidationIsEnabledDuringCurrentSession.Name = "AutomaticValidationIsEnabledDuringCurrentSession"
        AutomaticValidationIsEnabledDuringCurrentSession.Size = New System.Drawing.Size(106, 34)
        AutomaticValidationIsEnabledDuringCurrentSession.TabIndex = 115
        AutomaticValidationIsEnabledDuringCurrentSession.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        AutomaticValidationIsEnabledDuringCurrentSession.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Panel2.Controls.Add(AutomaticValidationIsRequiredByUser)
        Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Panel2.Location = New System.Drawing.Point(868, 0)
        Panel2.Margin = New System.Windows.Forms.Padding(0)
        Panel2.Name = "Panel2"
        Panel2.Size = New System.Drawing.Size(106, 34)
        Panel2.TabIndex = 114
        '
        'AutomaticValidationIsRequiredByUser
        '
        AutomaticValidationIsRequiredByUser.AutoSize = True
        AutomaticValidationIsRequiredByUser.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        AutomaticValidationIsRequiredByUser.Dock = System.Windows.Forms.DockStyle.Fill
        AutomaticValidationIsRequiredByUser.Location = New System.Drawing.Point(0, 0)
        AutomaticValidationIsRequiredByUser.Margin = New System.Windows.Forms.Padding(2)
        AutomaticValidationIsRequiredByUser.Name = "AutomaticValidationIsRequiredByUser"
        AutomaticValidationIsRequiredByUser.Size = New System.Drawing.Size(106, 34)
        AutomaticValidationIsRequiredByUser.TabIndex = 114
        AutomaticValidationIsRequiredByUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        AutomaticValidationIsRequiredByUser.UseVisualStyleBackColor = True
        '
        'LABEL_V_LASTVALIDATIONRESULT
        '
        LABEL_V_LASTVALIDATIONRESULT.BackColor = System.Drawing.Color.Transparent
        LABEL_V_LASTVALIDATIONRESULT.Dock = System.Windows.Forms.DockStyle.Fill
        LABEL_V_LASTVALIDATIONRESULT.ForeColor = System.Drawing.SystemColors.ControlText
        LABEL_V_LASTVALIDATIONRESULT.Location = New System.Drawing.Point(2, 68)
        LABEL_V_LASTVALIDATIONRESULT.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LABEL_V_LASTVALIDATIONRESULT.Name = "LABEL_V_LASTVALIDATIONRESULT"
        LABEL_V_LASTVALIDATIONRESULT.RightToLeft = System.Windows.Forms.RightToLeft.No
        LABEL_V_LASTVALIDATIONRESULT.Size = New System.Drawing.Size(864, 34)
        LABEL_V_LASTVALIDATIONRESULT.TabIndex = 108
        LABEL_V_LASTVALIDATIONRESULT.Tag = "LABEL_V_LASTVALIDATIONRESULT"
        LABEL_V_LASTVALIDATIONRESULT.Text = "LABEL_V_LASTVALIDATIONRESULT"
        LABEL_V_LASTVALIDATIONRESULT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel4
        '
        Panel4.Controls.Add(LABEL_V_ENABLEAUTOVALIDATION)
        Panel4.Location = New System.Drawing.Point(0, 0)
        Panel4.Margin = New System.Windows.Forms.Padding(0)
        Panel4.Name = "Panel4"
        Panel4.Size = New System.Drawing.Size(634, 34)
        Panel4.TabIndex = 116
        '
        'LABEL_V_ENABLEAUTOVALIDATION
        '
        LABEL_V_ENABLEAUTOVALIDATION.BackColor = System.Drawing.Color.Transparent
        LABEL_V_ENABLEAUTOVALIDATION.ForeColor = System.Drawing.SystemColors.ControlText
        LABEL_V_ENABLEAUTOVALIDATION.Location = New System.Drawing.Point(0, 0)
        LABEL_V_ENABLEAUTOVALIDATION.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LABEL_V_ENABLEAUTOVALIDATION.Name = "LABEL_V_ENABLEAUTOVALIDATION"
        LABEL_V_ENABLEAUTOVALIDATION.RightToLeft = System.Windows.Forms.RightToLeft.No
        LABEL_V_ENABLEAUTOVALIDATION.Size = New System.Drawing.Size(948, 34)
        LABEL_V_ENABLEAUTOVALIDATION.TabIndex = 110
        LABEL_V_ENABLEAUTOVALIDATION.Tag = "LABEL_V_ENABLEAUTOVALIDATION"
        LABEL_V_ENABLEAUTOVALIDATION.Text = "LABEL_V_ENABLEAUTOVALIDATION"
        LABEL_V_ENABLEAUTOVALIDATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel5
        '
        Panel5.Controls.Add(LABEL_V_VALIDATIONISENABLED)
        Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Panel5.Location = New System.Drawing.Point(0, 34)
        Panel5.Margin = New System.Windows.Forms.Padding(0)
        Panel5.Name = "Panel5"
        Panel5.Size = New System.Drawing.Size(868, 34)
        Panel5.TabIndex = 117
        '
        'LABEL_V_VALIDATIONISENABLED
        '
        LABEL_V_VALIDATIONISENABLED.BackColor = System.Drawing.Color.Transparent
        LABEL_V_VALIDATIONISENABLED.Dock = System.Windows.Forms.DockStyle.Fill
        LABEL_V_VALIDATIONISENABLED.ForeColor = System.Drawing.SystemColors.ControlText
        LABEL_V_VALIDATIONISENABLED.Location = New System.Drawing.Point(0, 0)
        LABEL_V_VALIDATIONISENABLED.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        LABEL_V_VALIDATIONISENABLED.Name = "LABEL_V_VALIDATIONISENABLED"
        LABEL_V_VALIDATIONISENABLED.RightToLeft = System.Windows.Forms.RightToLeft.No
        LABEL_V_VALIDATIONISENABLED.Size = New System.Drawing.Size(868, 34)
        LABEL_V_VALIDATIONISENABLED.TabIndex = 111
        LABEL_V_VALIDATIONISENABLED.Tag = "LABEL_V_VALIDATIONISENABLED"
        LABEL_V_VALIDATIONISENABLED.Text = "LABEL_V_VALIDATIONISENABLED"
        LABEL_V_VALIDATIONISENABLED.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ElfMainDataLayout
        '
        ElfMainDataLayout.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ElfMainDataLayout.ColumnCount = 2
        ElfMainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.16415!))
        ElfMainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.83585!))
        ElfMainDataLayout.Controls.Add(Panel13, 1, 2)
        ElfMainDataLayout.Controls.Add(Panel12, 0, 2)
        ElfMainDataLayout.Controls.Add(Panel10, 1, 1)
        ElfMainDataLayout.Controls.Add(Panel9, 0, 1)
        ElfMainDataLayout.Controls.Add(Panel7, 1, 0)
        ElfMainDataLayout.Controls.Add(Panel6, 0, 0)
        ElfMainDataLayout.Location = New System.Drawing.Point(6, 50)
        ElfMainDataLayout.Margin = New System.Windows.Forms.Padding(2)
        ElfMainDataLayout.Name = "ElfMainDataLayout"
        ElfMainDataLayout.RowCount = 4
        ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ElfMainDataLayout.Size = New System.Drawing.Size(700, 106)
        ElfMainDataLayout.TabIndex = 112
        '
        'Panel13
        '
        Panel13.Controls.Add(ElfIdBox)
        Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Panel13.Location = New System.Drawing.Point(337, 68)
        Panel13.Margin = New System.Windows.Forms.Padding(0)
        Panel13.Name = "Panel13"
        Panel13.Size = New System.Drawing.Size(363, 34)
        Panel13.TabIndex = 7
        '
        'ElfIdBox
        '
        ElfIdBox.BackColor = System.Drawing.Color.White
        ElfIdBox.Dock = System.Windows.Forms.DockStyle.Fill
        ElfIdBox.Enabled = False
        ElfIdBox.Location = New System.Drawing.Point(0, 0)
        ElfIdBox.Margin = New System.Windows.Forms.Padding(0)
        ElfIdBox.Name = "ElfIdBox"
        ElfIdBox.ReadOnly = True
        ElfIdBox.Size = New System.Drawing.Size(363, 28)
        ElfIdBox.TabIndex = 102
        ElfIdBox.TabStop = False
        '
        'Panel12
        '
        Panel12.Controls.Add(Label4)
        Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Panel12.Location = New System.Drawing.Point(0, 68)
        Panel12.Margin = New System.Windows.Forms.Padding(0)
        Panel12.Name = "Panel12"
        Panel12.Size = New System.Drawing.Size(337, 34)
        Panel12.TabIndex = 6
        '
        'Label4
        '
        Label4.BackColor = System.Drawing.Color.Transparent
        Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Label4.Location = New System.Drawing.Point(0, 0)
        Label4.Margin = New System.Windows.Forms.Padding(0)
        Label4.Name = "Label4"
        Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label4.Size = New System.Drawing.Size(337, 34)
        Label4.TabIndex = 109
        Label4.Tag = "TXT72"
        Label4.Text = "TXT72"
        Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel10
        '
        Panel10.Controls.Add(TableLayoutPanel3)
        Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Panel10.Location = New System.Drawing.Point(337, 34)
        Panel10.Margin = New System.Windows.Forms.Padding(0)
        Panel10.Name = "Panel10"
        Panel10.Size = New System.Drawing.Size(363, 34)
        Panel10.TabIndex = 4
        '
        'TableLayoutPanel3
        '
        TableLayoutPanel3.ColumnCount = 3
        TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.5535!))
        TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 31.73432!))
        TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.34317!))
        TableLayoutPanel3.Controls.Add(ElfStringIDSize, 2, 0)
        TableLayoutPanel3.Controls.Add(ElfStringIDNameBox, 0, 0)
        TableLayoutPanel3.Controls.Add(ElfStringIDAddress, 1, 0)
        TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel3.Name = "TableLayoutPanel3"
        TableLayoutPanel3.RowCount = 1
        TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayoutPanel3.Size = New System.Drawing.Size(363, 34)
        TableLayoutPanel3.TabIndex = 109
        '
        'ElfStringIDSize
        '
        ElfStringIDSize.BackColor = System.Drawing.Color.White
        ElfStringIDSize.Dock = System.Windows.Forms.DockStyle.Fill
        ElfStringIDSize.Enabled = False
        ElfStringIDSize.Location = New System.Drawing.Point(299, 0)
        ElfStringIDSize.Margin = New System.Windows.Forms.Padding(0)
        ElfStringIDSize.Name = "ElfStringIDSize"
        ElfStringIDSize.ReadOnly = True
        ElfStringIDSize.Size = New System.Drawing.Size(64, 28)
        ElfStringIDSize.TabIndex = 2
        ElfStringIDSize.TabStop = False
        '
        'ElfStringIDNameBox
        '
        ElfStringIDNameBox.BackColor = System.Drawing.Color.White
        ElfStringIDNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        ElfStringIDNameBox.Enabled = False
        ElfStringIDNameBox.Location = New System.Drawing.Point(0, 0)
        ElfStringIDNameBox.Margin = New System.Windows.Forms.Padding(0)
        ElfStringIDNameBox.Name = "ElfStringIDNameBox"
        ElfStringIDNameBox.ReadOnly = True
        ElfStringIDNameBox.Size = New System.Drawing.Size(184, 28)
        ElfStringIDNameBox.TabIndex = 0
        ElfStringIDNameBox.TabStop = False
        '
        'ElfStringIDAddress
        '
        ElfStringIDAddress.BackColor = System.Drawing.Color.White
        ElfStringIDAddress.Dock = System.Windows.Forms.DockStyle.Fill
        ElfStringIDAddress.Enabled = False
        ElfStringIDAddress.Location = New System.Drawing.Point(184, 0)
        ElfStringIDAddress.Margin = New System.Windows.Forms.Padding(0)
        ElfStringIDAddress.Name = "ElfStringIDAddress"
        ElfStringIDAddress.ReadOnly = True
        ElfStringIDAddress.Size = New System.Drawing.Size(115, 28)
        ElfStringIDAddress.TabIndex = 1
        ElfStringIDAddress.TabStop = False
        '
        'Panel9
        '
        Panel9.Controls.Add(Label26)
        Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Panel9.Location = New System.Drawing.Point(0, 34)
        Panel9.Margin = New System.Windows.Forms.Padding(0)
        Panel9.Name = "Panel9"
        Panel9.Size = New System.Drawing.Size(337, 34)
        Panel9.TabIndex = 3
        '
        'Label26
        '
        Label26.BackColor = System.Drawing.Color.Transparent
        Label26.Dock = System.Windows.Forms.DockStyle.Fill
        Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Label26.Location = New System.Drawing.Point(0, 0)
        Label26.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Label26.Name = "Label26"
        Label26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label26.Size = New System.Drawing.Size(337, 34)
        Label26.TabIndex = 108
        Label26.Tag = "TXT75"
        Label26.Text = "TXT75"
        Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel7
        '
        Panel7.Controls.Add(TableLayout_ELFName_ELFDate)
        Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Panel7.Location = New System.Drawing.Point(337, 0)
        Panel7.Margin = New System.Windows.Forms.Padding(0)
        Panel7.Name = "Panel7"
        Panel7.Size = New System.Drawing.Size(363, 34)
        Panel7.TabIndex = 1
        '
        'TableLayout_ELFName_ELFDate
        '
        TableLayout_ELFName_ELFDate.ColumnCount = 2
        TableLayout_ELFName_ELFDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayout_ELFName_ELFDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 206.0!))
        TableLayout_ELFName_ELFDate.Controls.Add(ELFDateBox, 1, 0)
        TableLayout_ELFName_ELFDate.Controls.Add(ElfNameBox, 0, 0)
        TableLayout_ELFName_ELFDate.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayout_ELFName_ELFDate.Location = New System.Drawing.Point(0, 0)
        TableLayout_ELFName_ELFDate.Margin = New System.Windows.Forms.Padding(0)
        TableLayout_ELFName_ELFDate.Name = "TableLayout_ELFName_ELFDate"
        TableLayout_ELFName_ELFDate.RowCount = 1
        TableLayout_ELFName_ELFDate.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TableLayout_ELFName_ELFDate.Size = New System.Drawing.Size(363, 34)
        TableLayout_ELFName_ELFDate.TabIndex = 0
        '
        'ELFDateBox
        '
        ELFDateBox.BackColor = System.Drawing.Color.White
        ELFDateBox.Dock = System.Windows.Forms.DockStyle.Fill
        ELFDateBox.Enabled = False
        ELFDateBox.Location = New System.Drawing.Point(157, 2)
        ELFDateBox.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        ELFDateBox.Name = "ELFDateBox"
        ELFDateBox.ReadOnly = True
        ELFDateBox.Size = New System.Drawing.Size(206, 28)
        ELFDateBox.TabIndex = 102
        ELFDateBox.TabStop = False
        '
        'ElfNameBox
        '
        ElfNameBox.BackColor = System.Drawing.Color.White
        ElfNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        ElfNameBox.Enabled = False
        ElfNameBox.Location = New System.Drawing.Point(0, 2)
        ElfNameBox.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        ElfNameBox.Name = "ElfNameBox"
        ElfNameBox.ReadOnly = True
        ElfNameBox.Size = New System.Drawing.Size(157, 28)
        ElfNameBox.TabIndex = 101
        ElfNameBox.TabStop = False
        '
        'Panel6
        '
        Panel6.Controls.Add(Label3)
        Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Panel6.Location = New System.Drawing.Point(0, 0)
        Panel6.Margin = New System.Windows.Forms.Padding(0)
        Panel6.Name = "Panel6"
        Panel6.Size = New System.Drawing.Size(337, 34)
        Panel6.TabIndex = 0
        '
        'Label3
        '
        Label3.BackColor = System.Drawing.Color.Transparent
        Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Label3.Location = New System.Drawing.Point(0, 0)
        Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Label3.Name = "Label3"
        Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Label3.Size = New System.Drawing.Size(337, 34)
        Label3.TabIndex = 108
        Label3.Tag = "TXT71"
        Label3.Text = "TXT71"
        Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageScalings
        '
        TabPageScalings.Controls.Add(Scalings_Sfondo)
        TabPageScalings.Location = New System.Drawing.Point(4, 31)
        TabPageScalings.Margin = New System.Windows.Forms.Padding(2)
        TabPageScalings.Name = "TabPageScalings"
        TabPageScalings.Size = New System.Drawing.Size(1006, 708)
        TabPageScalings.TabIndex = 4
        TabPageScalings.Text = "scalings"
        TabPageScalings.UseVisualStyleBackColor = True
        '
        'Scalings_Sfondo
        '
        Scalings_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Scalings_Sfondo.Location = New System.Drawing.Point(0, 0)
        Scalings_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Scalings_Sfondo.Name = "Scalings_Sfondo"
        Scalings_Sfondo.Size = New System.Drawing.Size(1006, 708)
        Scalings_Sfondo.TabIndex = 1
        '
        'TabPageIncrements
        '
        TabPageIncrements.Controls.Add(Increments_Sfondo)
        TabPageIncrements.Location = New System.Drawing.Point(4, 31)
        TabPageIncrements.Margin = New System.Windows.Forms.Padding(2)
        TabPageIncrements.Name = "TabPageIncrements"
        TabPageIncrements.Size = New System.Drawing.Size(1006, 708)
        TabPageIncrements.TabIndex = 4
        TabPageIncrements.Text = "increments"
        TabPageIncrements.UseVisualStyleBackColor = True
        '
        'Increments_Sfondo
        '
        Increments_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Increments_Sfondo.Location = New System.Drawing.Point(0, 0)
        Increments_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Increments_Sfondo.Name = "Increments_Sfondo"
        Increments_Sfondo.Size = New System.Drawing.Size(1006, 708)
        Increments_Sfondo.TabIndex = 1
        '
        'TabPageGroups
        '
        TabPageGroups.Controls.Add(Groups_Sfondo)
        TabPageGroups.Location = New System.Drawing.Point(4, 31)
        TabPageGroups.Margin = New System.Windows.Forms.Padding(2)
        TabPageGroups.Name = "TabPageGroups"
        TabPageGroups.Size = New System.Drawing.Size(1006, 708)
        TabPageGroups.TabIndex = 5
        TabPageGroups.Text = "gruppi"
        TabPageGroups.UseVisualStyleBackColor = True
        '
        'Groups_Sfondo
        '
        Groups_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Groups_Sfondo.Location = New System.Drawing.Point(0, 0)
        Groups_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Groups_Sfondo.Name = "Groups_Sfondo"
        Groups_Sfondo.Size = New System.Drawing.Size(1006, 708)
        Groups_Sfondo.TabIndex = 8
        '
        'TabPageChannels
        '
        TabPageChannels.Controls.Add(Channels_Sfondo)
        TabPageChannels.Location = New System.Drawing.Point(4, 31)
        TabPageChannels.Margin = New System.Windows.Forms.Padding(0)
        TabPageChannels.Name = "TabPageChannels"
        TabPageChannels.Size = New System.Drawing.Size(1006, 708)
        TabPageChannels.TabIndex = 1
        TabPageChannels.Text = "canali"
        TabPageChannels.UseVisualStyleBackColor = True
        '
        'Channels_Sfondo
        '
        Channels_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Channels_Sfondo.Location = New System.Drawing.Point(0, 0)
        Channels_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Channels_Sfondo.Name = "Channels_Sfondo"
        Channels_Sfondo.Size = New System.Drawing.Size(1006, 708)
        Channels_Sfondo.TabIndex = 0
        '
        'TabPageVirtualChannels
        '
        TabPageVirtualChannels.Controls.Add(VirtualChannels_Sfondo)
        TabPageVirtualChannels.Location = New System.Drawing.Point(4, 31)
        TabPageVirtualChannels.Margin = New System.Windows.Forms.Padding(2)
        TabPageVirtualChannels.Name = "TabPageVirtualChannels"
        TabPageVirtualChannels.Size = New System.Drawing.Size(1006, 708)
        TabPageVirtualChannels.TabIndex = 6
        TabPageVirtualChannels.Text = "Virtual Channels"
        TabPageVirtualChannels.UseVisualStyleBackColor = True
        '
        'VirtualChannels_Sfondo
        '
        VirtualChannels_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        VirtualChannels_Sfondo.Location = New System.Drawing.Point(0, 0)
        VirtualChannels_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        VirtualChannels_Sfondo.Name = "VirtualChannels_Sfondo"
        VirtualChannels_Sfondo.Size = New System.Drawing.Size(1006, 708)
        VirtualChannels_Sfondo.TabIndex = 1
        '
        'TabPageCalibrations
        '
        TabPageCalibrations.Controls.Add(TabCalibrationsObjects)
        TabPageCalibrations.Location = New System.Drawing.Point(4, 31)
        TabPageCalibrations.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrations.Name = "TabPageCalibrations"
        TabPageCalibrations.Padding = New System.Windows.Forms.Padding(2)
        TabPageCalibrations.Size = New System.Drawing.Size(1006, 708)
        TabPageCalibrations.TabIndex = 2
        TabPageCalibrations.Text = "Cal  parameters "
        TabPageCalibrations.UseVisualStyleBackColor = True
        '
        'TabCalibrationsObjects
        '
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationTypes)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationLimits)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationFormulas)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationValues)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationCurves)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationMaps)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationCuboids)
        TabCalibrationsObjects.Controls.Add(TabPageCalibrationSharedAxes)
        TabCalibrationsObjects.Dock = System.Windows.Forms.DockStyle.Fill
        TabCalibrationsObjects.Location = New System.Drawing.Point(2, 2)
        TabCalibrationsObjects.Margin = New System.Windows.Forms.Padding(2)
        TabCalibrationsObjects.Name = "TabCalibrationsObjects"
        TabCalibrationsObjects.SelectedIndex = 0
        TabCalibrationsObjects.Size = New System.Drawing.Size(1002, 704)
        TabCalibrationsObjects.TabIndex = 0
        '
        'TabPageCalibrationTypes
        '
        TabPageCalibrationTypes.Controls.Add(Types_Sfondo)
        TabPageCalibrationTypes.Location = New System.Drawing.Point(4, 31)
        TabPageCalibrationTypes.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationTypes.Name = "TabPageCalibrationTypes"
        TabPageCalibrationTypes.Size = New System.Drawing.Size(994, 669)
        TabPageCalibrationTypes.TabIndex = 0
        TabPageCalibrationTypes.Tag = "Types"
        TabPageCalibrationTypes.Text = "Types"
        TabPageCalibrationTypes.UseVisualStyleBackColor = True
        '
        'Types_Sfondo
        '
        Types_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Types_Sfondo.Location = New System.Drawing.Point(0, 0)
        Types_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Types_Sfondo.Name = "Types_Sfondo"
        Types_Sfondo.Size = New System.Drawing.Size(994, 669)
        Types_Sfondo.TabIndex = 0
        '
        'TabPageCalibrationLimits
        '
        TabPageCalibrationLimits.Controls.Add(Limits_Sfondo)
        TabPageCalibrationLimits.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationLimits.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationLimits.Name = "TabPageCalibrationLimits"
        TabPageCalibrationLimits.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationLimits.TabIndex = 5
        TabPageCalibrationLimits.Tag = "Limits"
        TabPageCalibrationLimits.Text = "Limits"
        TabPageCalibrationLimits.UseVisualStyleBackColor = True
        '
        'Limits_Sfondo
        '
        Limits_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Limits_Sfondo.Location = New System.Drawing.Point(0, 0)
        Limits_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Limits_Sfondo.Name = "Limits_Sfondo"
        Limits_Sfondo.Size = New System.Drawing.Size(994, 671)
        Limits_Sfondo.TabIndex = 110
        '
        'TabPageCalibrationFormulas
        '
        TabPageCalibrationFormulas.Controls.Add(Formulas_Sfondo)
        TabPageCalibrationFormulas.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationFormulas.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationFormulas.Name = "TabPageCalibrationFormulas"
        TabPageCalibrationFormulas.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationFormulas.TabIndex = 6
        TabPageCalibrationFormulas.Tag = "Formulas"
        TabPageCalibrationFormulas.Text = "Formulas"
        TabPageCalibrationFormulas.UseVisualStyleBackColor = True
        '
        'Formulas_Sfondo
        '
        Formulas_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Formulas_Sfondo.Location = New System.Drawing.Point(0, 0)
        Formulas_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Formulas_Sfondo.Name = "Formulas_Sfondo"
        Formulas_Sfondo.Size = New System.Drawing.Size(994, 671)
        Formulas_Sfondo.TabIndex = 110
        '
        'TabPageCalibrationValues
        '
        TabPageCalibrationValues.Controls.Add(Values_Sfondo)
        TabPageCalibrationValues.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationValues.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationValues.Name = "TabPageCalibrationValues"
        TabPageCalibrationValues.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationValues.TabIndex = 6
        TabPageCalibrationValues.Tag = ""
        TabPageCalibrationValues.Text = "Values"
        TabPageCalibrationValues.UseVisualStyleBackColor = True
        '
        'Values_Sfondo
        '
        Values_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Values_Sfondo.Location = New System.Drawing.Point(0, 0)
        Values_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Values_Sfondo.Name = "Values_Sfondo"
        Values_Sfondo.Size = New System.Drawing.Size(994, 671)
        Values_Sfondo.TabIndex = 111
        '
        'TabPageCalibrationCurves
        '
        TabPageCalibrationCurves.Controls.Add(Curves_Sfondo)
        TabPageCalibrationCurves.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationCurves.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationCurves.Name = "TabPageCalibrationCurves"
        TabPageCalibrationCurves.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationCurves.TabIndex = 7
        TabPageCalibrationCurves.Text = "Curves"
        TabPageCalibrationCurves.UseVisualStyleBackColor = True
        '
        'Curves_Sfondo
        '
        Curves_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Curves_Sfondo.Location = New System.Drawing.Point(0, 0)
        Curves_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Curves_Sfondo.Name = "Curves_Sfondo"
        Curves_Sfondo.Size = New System.Drawing.Size(994, 671)
        Curves_Sfondo.TabIndex = 112
        '
        'TabPageCalibrationMaps
        '
        TabPageCalibrationMaps.Controls.Add(Maps_Sfondo)
        TabPageCalibrationMaps.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationMaps.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationMaps.Name = "TabPageCalibrationMaps"
        TabPageCalibrationMaps.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationMaps.TabIndex = 8
        TabPageCalibrationMaps.Text = "Maps"
        TabPageCalibrationMaps.UseVisualStyleBackColor = True
        '
        'Maps_Sfondo
        '
        Maps_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Maps_Sfondo.Location = New System.Drawing.Point(0, 0)
        Maps_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Maps_Sfondo.Name = "Maps_Sfondo"
        Maps_Sfondo.Size = New System.Drawing.Size(994, 671)
        Maps_Sfondo.TabIndex = 0
        '
        'TabPageCalibrationCuboids
        '
        TabPageCalibrationCuboids.Controls.Add(Cuboids_Sfondo)
        TabPageCalibrationCuboids.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationCuboids.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationCuboids.Name = "TabPageCalibrationCuboids"
        TabPageCalibrationCuboids.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationCuboids.TabIndex = 9
        TabPageCalibrationCuboids.Text = "Cuboids"
        TabPageCalibrationCuboids.UseVisualStyleBackColor = True
        '
        'Cuboids_Sfondo
        '
        Cuboids_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Cuboids_Sfondo.Location = New System.Drawing.Point(0, 0)
        Cuboids_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        Cuboids_Sfondo.Name = "Cuboids_Sfondo"
        Cuboids_Sfondo.Size = New System.Drawing.Size(994, 671)
        Cuboids_Sfondo.TabIndex = 13
        '
        'TabPageCalibrationSharedAxes
        '
        TabPageCalibrationSharedAxes.Controls.Add(SharedAxes_Sfondo)
        TabPageCalibrationSharedAxes.Location = New System.Drawing.Point(4, 29)
        TabPageCalibrationSharedAxes.Margin = New System.Windows.Forms.Padding(2)
        TabPageCalibrationSharedAxes.Name = "TabPageCalibrationSharedAxes"
        TabPageCalibrationSharedAxes.Size = New System.Drawing.Size(994, 671)
        TabPageCalibrationSharedAxes.TabIndex = 10
        TabPageCalibrationSharedAxes.Text = "Shared Axes"
        TabPageCalibrationSharedAxes.UseVisualStyleBackColor = True
        '
        'SharedAxes_Sfondo
        '
        SharedAxes_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        SharedAxes_Sfondo.Location = New System.Drawing.Point(0, 0)
        SharedAxes_Sfondo.Margin = New System.Windows.Forms.Padding(2)
        SharedAxes_Sfondo.Name = "SharedAxes_Sfondo"
        SharedAxes_Sfondo.Size = New System.Drawing.Size(994, 671)
        SharedAxes_Sfondo.TabIndex = 14
        '
        'TabPageMemoryMap
        '
        TabPageMemoryMap.Location = New System.Drawing.Point(4, 31)
        TabPageMemoryMap.Margin = New System.Windows.Forms.Padding(0)
        TabPageMemoryMap.Name = "TabPageMemoryMap"
        TabPageMemoryMap.Size = New System.Drawing.Size(1006, 708)
        TabPageMemoryMap.TabIndex = 3
        TabPageMemoryMap.Text = "Memory Map"
        TabPageMemoryMap.UseVisualStyleBackColor = True
        '
        'MainLayOut
        '
        MainLayOut.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        MainLayOut.BackColor = System.Drawing.Color.Transparent
        MainLayOut.ColumnCount = 1
        MainLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        MainLayOut.Controls.Add(Panel1, 0, 0)
        MainLayOut.Controls.Add(Info, 0, 1)
        MainLayOut.Location = New System.Drawing.Point(0, 38)
        MainLayOut.Margin = New System.Windows.Forms.Padding(0)
        MainLayOut.Name = "MainLayOut"
        MainLayOut.RowCount = 2
        MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        MainLayOut.Size = New System.Drawing.Size(1018, 785)
        MainLayOut.TabIndex = 1
        '
        'Info
        '
        Info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {UsedMemory, GeneralProgressBar})
        Info.Location = New System.Drawing.Point(0, 763)
        Info.Name = "Info"
        Info.Padding = New System.Windows.Forms.Padding(2, 0, 22, 0)
        Info.Size = New System.Drawing.Size(1018, 22)
        Info.TabIndex = 0
        Info.Text = "StatusStrip1"
        '
        'UsedMemory
        '
        UsedMemory.Name = "UsedMemory"
        UsedMemory.Size = New System.Drawing.Size(0, 15)
        '
        'GeneralProgressBar
        '
        GeneralProgressBar.AutoSize = False
        GeneralProgressBar.Name = "GeneralProgressBar"
        GeneralProgressBar.Size = New System.Drawing.Size(310, 14)
        GeneralProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        GeneralProgressBar.Visible = False
        '
        'TableLayoutPanel5
        '
        TableLayoutPanel5.ColumnCount = 2
        TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 90.0!))
        TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel5.Controls.Add(Label24, 0, 0)
        TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel5.Name = "TableLayoutPanel5"
        TableLayoutPanel5.RowCount = 1
        TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel5.Size = New System.Drawing.Size(200, 100)
        TableLayoutPanel5.TabIndex = 0
        '
        'Label24
        '
        Label24.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Label24.Location = New System.Drawing.Point(3, 43)
        Label24.Name = "Label24"
        Label24.Size = New System.Drawing.Size(174, 13)
        Label24.TabIndex = 2
        Label24.Tag = "TXT226"
        Label24.Text = "resetvar"
        Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox2
        '
        TextBox2.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        TextBox2.Location = New System.Drawing.Point(437, 3)
        TextBox2.Name = "TextBox2"
        TextBox2.Size = New System.Drawing.Size(43, 26)
        TextBox2.TabIndex = 7
        TextBox2.Tag = "XA_ResetECUAddress"
        '
        'GroupBox1
        '
        GroupBox1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        GroupBox1.Controls.Add(TextBox1)
        GroupBox1.Location = New System.Drawing.Point(0, 0)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New System.Drawing.Size(200, 100)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        '
        'TextBox1
        '
        TextBox1.Location = New System.Drawing.Point(455, 16)
        TextBox1.Name = "TextBox1"
        TextBox1.Size = New System.Drawing.Size(34, 26)
        TextBox1.TabIndex = 3
        TextBox1.Tag = "CalibrationType"
        TextBox1.Visible = False
        '
        'TableLayoutPanel4
        '
        TableLayoutPanel4.ColumnCount = 5
        TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        TableLayoutPanel4.Controls.Add(Label1, 2, 0)
        TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        TableLayoutPanel4.Name = "TableLayoutPanel4"
        TableLayoutPanel4.RowCount = 1
        TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel4.Size = New System.Drawing.Size(200, 100)
        TableLayoutPanel4.TabIndex = 0
        '
        'Label1
        '
        Label1.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Label1.Location = New System.Drawing.Point(53, 41)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(24, 18)
        Label1.TabIndex = 2
        Label1.Tag = "TXT202"
        Label1.Text = "mode"
        Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Label2.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Label2.Location = New System.Drawing.Point(3, 41)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(24, 18)
        Label2.TabIndex = 1
        Label2.Tag = "TXT201"
        Label2.Text = "id"
        Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MainTimer
        '
        GetMainTimer().Interval = 500
        '
        'DeviceEditorForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1018, 821)
        Me.Controls.Add(Toolbarmain)
        Me.Controls.Add(MainLayOut)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 28)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MinimumSize = New System.Drawing.Size(800, 800)
        Me.Name = "FrmDeviceEditor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "-"
        Toolbarmain.ResumeLayout(False)
        Toolbarmain.PerformLayout()
        Panel1.ResumeLayout(False)
        MainTabs.ResumeLayout(False)
        TabPageGeneral.ResumeLayout(False)
        ContenitorePrimaPagina.ResumeLayout(False)
        TopLayout.ResumeLayout(False)
        GroupDesc.ResumeLayout(False)
        GroupDesc.PerformLayout()
        ByteOrderGroup.ResumeLayout(False)
        xSBLayout.ResumeLayout(False)
        xSBLayout.PerformLayout()
        CommunicationGroup.ResumeLayout(False)
        ContenitoreIDCAN1.ResumeLayout(False)
        IDListLayout.ResumeLayout(False)
        CType(IDGrid, System.ComponentModel.ISupportInitialize).EndInit()
        IDCommandLayout.ResumeLayout(False)
        ContenitoreIDCAN2.ResumeLayout(False)
        GruppoCanidsApplicativo.ResumeLayout(False)
        LineBitrateIdLayout.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        LayoutExtendedID_App.ResumeLayout(False)
        TableLayoutPanel13.ResumeLayout(False)
        TableLayoutPanel18.ResumeLayout(False)
        TableLayoutPanel14.ResumeLayout(False)
        TableLayoutPanel14.PerformLayout()
        TableLayoutPanel15.ResumeLayout(False)
        TableLayoutPanel15.PerformLayout()
        TableLayout_ID_ELVENO.ResumeLayout(False)
        TableLayout_ID_ELVENO.PerformLayout()
        GruppoCanidsKernel.ResumeLayout(False)
        LineBitrateIdLayout_Kernel.ResumeLayout(False)
        TableLayoutPanel16.ResumeLayout(False)
        TableLayoutPanel12.ResumeLayout(False)
        TableLayoutPanel12.PerformLayout()
        TableLayoutPanel11.ResumeLayout(False)
        TableLayoutPanel11.PerformLayout()
        TableLayoutPanel10.ResumeLayout(False)
        TableLayoutPanel10.PerformLayout()
        TableLayoutPanel8.ResumeLayout(False)
        TableLayoutPanel8.PerformLayout()
        TableLayoutPanel6.ResumeLayout(False)
        TableLayoutPanel7.ResumeLayout(False)
        TableLayoutPanel7.PerformLayout()
        TableLayoutPanel19.ResumeLayout(False)
        TableLayoutPanel9.ResumeLayout(False)
        LayoutExtendedID_Kernel.ResumeLayout(False)
        TranslationGroup.ResumeLayout(False)
        TranslationPanel.ResumeLayout(False)
        CType(TranslationPicture, System.ComponentModel.ISupportInitialize).EndInit()
        TraslationOptionsLayout.ResumeLayout(False)
        TranslationOptionsPanel.ResumeLayout(False)
        bottomoptionslayout.ResumeLayout(False)
        TabPageELF.ResumeLayout(False)
        ContenitorePaginaELF.ResumeLayout(False)
        ELFGroup.ResumeLayout(False)
        ElfMainDataLayout2.ResumeLayout(False)
        Panel16.ResumeLayout(False)
        Panel19.ResumeLayout(False)
        ELFValidationGroup.ResumeLayout(False)
        InclusionsGroup.ResumeLayout(False)
        TableLayoutPanel17.ResumeLayout(False)
        TableLayoutPanel17.PerformLayout()
        ExclusionsGroup.ResumeLayout(False)
        ExclusionsLayout.ResumeLayout(False)
        ExclusionsLayout.PerformLayout()
        ElfValidationLayout.ResumeLayout(False)
        Panel3.ResumeLayout(False)
        Panel3.PerformLayout()
        Panel2.ResumeLayout(False)
        Panel2.PerformLayout()
        Panel4.ResumeLayout(False)
        Panel5.ResumeLayout(False)
        ElfMainDataLayout.ResumeLayout(False)
        Panel13.ResumeLayout(False)
        Panel13.PerformLayout()
        Panel12.ResumeLayout(False)
        Panel10.ResumeLayout(False)
        TableLayoutPanel3.ResumeLayout(False)
        TableLayoutPanel3.PerformLayout()
        Panel9.ResumeLayout(False)
        Panel7.ResumeLayout(False)
        TableLayout_ELFName_ELFDate.ResumeLayout(False)
        TableLayout_ELFName_ELFDate.PerformLayout()
        Panel6.ResumeLayout(False)
        TabPageScalings.ResumeLayout(False)
        TabPageIncrements.ResumeLayout(False)
        TabPageGroups.ResumeLayout(False)
        TabPageChannels.ResumeLayout(False)
        TabPageVirtualChannels.ResumeLayout(False)
        TabPageCalibrations.ResumeLayout(False)
        TabCalibrationsObjects.ResumeLayout(False)
        TabPageCalibrationTypes.ResumeLayout(False)
        TabPageCalibrationLimits.ResumeLayout(False)
        TabPageCalibrationFormulas.ResumeLayout(False)
        TabPageCalibrationValues.ResumeLayout(False)
        TabPageCalibrationCurves.ResumeLayout(False)
        TabPageCalibrationMaps.ResumeLayout(False)
        TabPageCalibrationCuboids.ResumeLayout(False)
        TabPageCalibrationSharedAxes.ResumeLayout(False)
        MainLayOut.ResumeLayout(False)
        MainLayOut.PerformLayout()
        Info.ResumeLayout(False)
        Info.PerformLayout()
        TableLayoutPanel5.ResumeLayout(False)
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        TableLayoutPanel4.ResumeLayout(False)
        CType(GetValuesSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetTypesSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetScalingsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetIncrementsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetGroupsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetLimitsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetFormulasSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetCurvesSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetMapsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetCuboidsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetChannelsSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetMemoryMapSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetMemoryDownloadSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetCalibrationBindingSource(), System.ComponentModel.ISupportInitialize).EndInit()
        CType(GetIdListBindingSource(), System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class

End Namespace
