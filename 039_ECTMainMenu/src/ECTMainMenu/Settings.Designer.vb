Namespace ECTMainMenu
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Settings
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Settings))
        CommandLayout = New TableLayoutPanel()
        Cancel_Button = New Button()
        OK_Button = New Button()
        ProxyGroup = New GroupBox()
        GroupBox1 = New GroupBox()
        GroupBox3 = New GroupBox()
        TableLayoutPanel2 = New TableLayoutPanel()
        HTTPProxyURID = New TextBox()
        HTTPProxyPortD = New TextBox()
        HTTPProxyURI_labelD = New Label()
        HTTPProxyPort_labelD = New Label()
        DefaultProxyO = New RadioButton()
        CustomProxyO = New RadioButton()
        GroupBox2 = New GroupBox()
        ProxySettingsLayout = New TableLayoutPanel()
        HTTPProxyURI = New TextBox()
        HTTPProxyPort = New TextBox()
        HTTPProxyURI_label = New Label()
        HTTPProxyPort_label = New Label()
        ProxyEnable = New CheckBox()
        look = New GroupBox()
        MainWindowBorderIsVisible = New CheckBox()
        autohide = New CheckBox()
        AllowDataDownloadToCheckForUpdates = New CheckBox()
        Connection = New GroupBox()
        ELVENOLogger = New GroupBox()
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery = New CheckBox()
        FontSizeGroup = New GroupBox()
        FontSizeInput = New DevComponents.Editors.IntegerInput()
        ASAPMenu = New CheckBox()
        Asap3Group = New GroupBox()
        LanguageGroup = New GroupBox()
        LanguageCombo = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Italiano = New DevComponents.Editors.ComboItem()
        English = New DevComponents.Editors.ComboItem()
        PictureBox1 = New PictureBox()
        ServerGroup = New GroupBox()
        iplayout = New TableLayoutPanel()
        ThisPcOption = New RadioButton()
        IPTEXT = New DevComponents.Editors.IpAddressInput()
        OtherPcOption = New RadioButton()
        SearchForServer = New Button()
        PictureBox2 = New PictureBox()
        WorkSpace = New GroupBox()
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup = New CheckBox()
        OscilloscopeGroup = New GroupBox()
        OSCILLOSCOPEMenu = New CheckBox()
        DeviceEditorGroup = New GroupBox()
        DEVICEEDITORMenu = New CheckBox()
        Applications = New TableLayoutPanel()
        ECULoggerGroup = New GroupBox()
        ECULOGGERMenu = New CheckBox()
        MainTableLayout = New TableLayoutPanel()
        DataFolderGroup = New GroupBox()
        OpenDataFolder = New Button()
        DataFolderIsSubDirOfProgramdataOrCustom = New RadioButton()
        DataFolderIsInstallationFolder = New RadioButton()
        DbServerStatusLabel = New Label()
        CommandLayout.SuspendLayout()
        ProxyGroup.SuspendLayout()
        GroupBox1.SuspendLayout()
        GroupBox3.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        GroupBox2.SuspendLayout()
        ProxySettingsLayout.SuspendLayout()
        look.SuspendLayout()
        Connection.SuspendLayout()
        ELVENOLogger.SuspendLayout()
        FontSizeGroup.SuspendLayout()
        CType(FontSizeInput, ComponentModel.ISupportInitialize).BeginInit()
        Asap3Group.SuspendLayout()
        LanguageGroup.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        ServerGroup.SuspendLayout()
        iplayout.SuspendLayout()
        CType(IPTEXT, ComponentModel.ISupportInitialize).BeginInit()
        CType(PictureBox2, ComponentModel.ISupportInitialize).BeginInit()
        WorkSpace.SuspendLayout()
        OscilloscopeGroup.SuspendLayout()
        DeviceEditorGroup.SuspendLayout()
        Applications.SuspendLayout()
        ECULoggerGroup.SuspendLayout()
        MainTableLayout.SuspendLayout()
        DataFolderGroup.SuspendLayout()
        SuspendLayout()
        ' 
        ' CommandLayout
        ' 
        CommandLayout.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        CommandLayout.ColumnCount = 2
        CommandLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        CommandLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        CommandLayout.Controls.Add(Cancel_Button, 1, 0)
        CommandLayout.Controls.Add(OK_Button, 0, 0)
        CommandLayout.Location = New Point(828, 618)
        CommandLayout.Margin = New Padding(4)
        CommandLayout.Name = "CommandLayout"
        CommandLayout.RowCount = 1
        CommandLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        CommandLayout.Size = New Size(363, 54)
        CommandLayout.TabIndex = 0
        ' 
        ' Cancel_Button
        ' 
        Cancel_Button.Anchor = AnchorStyles.None
        Cancel_Button.DialogResult = DialogResult.Cancel
        Cancel_Button.Location = New Point(186, 6)
        Cancel_Button.Margin = New Padding(4)
        Cancel_Button.Name = "Cancel_Button"
        Cancel_Button.Size = New Size(172, 42)
        Cancel_Button.TabIndex = 1
        Cancel_Button.Tag = "Cancel_Button"
        Cancel_Button.Text = "Cancel"
        ' 
        ' OK_Button
        ' 
        OK_Button.Anchor = AnchorStyles.None
        OK_Button.Location = New Point(4, 6)
        OK_Button.Margin = New Padding(4)
        OK_Button.Name = "OK_Button"
        OK_Button.Size = New Size(172, 42)
        OK_Button.TabIndex = 0
        OK_Button.Tag = "Ok_Button"
        OK_Button.Text = "OK"
        ' 
        ' ProxyGroup
        ' 
        ProxyGroup.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ProxyGroup.Controls.Add(GroupBox1)
        ProxyGroup.Controls.Add(ProxyEnable)
        ProxyGroup.Location = New Point(9, 28)
        ProxyGroup.Margin = New Padding(4)
        ProxyGroup.Name = "ProxyGroup"
        ProxyGroup.Padding = New Padding(4)
        ProxyGroup.Size = New Size(1148, 296)
        ProxyGroup.TabIndex = 0
        ProxyGroup.TabStop = False
        ProxyGroup.Tag = "ProxyGroup"
        ProxyGroup.Text = "ProxyGroup"
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox1.Controls.Add(GroupBox3)
        GroupBox1.Controls.Add(DefaultProxyO)
        GroupBox1.Controls.Add(CustomProxyO)
        GroupBox1.Controls.Add(GroupBox2)
        GroupBox1.Location = New Point(9, 63)
        GroupBox1.Margin = New Padding(4)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New Padding(4)
        GroupBox1.Size = New Size(1130, 220)
        GroupBox1.TabIndex = 1
        GroupBox1.TabStop = False
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox3.Controls.Add(TableLayoutPanel2)
        GroupBox3.Location = New Point(378, 14)
        GroupBox3.Margin = New Padding(4)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Padding = New Padding(4)
        GroupBox3.Size = New Size(742, 99)
        GroupBox3.TabIndex = 5
        GroupBox3.TabStop = False
        ' 
        ' TableLayoutPanel2
        ' 
        TableLayoutPanel2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TableLayoutPanel2.ColumnCount = 2
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 41.10787F))
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 58.89213F))
        TableLayoutPanel2.Controls.Add(HTTPProxyURID, 1, 0)
        TableLayoutPanel2.Controls.Add(HTTPProxyPortD, 1, 1)
        TableLayoutPanel2.Controls.Add(HTTPProxyURI_labelD, 0, 0)
        TableLayoutPanel2.Controls.Add(HTTPProxyPort_labelD, 0, 1)
        TableLayoutPanel2.Enabled = False
        TableLayoutPanel2.Location = New Point(9, 15)
        TableLayoutPanel2.Margin = New Padding(4)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel2.RowCount = 3
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.Size = New Size(724, 75)
        TableLayoutPanel2.TabIndex = 1
        ' 
        ' HTTPProxyURID
        ' 
        HTTPProxyURID.Dock = DockStyle.Fill
        HTTPProxyURID.Location = New Point(301, 4)
        HTTPProxyURID.Margin = New Padding(4)
        HTTPProxyURID.Name = "HTTPProxyURID"
        HTTPProxyURID.ReadOnly = True
        HTTPProxyURID.Size = New Size(419, 26)
        HTTPProxyURID.TabIndex = 0
        ' 
        ' HTTPProxyPortD
        ' 
        HTTPProxyPortD.Dock = DockStyle.Fill
        HTTPProxyPortD.Location = New Point(301, 40)
        HTTPProxyPortD.Margin = New Padding(4)
        HTTPProxyPortD.Name = "HTTPProxyPortD"
        HTTPProxyPortD.ReadOnly = True
        HTTPProxyPortD.Size = New Size(419, 26)
        HTTPProxyPortD.TabIndex = 1
        ' 
        ' HTTPProxyURI_labelD
        ' 
        HTTPProxyURI_labelD.AutoSize = True
        HTTPProxyURI_labelD.Dock = DockStyle.Fill
        HTTPProxyURI_labelD.Location = New Point(4, 0)
        HTTPProxyURI_labelD.Margin = New Padding(4, 0, 4, 0)
        HTTPProxyURI_labelD.Name = "HTTPProxyURI_labelD"
        HTTPProxyURI_labelD.Size = New Size(289, 36)
        HTTPProxyURI_labelD.TabIndex = 0
        HTTPProxyURI_labelD.Tag = "HTTPProxyURI_label"
        HTTPProxyURI_labelD.Text = "HTTPProxyURI_label"
        HTTPProxyURI_labelD.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' HTTPProxyPort_labelD
        ' 
        HTTPProxyPort_labelD.AutoSize = True
        HTTPProxyPort_labelD.Dock = DockStyle.Fill
        HTTPProxyPort_labelD.Location = New Point(4, 36)
        HTTPProxyPort_labelD.Margin = New Padding(4, 0, 4, 0)
        HTTPProxyPort_labelD.Name = "HTTPProxyPort_labelD"
        HTTPProxyPort_labelD.Size = New Size(289, 36)
        HTTPProxyPort_labelD.TabIndex = 2
        HTTPProxyPort_labelD.Tag = "HTTPProxyPort_label"
        HTTPProxyPort_labelD.Text = "HTTPProxyPort_label"
        HTTPProxyPort_labelD.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' DefaultProxyO
        ' 
        DefaultProxyO.CheckAlign = ContentAlignment.MiddleRight
        DefaultProxyO.Location = New Point(10, 33)
        DefaultProxyO.Margin = New Padding(4)
        DefaultProxyO.Name = "DefaultProxyO"
        DefaultProxyO.Size = New Size(360, 60)
        DefaultProxyO.TabIndex = 0
        DefaultProxyO.TabStop = True
        DefaultProxyO.Tag = "DefaultProxy"
        DefaultProxyO.Text = "cp"
        DefaultProxyO.UseVisualStyleBackColor = True
        ' 
        ' CustomProxyO
        ' 
        CustomProxyO.CheckAlign = ContentAlignment.MiddleRight
        CustomProxyO.Location = New Point(10, 128)
        CustomProxyO.Margin = New Padding(4)
        CustomProxyO.Name = "CustomProxyO"
        CustomProxyO.Size = New Size(360, 62)
        CustomProxyO.TabIndex = 1
        CustomProxyO.TabStop = True
        CustomProxyO.Tag = "CustomProxy"
        CustomProxyO.Text = "cp"
        CustomProxyO.UseVisualStyleBackColor = True
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox2.Controls.Add(ProxySettingsLayout)
        GroupBox2.Location = New Point(380, 112)
        GroupBox2.Margin = New Padding(4)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Padding = New Padding(4)
        GroupBox2.Size = New Size(742, 99)
        GroupBox2.TabIndex = 2
        GroupBox2.TabStop = False
        ' 
        ' ProxySettingsLayout
        ' 
        ProxySettingsLayout.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ProxySettingsLayout.ColumnCount = 2
        ProxySettingsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 41.10787F))
        ProxySettingsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 58.89213F))
        ProxySettingsLayout.Controls.Add(HTTPProxyURI, 1, 0)
        ProxySettingsLayout.Controls.Add(HTTPProxyPort, 1, 1)
        ProxySettingsLayout.Controls.Add(HTTPProxyURI_label, 0, 0)
        ProxySettingsLayout.Controls.Add(HTTPProxyPort_label, 0, 1)
        ProxySettingsLayout.Enabled = False
        ProxySettingsLayout.Location = New Point(9, 15)
        ProxySettingsLayout.Margin = New Padding(4)
        ProxySettingsLayout.Name = "ProxySettingsLayout"
        ProxySettingsLayout.RowCount = 3
        ProxySettingsLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        ProxySettingsLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        ProxySettingsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ProxySettingsLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))
        ProxySettingsLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))
        ProxySettingsLayout.Size = New Size(724, 75)
        ProxySettingsLayout.TabIndex = 1
        ' 
        ' HTTPProxyURI
        ' 
        HTTPProxyURI.Dock = DockStyle.Fill
        HTTPProxyURI.Location = New Point(301, 4)
        HTTPProxyURI.Margin = New Padding(4)
        HTTPProxyURI.Name = "HTTPProxyURI"
        HTTPProxyURI.Size = New Size(419, 26)
        HTTPProxyURI.TabIndex = 0
        ' 
        ' HTTPProxyPort
        ' 
        HTTPProxyPort.Dock = DockStyle.Fill
        HTTPProxyPort.Location = New Point(301, 40)
        HTTPProxyPort.Margin = New Padding(4)
        HTTPProxyPort.Name = "HTTPProxyPort"
        HTTPProxyPort.Size = New Size(419, 26)
        HTTPProxyPort.TabIndex = 1
        ' 
        ' HTTPProxyURI_label
        ' 
        HTTPProxyURI_label.AutoSize = True
        HTTPProxyURI_label.Dock = DockStyle.Fill
        HTTPProxyURI_label.Location = New Point(4, 0)
        HTTPProxyURI_label.Margin = New Padding(4, 0, 4, 0)
        HTTPProxyURI_label.Name = "HTTPProxyURI_label"
        HTTPProxyURI_label.Size = New Size(289, 36)
        HTTPProxyURI_label.TabIndex = 0
        HTTPProxyURI_label.Tag = "HTTPProxyURI_label"
        HTTPProxyURI_label.Text = "HTTPProxyURI_label"
        HTTPProxyURI_label.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' HTTPProxyPort_label
        ' 
        HTTPProxyPort_label.AutoSize = True
        HTTPProxyPort_label.Dock = DockStyle.Fill
        HTTPProxyPort_label.Location = New Point(4, 36)
        HTTPProxyPort_label.Margin = New Padding(4, 0, 4, 0)
        HTTPProxyPort_label.Name = "HTTPProxyPort_label"
        HTTPProxyPort_label.Size = New Size(289, 36)
        HTTPProxyPort_label.TabIndex = 2
        HTTPProxyPort_label.Tag = "HTTPProxyPort_label"
        HTTPProxyPort_label.Text = "HTTPProxyPort_label"
        HTTPProxyPort_label.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ProxyEnable
        ' 
        ProxyEnable.AutoSize = True
        ProxyEnable.Location = New Point(20, 28)
        ProxyEnable.Margin = New Padding(4)
        ProxyEnable.Name = "ProxyEnable"
        ProxyEnable.Size = New Size(123, 24)
        ProxyEnable.TabIndex = 0
        ProxyEnable.Tag = "ProxyEnable"
        ProxyEnable.Text = "ProxyEnable"
        ProxyEnable.UseVisualStyleBackColor = True
        ' 
        ' look
        ' 
        look.Controls.Add(MainWindowBorderIsVisible)
        look.Controls.Add(autohide)
        look.Dock = DockStyle.Fill
        look.Location = New Point(4, 311)
        look.Margin = New Padding(4)
        look.Name = "look"
        look.Padding = New Padding(4)
        look.Size = New Size(1172, 74)
        look.TabIndex = 3
        look.TabStop = False
        look.Tag = "Look"
        look.Text = "size"
        ' 
        ' MainWindowBorderIsVisible
        ' 
        MainWindowBorderIsVisible.AutoSize = True
        MainWindowBorderIsVisible.Location = New Point(28, 34)
        MainWindowBorderIsVisible.Margin = New Padding(4)
        MainWindowBorderIsVisible.Name = "MainWindowBorderIsVisible"
        MainWindowBorderIsVisible.Size = New Size(232, 24)
        MainWindowBorderIsVisible.TabIndex = 0
        MainWindowBorderIsVisible.Tag = "MainWindowBorderIsVisible"
        MainWindowBorderIsVisible.Text = "MainWindowBorderIsVisible"
        MainWindowBorderIsVisible.UseVisualStyleBackColor = True
        ' 
        ' autohide
        ' 
        autohide.AutoSize = True
        autohide.Location = New Point(615, 34)
        autohide.Margin = New Padding(4)
        autohide.Name = "autohide"
        autohide.Size = New Size(101, 24)
        autohide.TabIndex = 1
        autohide.Tag = "AutoHide"
        autohide.Text = "auto hide"
        autohide.UseVisualStyleBackColor = True
        ' 
        ' AllowDataDownloadToCheckForUpdates
        ' 
        AllowDataDownloadToCheckForUpdates.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        AllowDataDownloadToCheckForUpdates.AutoSize = True
        AllowDataDownloadToCheckForUpdates.Location = New Point(28, 336)
        AllowDataDownloadToCheckForUpdates.Margin = New Padding(4)
        AllowDataDownloadToCheckForUpdates.Name = "AllowDataDownloadToCheckForUpdates"
        AllowDataDownloadToCheckForUpdates.Size = New Size(326, 24)
        AllowDataDownloadToCheckForUpdates.TabIndex = 1
        AllowDataDownloadToCheckForUpdates.Tag = "AllowUpdateCheck"
        AllowDataDownloadToCheckForUpdates.Text = "AllowDataDownloadToCheckForUpdates"
        AllowDataDownloadToCheckForUpdates.UseVisualStyleBackColor = True
        ' 
        ' Connection
        ' 
        Connection.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Connection.Controls.Add(AllowDataDownloadToCheckForUpdates)
        Connection.Controls.Add(ProxyGroup)
        Connection.Location = New Point(1178, 162)
        Connection.Margin = New Padding(4)
        Connection.Name = "Connection"
        Connection.Padding = New Padding(4)
        Connection.Size = New Size(1166, 369)
        Connection.TabIndex = 2
        Connection.TabStop = False
        Connection.Tag = "ConnectionGroup"
        Connection.Text = "Connection"
        Connection.Visible = False
        ' 
        ' ELVENOLogger
        ' 
        ELVENOLogger.Controls.Add(PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery)
        ELVENOLogger.Dock = DockStyle.Fill
        ELVENOLogger.Location = New Point(4, 573)
        ELVENOLogger.Margin = New Padding(4)
        ELVENOLogger.Name = "ELVENOLogger"
        ELVENOLogger.Padding = New Padding(4)
        ELVENOLogger.Size = New Size(1172, 78)
        ELVENOLogger.TabIndex = 5
        ELVENOLogger.TabStop = False
        ELVENOLogger.Tag = "ELVENOLogger"
        ELVENOLogger.Text = "ELVENOLogger"
        ELVENOLogger.Visible = False
        ' 
        ' PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery
        ' 
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.AutoSize = True
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Location = New Point(28, 34)
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Margin = New Padding(4)
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Name = "PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery"
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Size = New Size(470, 24)
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.TabIndex = 0
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Tag = "PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery"
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Text = "PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery"
        PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.UseVisualStyleBackColor = True
        ' 
        ' FontSizeGroup
        ' 
        FontSizeGroup.Controls.Add(FontSizeInput)
        FontSizeGroup.Dock = DockStyle.Fill
        FontSizeGroup.Location = New Point(4, 4)
        FontSizeGroup.Margin = New Padding(4)
        FontSizeGroup.Name = "FontSizeGroup"
        FontSizeGroup.Padding = New Padding(4)
        FontSizeGroup.Size = New Size(139, 90)
        FontSizeGroup.TabIndex = 0
        FontSizeGroup.TabStop = False
        FontSizeGroup.Tag = ""
        FontSizeGroup.Text = "Font"
        ' 
        ' FontSizeInput
        ' 
        FontSizeInput.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ' 
        ' 
        ' 
        FontSizeInput.BackgroundStyle.Class = "DateTimeInputBackground"
        FontSizeInput.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        FontSizeInput.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        FontSizeInput.Location = New Point(9, 42)
        FontSizeInput.Margin = New Padding(4)
        FontSizeInput.MaxValue = 11
        FontSizeInput.MinValue = 8
        FontSizeInput.Name = "FontSizeInput"
        FontSizeInput.ShowUpDown = True
        FontSizeInput.Size = New Size(121, 26)
        FontSizeInput.TabIndex = 0
        FontSizeInput.Value = 8
        ' 
        ' ASAPMenu
        ' 
        ASAPMenu.AutoSize = True
        ASAPMenu.Location = New Point(9, 46)
        ASAPMenu.Margin = New Padding(4)
        ASAPMenu.Name = "ASAPMenu"
        ASAPMenu.Size = New Size(40, 24)
        ASAPMenu.TabIndex = 2
        ASAPMenu.Tag = "ASAP3"
        ASAPMenu.Text = "-"
        ASAPMenu.UseVisualStyleBackColor = True
        ' 
        ' Asap3Group
        ' 
        Asap3Group.Controls.Add(ASAPMenu)
        Asap3Group.Dock = DockStyle.Fill
        Asap3Group.Location = New Point(409, 4)
        Asap3Group.Margin = New Padding(4)
        Asap3Group.Name = "Asap3Group"
        Asap3Group.Padding = New Padding(4)
        Asap3Group.Size = New Size(250, 90)
        Asap3Group.TabIndex = 6
        Asap3Group.TabStop = False
        Asap3Group.Tag = "ASAP3GROUP"
        Asap3Group.Text = "ASAP3"
        ' 
        ' LanguageGroup
        ' 
        LanguageGroup.Controls.Add(LanguageCombo)
        LanguageGroup.Controls.Add(PictureBox1)
        LanguageGroup.Dock = DockStyle.Fill
        LanguageGroup.Location = New Point(4, 4)
        LanguageGroup.Margin = New Padding(4)
        LanguageGroup.Name = "LanguageGroup"
        LanguageGroup.Padding = New Padding(4)
        LanguageGroup.Size = New Size(1172, 78)
        LanguageGroup.TabIndex = 0
        LanguageGroup.TabStop = False
        LanguageGroup.Tag = "LanguageGroup"
        LanguageGroup.Text = "lang"
        ' 
        ' LanguageCombo
        ' 
        LanguageCombo.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        LanguageCombo.DisplayMember = "Text"
        LanguageCombo.DrawMode = DrawMode.OwnerDrawFixed
        LanguageCombo.DropDownStyle = ComboBoxStyle.DropDownList
        LanguageCombo.FormattingEnabled = True
        LanguageCombo.ItemHeight = 15
        LanguageCombo.Items.AddRange(New Object() {Italiano, English})
        LanguageCombo.Location = New Point(80, 34)
        LanguageCombo.Margin = New Padding(4)
        LanguageCombo.Name = "LanguageCombo"
        LanguageCombo.Size = New Size(1080, 21)
        LanguageCombo.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        LanguageCombo.TabIndex = 2
        ' 
        ' Italiano
        ' 
        Italiano.Image = My.Resources.Resources.italian_flag
        Italiano.Text = "Italiano"
        ' 
        ' English
        ' 
        English.Image = My.Resources.Resources.English_Language_Flag
        English.Text = "English"
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Image = My.Resources.Resources.translate
        PictureBox1.Location = New Point(28, 32)
        PictureBox1.Margin = New Padding(4)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(33, 33)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 1
        PictureBox1.TabStop = False
        ' 
        ' ServerGroup
        ' 
        ServerGroup.Controls.Add(iplayout)
        ServerGroup.Controls.Add(PictureBox2)
        ServerGroup.Dock = DockStyle.Fill
        ServerGroup.Location = New Point(4, 90)
        ServerGroup.Margin = New Padding(4)
        ServerGroup.Name = "ServerGroup"
        ServerGroup.Padding = New Padding(4)
        ServerGroup.Size = New Size(1172, 78)
        ServerGroup.TabIndex = 1
        ServerGroup.TabStop = False
        ServerGroup.Tag = "ServerGroup"
        ServerGroup.Text = "server"
        ' 
        ' iplayout
        ' 
        iplayout.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        iplayout.ColumnCount = 4
        iplayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25.0F))
        iplayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25.0F))
        iplayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.75706F))
        iplayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.24294F))
        iplayout.Controls.Add(ThisPcOption, 0, 0)
        iplayout.Controls.Add(IPTEXT, 2, 0)
        iplayout.Controls.Add(OtherPcOption, 1, 0)
        iplayout.Controls.Add(SearchForServer, 3, 0)
        iplayout.Location = New Point(80, 24)
        iplayout.Margin = New Padding(4)
        iplayout.Name = "iplayout"
        iplayout.RowCount = 1
        iplayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        iplayout.Size = New Size(1083, 50)
        iplayout.TabIndex = 2
        ' 
        ' ThisPcOption
        ' 
        ThisPcOption.Anchor = AnchorStyles.Left
        ThisPcOption.AutoSize = True
        ThisPcOption.Location = New Point(4, 13)
        ThisPcOption.Margin = New Padding(4)
        ThisPcOption.Name = "ThisPcOption"
        ThisPcOption.Size = New Size(158, 24)
        ThisPcOption.TabIndex = 3
        ThisPcOption.TabStop = True
        ThisPcOption.Tag = "OPT0"
        ThisPcOption.Text = "Questa macchina"
        ThisPcOption.UseVisualStyleBackColor = True
        ' 
        ' IPTEXT
        ' 
        IPTEXT.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        IPTEXT.AutoOverwrite = True
        ' 
        ' 
        ' 
        IPTEXT.BackgroundStyle.Class = "DateTimeInputBackground"
        IPTEXT.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        IPTEXT.ButtonClear.Visible = True
        IPTEXT.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        IPTEXT.ButtonFreeText.Visible = True
        IPTEXT.Location = New Point(544, 12)
        IPTEXT.Margin = New Padding(4)
        IPTEXT.Name = "IPTEXT"
        IPTEXT.Size = New Size(357, 26)
        IPTEXT.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        IPTEXT.TabIndex = 1
        ' 
        ' OtherPcOption
        ' 
        OtherPcOption.Anchor = AnchorStyles.Left
        OtherPcOption.AutoSize = True
        OtherPcOption.Location = New Point(274, 13)
        OtherPcOption.Margin = New Padding(4)
        OtherPcOption.Name = "OtherPcOption"
        OtherPcOption.Size = New Size(132, 24)
        OtherPcOption.TabIndex = 0
        OtherPcOption.TabStop = True
        OtherPcOption.Tag = "OPT1"
        OtherPcOption.Text = "Specificare IP"
        OtherPcOption.UseVisualStyleBackColor = True
        ' 
        ' SearchForServer
        ' 
        SearchForServer.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        SearchForServer.Location = New Point(907, 3)
        SearchForServer.Margin = New Padding(2, 3, 2, 2)
        SearchForServer.Name = "SearchForServer"
        SearchForServer.Size = New Size(174, 45)
        SearchForServer.TabIndex = 2
        SearchForServer.Text = "..."
        SearchForServer.UseVisualStyleBackColor = True
        SearchForServer.Visible = False
        ' 
        ' PictureBox2
        ' 
        PictureBox2.Image = My.Resources.Resources.server
        PictureBox2.Location = New Point(28, 32)
        PictureBox2.Margin = New Padding(4)
        PictureBox2.Name = "PictureBox2"
        PictureBox2.Size = New Size(33, 33)
        PictureBox2.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox2.TabIndex = 1
        PictureBox2.TabStop = False
        ' 
        ' WorkSpace
        ' 
        WorkSpace.Controls.Add(AutomaticallySaveWorkspaceOnExitAndReloadOnStartup)
        WorkSpace.Dock = DockStyle.Fill
        WorkSpace.Location = New Point(4, 491)
        WorkSpace.Margin = New Padding(4)
        WorkSpace.Name = "WorkSpace"
        WorkSpace.Padding = New Padding(4)
        WorkSpace.Size = New Size(1172, 74)
        WorkSpace.TabIndex = 5
        WorkSpace.TabStop = False
        WorkSpace.Tag = "Workspace"
        WorkSpace.Text = "Workspace"
        ' 
        ' AutomaticallySaveWorkspaceOnExitAndReloadOnStartup
        ' 
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.AutoSize = True
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Location = New Point(28, 34)
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Margin = New Padding(4)
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Name = "AutomaticallySaveWorkspaceOnExitAndReloadOnStartup"
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Size = New Size(446, 24)
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.TabIndex = 0
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Tag = "AutomaticallySaveWorkspaceOnExitAndReloadOnStartup"
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Text = "AutomaticallySaveWorkspaceOnExitAndReloadOnStartup"
        AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.UseVisualStyleBackColor = True
        ' 
        ' OscilloscopeGroup
        ' 
        OscilloscopeGroup.Controls.Add(OSCILLOSCOPEMenu)
        OscilloscopeGroup.Dock = DockStyle.Fill
        OscilloscopeGroup.Location = New Point(667, 4)
        OscilloscopeGroup.Margin = New Padding(4)
        OscilloscopeGroup.Name = "OscilloscopeGroup"
        OscilloscopeGroup.Padding = New Padding(4)
        OscilloscopeGroup.Size = New Size(250, 90)
        OscilloscopeGroup.TabIndex = 7
        OscilloscopeGroup.TabStop = False
        OscilloscopeGroup.Tag = "OSCILLOSCOPEGROUP"
        OscilloscopeGroup.Text = "OSCILLOSCOPE"
        ' 
        ' OSCILLOSCOPEMenu
        ' 
        OSCILLOSCOPEMenu.AutoSize = True
        OSCILLOSCOPEMenu.Location = New Point(9, 46)
        OSCILLOSCOPEMenu.Margin = New Padding(4)
        OSCILLOSCOPEMenu.Name = "OSCILLOSCOPEMenu"
        OSCILLOSCOPEMenu.Size = New Size(40, 24)
        OSCILLOSCOPEMenu.TabIndex = 2
        OSCILLOSCOPEMenu.Tag = "OSCILLOSCOPE"
        OSCILLOSCOPEMenu.Text = "-"
        OSCILLOSCOPEMenu.UseVisualStyleBackColor = True
        ' 
        ' DeviceEditorGroup
        ' 
        DeviceEditorGroup.Controls.Add(DEVICEEDITORMenu)
        DeviceEditorGroup.Dock = DockStyle.Fill
        DeviceEditorGroup.Location = New Point(151, 4)
        DeviceEditorGroup.Margin = New Padding(4)
        DeviceEditorGroup.Name = "DeviceEditorGroup"
        DeviceEditorGroup.Padding = New Padding(4)
        DeviceEditorGroup.Size = New Size(250, 90)
        DeviceEditorGroup.TabIndex = 5
        DeviceEditorGroup.TabStop = False
        DeviceEditorGroup.Tag = "DEVICEEDITORGROUP"
        DeviceEditorGroup.Text = "DEVICE"
        ' 
        ' DEVICEEDITORMenu
        ' 
        DEVICEEDITORMenu.AutoSize = True
        DEVICEEDITORMenu.Location = New Point(9, 46)
        DEVICEEDITORMenu.Margin = New Padding(4)
        DEVICEEDITORMenu.Name = "DEVICEEDITORMenu"
        DEVICEEDITORMenu.Size = New Size(40, 24)
        DEVICEEDITORMenu.TabIndex = 2
        DEVICEEDITORMenu.Tag = "DEVICEEDITOR"
        DEVICEEDITORMenu.Text = "-"
        DEVICEEDITORMenu.UseVisualStyleBackColor = True
        ' 
        ' Applications
        ' 
        Applications.ColumnCount = 5
        Applications.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 12.5F))
        Applications.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 21.875F))
        Applications.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 21.875F))
        Applications.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 21.875F))
        Applications.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 21.875F))
        Applications.Controls.Add(ECULoggerGroup, 4, 0)
        Applications.Controls.Add(FontSizeGroup, 0, 0)
        Applications.Controls.Add(OscilloscopeGroup, 3, 0)
        Applications.Controls.Add(DeviceEditorGroup, 1, 0)
        Applications.Controls.Add(Asap3Group, 2, 0)
        Applications.Dock = DockStyle.Fill
        Applications.Location = New Point(0, 389)
        Applications.Margin = New Padding(0)
        Applications.Name = "Applications"
        Applications.RowCount = 1
        Applications.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Applications.Size = New Size(1180, 98)
        Applications.TabIndex = 4
        ' 
        ' ECULoggerGroup
        ' 
        ECULoggerGroup.Controls.Add(ECULOGGERMenu)
        ECULoggerGroup.Dock = DockStyle.Fill
        ECULoggerGroup.Location = New Point(925, 4)
        ECULoggerGroup.Margin = New Padding(4)
        ECULoggerGroup.Name = "ECULoggerGroup"
        ECULoggerGroup.Padding = New Padding(4)
        ECULoggerGroup.Size = New Size(251, 90)
        ECULoggerGroup.TabIndex = 8
        ECULoggerGroup.TabStop = False
        ECULoggerGroup.Tag = "ECULOGGERGROUP"
        ECULoggerGroup.Text = "ECULOGGER"
        ' 
        ' ECULOGGERMenu
        ' 
        ECULOGGERMenu.AutoSize = True
        ECULOGGERMenu.Location = New Point(9, 46)
        ECULOGGERMenu.Margin = New Padding(4)
        ECULOGGERMenu.Name = "ECULOGGERMenu"
        ECULOGGERMenu.Size = New Size(40, 24)
        ECULOGGERMenu.TabIndex = 2
        ECULOGGERMenu.Tag = "ECULOGGER"
        ECULOGGERMenu.Text = "-"
        ECULOGGERMenu.UseVisualStyleBackColor = True
        ' 
        ' MainTableLayout
        ' 
        MainTableLayout.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        MainTableLayout.ColumnCount = 1
        MainTableLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        MainTableLayout.Controls.Add(LanguageGroup, 0, 0)
        MainTableLayout.Controls.Add(ELVENOLogger, 0, 6)
        MainTableLayout.Controls.Add(Applications, 0, 4)
        MainTableLayout.Controls.Add(WorkSpace, 0, 5)
        MainTableLayout.Controls.Add(ServerGroup, 0, 1)
        MainTableLayout.Controls.Add(look, 0, 3)
        MainTableLayout.Controls.Add(DataFolderGroup, 0, 2)
        MainTableLayout.Location = New Point(14, 8)
        MainTableLayout.Margin = New Padding(0)
        MainTableLayout.Name = "MainTableLayout"
        MainTableLayout.RowCount = 8
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 86.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 86.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 135.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 82.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 98.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 82.0F))
        MainTableLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize, 86.0F))
        MainTableLayout.RowStyles.Add(New RowStyle())
        MainTableLayout.Size = New Size(1180, 585)
        MainTableLayout.TabIndex = 1
        ' 
        ' DataFolderGroup
        ' 
        DataFolderGroup.Controls.Add(OpenDataFolder)
        DataFolderGroup.Controls.Add(DataFolderIsSubDirOfProgramdataOrCustom)
        DataFolderGroup.Controls.Add(DataFolderIsInstallationFolder)
        DataFolderGroup.Dock = DockStyle.Fill
        DataFolderGroup.Location = New Point(4, 176)
        DataFolderGroup.Margin = New Padding(4)
        DataFolderGroup.Name = "DataFolderGroup"
        DataFolderGroup.Padding = New Padding(4)
        DataFolderGroup.Size = New Size(1172, 127)
        DataFolderGroup.TabIndex = 2
        DataFolderGroup.TabStop = False
        DataFolderGroup.Tag = "DataFolderGroup"
        DataFolderGroup.Text = "data directory"
        ' 
        ' OpenDataFolder
        ' 
        OpenDataFolder.Location = New Point(765, 50)
        OpenDataFolder.Margin = New Padding(4)
        OpenDataFolder.Name = "OpenDataFolder"
        OpenDataFolder.Size = New Size(398, 45)
        OpenDataFolder.TabIndex = 2
        OpenDataFolder.Tag = "OpenDataFolder"
        OpenDataFolder.Text = "open"
        OpenDataFolder.UseVisualStyleBackColor = True
        ' 
        ' DataFolderIsSubDirOfProgramdataOrCustom
        ' 
        DataFolderIsSubDirOfProgramdataOrCustom.AutoSize = True
        DataFolderIsSubDirOfProgramdataOrCustom.Location = New Point(28, 84)
        DataFolderIsSubDirOfProgramdataOrCustom.Margin = New Padding(4)
        DataFolderIsSubDirOfProgramdataOrCustom.Name = "DataFolderIsSubDirOfProgramdataOrCustom"
        DataFolderIsSubDirOfProgramdataOrCustom.Size = New Size(173, 24)
        DataFolderIsSubDirOfProgramdataOrCustom.TabIndex = 1
        DataFolderIsSubDirOfProgramdataOrCustom.TabStop = True
        DataFolderIsSubDirOfProgramdataOrCustom.Tag = "DataFolderIsCustom"
        DataFolderIsSubDirOfProgramdataOrCustom.Text = "root data folder is ..."
        DataFolderIsSubDirOfProgramdataOrCustom.UseVisualStyleBackColor = True
        ' 
        ' DataFolderIsInstallationFolder
        ' 
        DataFolderIsInstallationFolder.AutoSize = True
        DataFolderIsInstallationFolder.Location = New Point(28, 36)
        DataFolderIsInstallationFolder.Margin = New Padding(4)
        DataFolderIsInstallationFolder.Name = "DataFolderIsInstallationFolder"
        DataFolderIsInstallationFolder.Size = New Size(307, 24)
        DataFolderIsInstallationFolder.TabIndex = 0
        DataFolderIsInstallationFolder.TabStop = True
        DataFolderIsInstallationFolder.Tag = "DataFolderIsInstallationFolder"
        DataFolderIsInstallationFolder.Text = "root data folder is the installation folder"
        DataFolderIsInstallationFolder.UseVisualStyleBackColor = True
        ' 
        ' DbServerStatusLabel
        ' 
        DbServerStatusLabel.AutoSize = True
        DbServerStatusLabel.Location = New Point(22, 633)
        DbServerStatusLabel.Margin = New Padding(4, 0, 4, 0)
        DbServerStatusLabel.Name = "DbServerStatusLabel"
        DbServerStatusLabel.Size = New Size(131, 20)
        DbServerStatusLabel.TabIndex = 10
        DbServerStatusLabel.Text = "Db Server Status"
        DbServerStatusLabel.Visible = False
        ' 
        ' Settings
        ' 
        AcceptButton = OK_Button
        AutoScaleDimensions = New SizeF(144F, 144F)
        AutoScaleMode = AutoScaleMode.Dpi
        BackColor = SystemColors.Control
        CancelButton = Cancel_Button
        ClientSize = New Size(1206, 686)
        Controls.Add(DbServerStatusLabel)
        Controls.Add(MainTableLayout)
        Controls.Add(Connection)
        Controls.Add(CommandLayout)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "Settings"
        StartPosition = FormStartPosition.CenterScreen
        Text = "-"
        CommandLayout.ResumeLayout(False)
        ProxyGroup.ResumeLayout(False)
        ProxyGroup.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox3.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        TableLayoutPanel2.PerformLayout()
        GroupBox2.ResumeLayout(False)
        ProxySettingsLayout.ResumeLayout(False)
        ProxySettingsLayout.PerformLayout()
        look.ResumeLayout(False)
        look.PerformLayout()
        Connection.ResumeLayout(False)
        Connection.PerformLayout()
        ELVENOLogger.ResumeLayout(False)
        ELVENOLogger.PerformLayout()
        FontSizeGroup.ResumeLayout(False)
        CType(FontSizeInput, ComponentModel.ISupportInitialize).EndInit()
        Asap3Group.ResumeLayout(False)
        Asap3Group.PerformLayout()
        LanguageGroup.ResumeLayout(False)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        ServerGroup.ResumeLayout(False)
        iplayout.ResumeLayout(False)
        iplayout.PerformLayout()
        CType(IPTEXT, ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox2, ComponentModel.ISupportInitialize).EndInit()
        WorkSpace.ResumeLayout(False)
        WorkSpace.PerformLayout()
        OscilloscopeGroup.ResumeLayout(False)
        OscilloscopeGroup.PerformLayout()
        DeviceEditorGroup.ResumeLayout(False)
        DeviceEditorGroup.PerformLayout()
        Applications.ResumeLayout(False)
        ECULoggerGroup.ResumeLayout(False)
        ECULoggerGroup.PerformLayout()
        MainTableLayout.ResumeLayout(False)
        DataFolderGroup.ResumeLayout(False)
        DataFolderGroup.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents CommandLayout As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents ProxyGroup As GroupBox
    Friend WithEvents ProxySettingsLayout As TableLayoutPanel
    Friend WithEvents HTTPProxyURI As TextBox
    Friend WithEvents HTTPProxyPort As TextBox
    Friend WithEvents HTTPProxyURI_label As Label
    Friend WithEvents HTTPProxyPort_label As Label
    Friend WithEvents ProxyEnable As CheckBox
    Friend WithEvents look As GroupBox
    Friend WithEvents autohide As CheckBox
    Friend WithEvents MainWindowBorderIsVisible As CheckBox
    Friend WithEvents AllowDataDownloadToCheckForUpdates As CheckBox
    Friend WithEvents Connection As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents DefaultProxyO As RadioButton
    Friend WithEvents CustomProxyO As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents ELVENOLogger As GroupBox
    Friend WithEvents PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery As CheckBox
    Friend WithEvents FontSizeGroup As GroupBox
    Friend WithEvents FontSizeInput As DevComponents.Editors.IntegerInput
    Friend WithEvents ASAPMenu As CheckBox
    Friend WithEvents Asap3Group As GroupBox
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents HTTPProxyURID As TextBox
    Friend WithEvents HTTPProxyPortD As TextBox
    Friend WithEvents HTTPProxyURI_labelD As Label
    Friend WithEvents HTTPProxyPort_labelD As Label
    Friend WithEvents LanguageGroup As GroupBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ServerGroup As GroupBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents iplayout As TableLayoutPanel
    Friend WithEvents IPTEXT As DevComponents.Editors.IpAddressInput
    Friend WithEvents OtherPcOption As RadioButton
    Friend WithEvents SearchForServer As Button
    Friend WithEvents ThisPcOption As RadioButton
    Friend WithEvents LanguageCombo As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents Italiano As DevComponents.Editors.ComboItem
    Friend WithEvents English As DevComponents.Editors.ComboItem
    Friend WithEvents WorkSpace As GroupBox
    Friend WithEvents AutomaticallySaveWorkspaceOnExitAndReloadOnStartup As CheckBox
    Friend WithEvents OscilloscopeGroup As GroupBox
    Friend WithEvents OSCILLOSCOPEMenu As CheckBox
    Friend WithEvents DeviceEditorGroup As GroupBox
    Friend WithEvents DEVICEEDITORMenu As CheckBox
    Friend WithEvents Applications As TableLayoutPanel
    Friend WithEvents ECULoggerGroup As GroupBox
    Friend WithEvents ECULOGGERMenu As CheckBox
    Friend WithEvents MainTableLayout As TableLayoutPanel
    Friend WithEvents DataFolderGroup As GroupBox
    Friend WithEvents DataFolderIsSubDirOfProgramdataOrCustom As RadioButton
    Friend WithEvents DataFolderIsInstallationFolder As RadioButton
    Friend WithEvents OpenDataFolder As Button
    Friend WithEvents DbServerStatusLabel As Label
End Class
End Namespace
