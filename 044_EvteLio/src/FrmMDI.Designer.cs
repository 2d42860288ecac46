using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace EvteLio
{
    public partial class FrmMDI : Form
    {
        /// <summary>
        /// Fill panel is added first so docked bars and splitter claim edges.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();

            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmMDI));
            
            this.timeBaseItemFast = new DevComponents.Editors.ComboItem();
            this.timeBaseItemSlow = new DevComponents.Editors.ComboItem();
            this.voltsRangeItem = new DevComponents.Editors.ComboItem();
            this.couplingItem = new DevComponents.Editors.ComboItem();
            this.probeRatioItem = new DevComponents.Editors.ComboItem();
            this.triggerModeItem = new DevComponents.Editors.ComboItem();
            this.triggerLevelItem = new DevComponents.Editors.ComboItem();
            this.triggerSourceItem = new DevComponents.Editors.ComboItem();
            this.averagingItem = new DevComponents.Editors.ComboItem();
            this.displayModeItem = new DevComponents.Editors.ComboItem();
            this.persistenceItem = new DevComponents.Editors.ComboItem();
            this.colorSchemeItem = new DevComponents.Editors.ComboItem();
            this.settingsBar = new DevComponents.DotNetBar.Bar();
            this.settingsLabel = new DevComponents.DotNetBar.LabelItem();
            this.configItem = new DevComponents.DotNetBar.ComboBoxItem();
            this.deviceSelectItemA = new DevComponents.Editors.ComboItem();
            this.deviceSelectItemB = new DevComponents.Editors.ComboItem();
            this.addButton = new DevComponents.DotNetBar.ButtonItem();
            this.countLabel = new DevComponents.DotNetBar.LabelItem();
            this.fileNameLabel = new DevComponents.DotNetBar.LabelItem();
            this.filePrefixBox = new DevComponents.DotNetBar.TextBoxItem();
            this.filePrefixLabel = new DevComponents.DotNetBar.LabelItem();
            this.basePeriodItem = new DevComponents.DotNetBar.ComboBoxItem();
            this.channelOneItem = new DevComponents.Editors.ComboItem();
            this.channelTwoItem = new DevComponents.Editors.ComboItem();
            this.channelThreeItem = new DevComponents.Editors.ComboItem();
            this.channelFourItem = new DevComponents.Editors.ComboItem();
            this.sampleRateItemA = new DevComponents.Editors.ComboItem();
            this.sampleRateItemB = new DevComponents.Editors.ComboItem();
            this.sampleRateItemC = new DevComponents.Editors.ComboItem();
            this.sampleRateItemD = new DevComponents.Editors.ComboItem();
            this.sampleRateItemE = new DevComponents.Editors.ComboItem();
            this.sampleRateItemF = new DevComponents.Editors.ComboItem();
            this.bandwidthItemA = new DevComponents.Editors.ComboItem();
            this.bandwidthItemB = new DevComponents.Editors.ComboItem();
            this.bandwidthItemC = new DevComponents.Editors.ComboItem();
            this.sampleRateLabel = new DevComponents.DotNetBar.LabelItem();
            this.dataPercentageItem = new DevComponents.DotNetBar.ComboBoxItem();
            this.DataPercentageAfterTriggerLabel = new DevComponents.DotNetBar.LabelItem();
            this.dataPercentageAfterTriggerItem = new DevComponents.DotNetBar.ComboBoxItem();
            this.removeButton = new DevComponents.DotNetBar.ButtonItem();
            this.channelGrid = new DevComponents.DotNetBar.SuperGrid.SuperGridControl();
            this.timeColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.dateColumn2 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.valueColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.nameColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.toolBar = new DevComponents.DotNetBar.Bar();
            this.TriggerTypeLabel = new DevComponents.DotNetBar.LabelItem();
            this.channelCountItem = new DevComponents.DotNetBar.ComboBoxItem();
            this.unitItemA = new DevComponents.Editors.ComboItem();
            this.unitItemB = new DevComponents.Editors.ComboItem();
            this.unitItemC = new DevComponents.Editors.ComboItem();
            this.unitLabel = new DevComponents.DotNetBar.LabelItem();
            this.sideItem = new DevComponents.DotNetBar.ComboBoxItem();
            this.zoomLabel = new DevComponents.DotNetBar.LabelItem();
            this.noteTextItem = new DevComponents.DotNetBar.TextBoxItem();
            this.cancelButton = new DevComponents.DotNetBar.ButtonItem();
            this.connectButton = new DevComponents.DotNetBar.ButtonItem();
            this.startStopButton = new DevComponents.DotNetBar.ButtonItem();
            this.countLabel2 = new DevComponents.DotNetBar.LabelItem();
            this.statusLabelB = new DevComponents.DotNetBar.LabelItem();
            this.progressLabel = new DevComponents.DotNetBar.LabelItem();
            this.progressItem = new DevComponents.DotNetBar.CircularProgressItem();
            this.spinnerB = new DevComponents.DotNetBar.CircularProgressItem();
            this.gridPanel = new System.Windows.Forms.Panel();
            this.resultsSplitter = new System.Windows.Forms.SplitContainer();
            this.footerLayout = new System.Windows.Forms.TableLayoutPanel();
            this.actionBar = new DevComponents.DotNetBar.Bar();
            this.clearHistoryItem = new DevComponents.DotNetBar.ButtonItem();
            this.stopButton = new DevComponents.DotNetBar.ButtonItem();
            this.clearButton = new DevComponents.DotNetBar.ButtonItem();
            this.deviceLabel = new DevComponents.DotNetBar.LabelItem();
            this.timeLabel = new DevComponents.DotNetBar.LabelItem();
            this.filePrefixItem = new DevComponents.DotNetBar.TextBoxItem();
            this.fileGrid = new DevComponents.DotNetBar.SuperGrid.SuperGridControl();
            this.firstColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.dateColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.thirdColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.gridSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            this.chartPanel = new System.Windows.Forms.Panel();
            this.mainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.mainToolStrip = new System.Windows.Forms.ToolStrip();
            this.fileMenuButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.openMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveAsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.fileSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.printMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.printPreviewMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.recentFilesMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exportMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.importMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pasteMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.editSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.undoMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.redoMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.selectAllMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.clearMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.zoomInMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.zoomOutMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.fitToWindowMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.gridMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.instrumentMenuButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.connectMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.disconnectMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.autoSetupMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.runMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.stopMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.singleMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.instrumentSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.helpMenuButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.aboutMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.contextMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpTopicsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.updateMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpSeparatorB = new System.Windows.Forms.ToolStripSeparator();
            this.AutoSplitPositionMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.helpSeparatorC = new System.Windows.Forms.ToolStripSeparator();
            this.licenseMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.supportMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolsSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.optionsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.preferencesMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CommonLayoutListMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolsSeparatorB = new System.Windows.Forms.ToolStripSeparator();
            this.logMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.languageComboBox = new System.Windows.Forms.ToolStripComboBox();
            this.languageSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.networkMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.BlackBackgroundMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.WhiteBackgroundMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator16 = new System.Windows.Forms.ToolStripSeparator();
            this.proxyMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.timeoutMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.retryMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.resetMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.resetSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.calibrationMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.probeCalMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.offsetMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.gainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.skewMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deskewMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.testMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.diagnosticsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.selfTestMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.firmwareMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.upgradeMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.backupMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.backupSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.restoreMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.importSettingsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exportSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.exportSettingsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.windowSeparatorA = new System.Windows.Forms.ToolStripSeparator();
            this.windowMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cascadeMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tileMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.windowSeparatorB = new System.Windows.Forms.ToolStripSeparator();
            this.closeAllMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.runToolButton = new System.Windows.Forms.ToolStripButton();
            this.stopToolButton = new System.Windows.Forms.ToolStripButton();
            this.acquisitionWorker = new System.ComponentModel.BackgroundWorker();
            this.refreshTimer = new System.Windows.Forms.Timer(this.components);
            this.modeItemA = new DevComponents.Editors.ComboItem();
            this.modeItemB = new DevComponents.Editors.ComboItem();
            this.modeItemC = new DevComponents.Editors.ComboItem();
            this.modeItemD = new DevComponents.Editors.ComboItem();
            this.comboItem22 = new DevComponents.Editors.ComboItem();
            this.bgW = new System.ComponentModel.BackgroundWorker();
            this.messageTimer = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.settingsBar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.toolBar)).BeginInit();
            this.gridPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.resultsSplitter)).BeginInit();
            this.resultsSplitter.Panel1.SuspendLayout();
            this.resultsSplitter.Panel2.SuspendLayout();
            this.resultsSplitter.SuspendLayout();
            this.footerLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.actionBar)).BeginInit();
            this.chartPanel.SuspendLayout();
            this.mainLayout.SuspendLayout();
            this.mainToolStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // timeBaseItemFast
            // 
            this.timeBaseItemFast.Text = "Debug";
            // 
            // timeBaseItemSlow
            // 
            this.timeBaseItemSlow.Text = "Release";
            // 
            // voltsRangeItem
            // 
            this.voltsRangeItem.Text = "1";
            // 
            // couplingItem
            // 
            this.couplingItem.Text = "2";
            // 
            // probeRatioItem
            // 
            this.probeRatioItem.Text = "3";
            // 
            // triggerModeItem
            // 
            this.triggerModeItem.Text = "4";
            // 
            // triggerLevelItem
            // 
            this.triggerLevelItem.Text = "5";
            // 
            // triggerSourceItem
            // 
            this.triggerSourceItem.Text = "6";
            // 
            // averagingItem
            // 
            this.averagingItem.Text = "7";
            // 
            // displayModeItem
            // 
            this.displayModeItem.Text = "8";
            // 
            // persistenceItem
            // 
            this.persistenceItem.Text = "9";
            // 
            // colorSchemeItem
            // 
            this.colorSchemeItem.Text = "10";
            // 
            // settingsBar
            // 
            this.settingsBar.AccessibleDescription = "DeviceBar (mainSettingsBar)";
            this.settingsBar.AccessibleName = "DeviceBar";
            this.settingsBar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.settingsBar.AntiAlias = true;
            this.settingsBar.CanAutoHide = false;
            this.settingsBar.CanCustomize = false;
            this.settingsBar.CanDockBottom = false;
            this.settingsBar.CanDockLeft = false;
            this.settingsBar.CanDockRight = false;
            this.settingsBar.CanDockTab = false;
            this.settingsBar.CanDockTop = false;
            this.settingsBar.CanMaximizeFloating = false;
            this.settingsBar.CanMove = false;
            this.settingsBar.CanReorderTabs = false;
            this.settingsBar.CanUndock = false;
            this.settingsBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.settingsBar.DockLine = 1;
            this.settingsBar.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None;
            this.settingsBar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.settingsBar.ForeColor = System.Drawing.Color.Black;
            this.settingsBar.IsMaximized = false;
            this.settingsBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.settingsLabel,
            this.configItem,
            this.addButton,
            this.countLabel,
            this.fileNameLabel,
            this.filePrefixBox,
            this.filePrefixLabel,
            this.basePeriodItem,
            this.sampleRateLabel,
            this.dataPercentageItem,
            this.DataPercentageAfterTriggerLabel,
            this.dataPercentageAfterTriggerItem,
            this.removeButton});
            this.settingsBar.Location = new System.Drawing.Point(0, 0);
            this.settingsBar.Name = "mainSettingsBar";
            this.settingsBar.Size = new System.Drawing.Size(1462, 37);
            this.settingsBar.Stretch = true;
            this.settingsBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.settingsBar.TabIndex = 2;
            this.settingsBar.TabStop = false;
            this.settingsBar.Text = "DeviceBar";
            // 
            // settingsLabel
            // 
            this.settingsLabel.Name = "DeviceLabel";
            this.settingsLabel.Tag = "DEVICE";
            this.settingsLabel.Text = "Device:";
            // 
            // configItem
            // 
            this.configItem.ComboWidth = 200;
            this.configItem.DropDownHeight = 106;
            this.configItem.DropDownWidth = 300;
            this.configItem.ItemHeight = 26;
            this.configItem.Items.AddRange(new object[] {
            this.deviceSelectItemA,
            this.deviceSelectItemB});
            this.configItem.Name = "DeviceList";
            this.configItem.Text = "Debug";
            this.configItem.SelectedIndexChanged += new System.EventHandler(this.OnAcquireClicked);
            this.configItem.Click += new System.EventHandler(this.OnReservedClick);
            // 
            // deviceSelectItemA
            // 
            this.deviceSelectItemA.Text = "Debug";
            // 
            // deviceSelectItemB
            // 
            this.deviceSelectItemB.Text = "Release";
            // 
            // addButton
            // 
            this.addButton.Image = global::EvteLio.Properties.Resources.RedoDark;
            this.addButton.Name = "RefreshButton";
            this.addButton.Visible = false;
            this.addButton.Click += new System.EventHandler(this.OnOpenConfigClick);
            // 
            // countLabel
            // 
            this.countLabel.Name = "separator1";
            this.countLabel.Text = "|";
            // 
            // fileNameLabel
            // 
            this.fileNameLabel.Name = "BasePeriodLabel";
            this.fileNameLabel.Tag = "BASEPERIOD";
            this.fileNameLabel.Text = "Base period us:";
            // 
            // filePrefixBox
            // 
            this.filePrefixBox.Enabled = false;
            this.filePrefixBox.Name = "BasePeriod";
            this.filePrefixBox.Text = "0";
            this.filePrefixBox.WatermarkColor = System.Drawing.SystemColors.GrayText;
            // 
            // filePrefixLabel
            // 
            this.filePrefixLabel.Name = "MultiplierLabel";
            this.filePrefixLabel.Text = "X";
            // 
            // basePeriodItem
            // 
            this.basePeriodItem.DropDownHeight = 106;
            this.basePeriodItem.Enabled = false;
            this.basePeriodItem.ItemHeight = 26;
            this.basePeriodItem.Items.AddRange(new object[] {
            this.channelOneItem,
            this.channelTwoItem,
            this.channelThreeItem,
            this.channelFourItem,
            this.sampleRateItemA,
            this.sampleRateItemB,
            this.sampleRateItemC,
            this.sampleRateItemD,
            this.sampleRateItemE,
            this.sampleRateItemF,
            this.bandwidthItemA,
            this.bandwidthItemB,
            this.bandwidthItemC});
            this.basePeriodItem.Name = "BasePeriodMultiplier";
            this.basePeriodItem.Text = "1";
            // 
            // channelOneItem
            // 
            this.channelOneItem.Text = "1";
            // 
            // channelTwoItem
            // 
            this.channelTwoItem.Text = "2";
            // 
            // channelThreeItem
            // 
            this.channelThreeItem.Text = "3";
            // 
            // channelFourItem
            // 
            this.channelFourItem.Text = "4";
            // 
            // sampleRateItemA
            // 
            this.sampleRateItemA.Text = "5";
            // 
            // sampleRateItemB
            // 
            this.sampleRateItemB.Text = "6";
            // 
            // sampleRateItemC
            // 
            this.sampleRateItemC.Text = "7";
            // 
            // sampleRateItemD
            // 
            this.sampleRateItemD.Text = "8";
            // 
            // sampleRateItemE
            // 
            this.sampleRateItemE.Text = "9";
            // 
            // sampleRateItemF
            // 
            this.sampleRateItemF.Text = "10";
            // 
            // bandwidthItemA
            // 
            this.bandwidthItemA.Text = "25";
            // 
            // bandwidthItemB
            // 
            this.bandwidthItemB.Text = "50";
            // 
            // bandwidthItemC
            // 
            this.bandwidthItemC.Text = "100";
            // 
            // sampleRateLabel
            // 
            this.sampleRateLabel.Name = "DataPercLabel";
            this.sampleRateLabel.Tag = "DATABUFFERPERCENTAGE";
            this.sampleRateLabel.Text = "Data %";
            // 
            // dataPercentageItem
            // 
            this.dataPercentageItem.DropDownHeight = 106;
            this.dataPercentageItem.ItemHeight = 26;
            this.dataPercentageItem.Name = "DataPercentage";
            // 
            // DataPercentageAfterTriggerLabel
            // 
            this.DataPercentageAfterTriggerLabel.Name = "DataPercentageAfterTriggerLabel";
            this.DataPercentageAfterTriggerLabel.Tag = "DATAPERCENTAGEAFTERTRIGGER";
            this.DataPercentageAfterTriggerLabel.Text = "Data % after trigger";
            // 
            // dataPercentageAfterTriggerItem
            // 
            this.dataPercentageAfterTriggerItem.DropDownHeight = 106;
            this.dataPercentageAfterTriggerItem.ItemHeight = 26;
            this.dataPercentageAfterTriggerItem.Name = "DataPercentageAfterTrigger";
            // 
            // removeButton
            // 
            this.removeButton.Image = global::EvteLio.Properties.Resources.info;
            this.removeButton.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.removeButton.Name = "AboutButton";
            this.removeButton.Click += new System.EventHandler(this.OnAboutClick);
            // 
            // channelGrid
            // 
            this.channelGrid.BackColor = System.Drawing.Color.White;
            this.channelGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.channelGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed;
            this.channelGrid.ForeColor = System.Drawing.Color.Black;
            this.channelGrid.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            this.channelGrid.Location = new System.Drawing.Point(0, 0);
            this.channelGrid.Name = "channelEnablingGrid";
            this.channelGrid.PrimaryGrid.Columns.Add(this.timeColumn);
            this.channelGrid.PrimaryGrid.Columns.Add(this.dateColumn2);
            this.channelGrid.PrimaryGrid.Columns.Add(this.valueColumn);
            this.channelGrid.PrimaryGrid.Columns.Add(this.nameColumn);
            this.channelGrid.PrimaryGrid.ShowRowHeaders = false;
            this.channelGrid.Size = new System.Drawing.Size(198, 487);
            this.channelGrid.TabIndex = 0;
            // 
            // timeColumn
            // 
            this.timeColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.timeColumn.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl);
            this.timeColumn.HeaderText = "Enabled";
            this.timeColumn.Name = "EnabledChannel";
            // 
            // dateColumn2
            // 
            this.dateColumn2.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.ColumnHeader;
            this.dateColumn2.HeaderText = "Display name";
            this.dateColumn2.Name = "ChannelDisplayName";
            // 
            // valueColumn
            // 
            this.valueColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.ColumnHeader;
            this.valueColumn.HeaderText = "Factory name";
            this.valueColumn.Name = "ChannelName";
            // 
            // nameColumn
            // 
            this.nameColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.nameColumn.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl);
            this.nameColumn.Name = "AutoScale";
            // 
            // toolBar
            // 
            this.toolBar.AccessibleDescription = "DotNetBar Bar (activationBar)";
            this.toolBar.AccessibleName = "DotNetBar Bar";
            this.toolBar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.toolBar.CanAutoHide = false;
            this.toolBar.CanCustomize = false;
            this.toolBar.CanDockBottom = false;
            this.toolBar.CanDockLeft = false;
            this.toolBar.CanDockRight = false;
            this.toolBar.CanDockTab = false;
            this.toolBar.CanDockTop = false;
            this.toolBar.CanMaximizeFloating = false;
            this.toolBar.CanMove = false;
            this.toolBar.CanReorderTabs = false;
            this.toolBar.CanUndock = false;
            this.toolBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.toolBar.DockLine = 1;
            this.toolBar.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None;
            this.toolBar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.toolBar.ForeColor = System.Drawing.Color.Black;
            this.toolBar.IsMaximized = false;
            this.toolBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.TriggerTypeLabel,
            this.channelCountItem,
            this.unitLabel,
            this.sideItem,
            this.zoomLabel,
            this.noteTextItem,
            this.cancelButton,
            this.connectButton,
            this.startStopButton,
            this.countLabel2,
            this.statusLabelB,
            this.progressLabel,
            this.progressItem,
            this.spinnerB});
            this.toolBar.Location = new System.Drawing.Point(0, 37);
            this.toolBar.Name = "activationBar";
            this.toolBar.Size = new System.Drawing.Size(1462, 45);
            this.toolBar.Stretch = true;
            this.toolBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.toolBar.TabIndex = 4;
            this.toolBar.TabStop = false;
            // 
            // TriggerTypeLabel
            // 
            this.TriggerTypeLabel.Name = "TriggerTypeLabel";
            this.TriggerTypeLabel.Tag = "TRIGGERTYPE";
            this.TriggerTypeLabel.Text = "Trigger type:";
            // 
            // channelCountItem
            // 
            this.channelCountItem.ComboWidth = 150;
            this.channelCountItem.DropDownHeight = 150;
            this.channelCountItem.ItemHeight = 26;
            this.channelCountItem.Items.AddRange(new object[] {
            this.unitItemA,
            this.unitItemB,
            this.unitItemC});
            this.channelCountItem.Name = "TriggerType";
            this.channelCountItem.Text = "1";
            // 
            // unitItemA
            // 
            this.unitItemA.Text = "No trigger";
            // 
            // unitItemB
            // 
            this.unitItemB.Text = "Rising edge";
            // 
            // unitItemC
            // 
            this.unitItemC.Text = "Falling edge";
            // 
            // unitLabel
            // 
            this.unitLabel.Name = "TriggerChannelNameLabel";
            this.unitLabel.Text = "Trigger:";
            // 
            // sideItem
            // 
            this.sideItem.ComboWidth = 300;
            this.sideItem.DropDownHeight = 106;
            this.sideItem.DropDownWidth = 300;
            this.sideItem.ItemHeight = 26;
            this.sideItem.Name = "TriggerChannelNameList";
            // 
            // zoomLabel
            // 
            this.zoomLabel.Name = "TriggerVariableValueLabel";
            this.zoomLabel.Tag = "TRIGGERCHANNELREFERENCEVALUE";
            this.zoomLabel.Text = "Value:";
            // 
            // noteTextItem
            // 
            this.noteTextItem.Name = "TriggerChannelValue";
            this.noteTextItem.WatermarkColor = System.Drawing.SystemColors.GrayText;
            // 
            // cancelButton
            // 
            this.cancelButton.Image = global::EvteLio.Properties.Resources.reload;
            this.cancelButton.ImageFixedSize = new System.Drawing.Size(24, 24);
            this.cancelButton.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Center;
            this.cancelButton.Name = "ReloadDataButton";
            this.cancelButton.Tag = "RELOADDATA";
            this.cancelButton.Click += new System.EventHandler(this.OnStartClick);
            // 
            // connectButton
            // 
            this.connectButton.Name = "SingleRunButton";
            this.connectButton.Tag = "SINGLERUN";
            this.connectButton.Text = "sr";
            this.connectButton.Click += new System.EventHandler(this.SingleRunButton_Click);
            // 
            // startStopButton
            // 
            this.startStopButton.BeginGroup = true;
            this.startStopButton.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.startStopButton.Enabled = false;
            this.startStopButton.Name = "StartStopButton";
            this.startStopButton.Symbol = "\uF04B";
            this.startStopButton.Tag = "STARTSTOP";
            this.startStopButton.Click += new System.EventHandler(this.OnStartAcquisitionClicked);
            // 
            // countLabel2
            // 
            this.countLabel2.Name = "labelCounter";
            this.countLabel2.Text = "0";
            this.countLabel2.Visible = false;
            // 
            // statusLabelB
            // 
            this.statusLabelB.Name = "labelPeriod";
            this.statusLabelB.Text = "0s";
            this.statusLabelB.Visible = false;
            // 
            // progressLabel
            // 
            this.progressLabel.Name = "InfoMessage";
            this.progressLabel.Text = "IM";
            this.progressLabel.Visible = false;
            // 
            // progressItem
            // 
            this.progressItem.AnimationSpeed = 1;
            this.progressItem.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.progressItem.Name = "downloadingProgressCircle";
            this.progressItem.PieBorderDark = System.Drawing.Color.LightGray;
            this.progressItem.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Ring;
            this.progressItem.ProgressColor = System.Drawing.Color.OrangeRed;
            this.progressItem.Visible = false;
            // 
            // spinnerB
            // 
            this.spinnerB.AnimationSpeed = 1;
            this.spinnerB.Name = "showingProgressCircle";
            this.spinnerB.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Ring;
            this.spinnerB.ProgressColor = System.Drawing.Color.LightSeaGreen;
            this.spinnerB.Visible = false;
            // 
            // gridPanel
            // 
            this.gridPanel.Controls.Add(this.resultsSplitter);
            this.gridPanel.Dock = System.Windows.Forms.DockStyle.Left;
            this.gridPanel.Location = new System.Drawing.Point(0, 82);
            this.gridPanel.Name = "gridPanel";
            this.gridPanel.Size = new System.Drawing.Size(198, 767);
            this.gridPanel.TabIndex = 5;
            // 
            // resultsSplitter
            // 
            this.resultsSplitter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.resultsSplitter.Location = new System.Drawing.Point(0, 0);
            this.resultsSplitter.Name = "ChannelList_History_Splitter";
            this.resultsSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // resultsSplitter.Panel1
            // 
            this.resultsSplitter.Panel1.Controls.Add(this.channelGrid);
            // 
            // resultsSplitter.Panel2
            // 
            this.resultsSplitter.Panel2.Controls.Add(this.footerLayout);
            this.resultsSplitter.Size = new System.Drawing.Size(198, 767);
            this.resultsSplitter.SplitterDistance = 487;
            this.resultsSplitter.TabIndex = 1;
            // 
            // footerLayout
            // 
            this.footerLayout.ColumnCount = 1;
            this.footerLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.footerLayout.Controls.Add(this.actionBar, 0, 0);
            this.footerLayout.Controls.Add(this.fileGrid, 0, 1);
            this.footerLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.footerLayout.Location = new System.Drawing.Point(0, 0);
            this.footerLayout.Name = "historyLayout";
            this.footerLayout.RowCount = 2;
            this.footerLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34F));
            this.footerLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.footerLayout.Size = new System.Drawing.Size(198, 276);
            this.footerLayout.TabIndex = 3;
            // 
            // actionBar
            // 
            this.actionBar.AntiAlias = true;
            this.actionBar.CanAutoHide = false;
            this.actionBar.CanCustomize = false;
            this.actionBar.CanDockBottom = false;
            this.actionBar.CanDockLeft = false;
            this.actionBar.CanDockRight = false;
            this.actionBar.CanDockTab = false;
            this.actionBar.CanDockTop = false;
            this.actionBar.CanMaximizeFloating = false;
            this.actionBar.CanMove = false;
            this.actionBar.CanReorderTabs = false;
            this.actionBar.CanUndock = false;
            this.actionBar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.actionBar.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            this.actionBar.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None;
            this.actionBar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.actionBar.IsMaximized = false;
            this.actionBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.clearHistoryItem,
            this.deviceLabel,
            this.timeLabel,
            this.filePrefixItem});
            this.actionBar.Location = new System.Drawing.Point(3, 3);
            this.actionBar.Name = "HistoryBar";
            this.actionBar.Size = new System.Drawing.Size(192, 33);
            this.actionBar.Stretch = true;
            this.actionBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.actionBar.TabIndex = 2;
            this.actionBar.TabStop = false;
            this.actionBar.Text = "HistoryBar";
            // 
            // clearHistoryItem
            // 
            this.clearHistoryItem.Name = "ExportItem";
            this.clearHistoryItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.stopButton,
            this.clearButton});
            this.clearHistoryItem.Tag = "EXPORTALL";
            this.clearHistoryItem.Text = "ex";
            // 
            // stopButton
            // 
            this.stopButton.Name = "ExportMDF";
            this.stopButton.Tag = "EXPORTALLMDF";
            this.stopButton.Text = "mdf";
            this.stopButton.Click += new System.EventHandler(this.OnBrowseMdfClick);
            // 
            // clearButton
            // 
            this.clearButton.Name = "ExportCSV";
            this.clearButton.Tag = "EXPORTALLCSV";
            this.clearButton.Text = "csv";
            this.clearButton.Click += new System.EventHandler(this.OnBrowseCsvClick);
            // 
            // deviceLabel
            // 
            this.deviceLabel.Name = "separatorP";
            this.deviceLabel.Text = "|";
            // 
            // timeLabel
            // 
            this.timeLabel.Name = "FilePrefixLabel";
            this.timeLabel.Tag = "FilePrefixLabel";
            this.timeLabel.Text = "prefix:";
            // 
            // filePrefixItem
            // 
            this.filePrefixItem.Name = "PrefixBox";
            this.filePrefixItem.Stretch = true;
            this.filePrefixItem.WatermarkColor = System.Drawing.SystemColors.GrayText;
            this.filePrefixItem.TextChanged += new System.EventHandler(this.OnFilePrefixChanged);
            // 
            // fileGrid
            // 
            this.fileGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.fileGrid.BackColor = System.Drawing.Color.White;
            this.fileGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed;
            this.fileGrid.ForeColor = System.Drawing.Color.Black;
            this.fileGrid.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            this.fileGrid.Location = new System.Drawing.Point(3, 37);
            this.fileGrid.Name = "history";
            this.fileGrid.PrimaryGrid.Columns.Add(this.firstColumn);
            this.fileGrid.PrimaryGrid.Columns.Add(this.dateColumn);
            this.fileGrid.PrimaryGrid.Columns.Add(this.thirdColumn);
            this.fileGrid.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.RowWithCellHighlight;
            this.fileGrid.PrimaryGrid.ShowRowHeaders = false;
            this.fileGrid.Size = new System.Drawing.Size(192, 236);
            this.fileGrid.TabIndex = 1;
            this.fileGrid.CellDoubleClick += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridCellDoubleClickEventArgs>(this.OnHistoryDoubleClick);
            this.fileGrid.SelectionChanged += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridEventArgs>(this.OnHistorySelectionChanged);
            this.fileGrid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnHistoryKeyDown);
            // 
            // firstColumn
            // 
            this.firstColumn.AllowEdit = false;
            this.firstColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.firstColumn.Name = "Index";
            // 
            // dateColumn
            // 
            this.dateColumn.AllowEdit = false;
            this.dateColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.dateColumn.HeaderText = "Date and time";
            this.dateColumn.Name = "DateAndTime";
            // 
            // thirdColumn
            // 
            this.thirdColumn.AllowEdit = false;
            this.thirdColumn.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridImageEditControl);
            this.thirdColumn.Name = "Chart";
            this.thirdColumn.Visible = false;
            // 
            // gridSplitter
            // 
            this.gridSplitter.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gridSplitter.ExpandableControl = this.gridPanel;
            this.gridSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.gridSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gridSplitter.GripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.gridSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gridSplitter.GripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.gridSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.gridSplitter.HotBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(252)))), ((int)(((byte)(151)))), ((int)(((byte)(61)))));
            this.gridSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(184)))), ((int)(((byte)(94)))));
            this.gridSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.gridSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.gridSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.gridSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gridSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.gridSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.gridSplitter.Location = new System.Drawing.Point(198, 82);
            this.gridSplitter.Name = "gridAndChartExpandableSplitter";
            this.gridSplitter.Size = new System.Drawing.Size(6, 767);
            this.gridSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007;
            this.gridSplitter.TabIndex = 6;
            this.gridSplitter.TabStop = false;
            // 
            // chartPanel
            // 
            this.chartPanel.Controls.Add(this.mainLayout);
            this.chartPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartPanel.Location = new System.Drawing.Point(204, 82);
            this.chartPanel.Name = "chartPanel";
            this.chartPanel.Size = new System.Drawing.Size(1258, 767);
            this.chartPanel.TabIndex = 7;
            // 
            // mainLayout
            // 
            this.mainLayout.ColumnCount = 1;
            this.mainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.Controls.Add(this.mainToolStrip, 0, 0);
            this.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainLayout.Location = new System.Drawing.Point(0, 0);
            this.mainLayout.Name = "chartTableLayout";
            this.mainLayout.RowCount = 2;
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.Size = new System.Drawing.Size(1258, 767);
            this.mainLayout.TabIndex = 0;
            // 
            // mainToolStrip
            // 
            this.mainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mainToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.mainToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileMenuButton,
            this.instrumentMenuButton,
            this.instrumentSeparatorA,
            this.helpMenuButton,
            this.runToolButton,
            this.stopToolButton});
            this.mainToolStrip.Location = new System.Drawing.Point(0, 0);
            this.mainToolStrip.Name = "mainToolStrip";
            this.mainToolStrip.Padding = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mainToolStrip.Size = new System.Drawing.Size(1258, 34);
            this.mainToolStrip.TabIndex = 10;
            // 
            // fileMenuButton
            // 
            this.fileMenuButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.fileMenuButton.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.openMenuItem,
            this.saveMenuItem,
            this.saveAsMenuItem,
            this.fileSeparatorA,
            this.printMenuItem,
            this.printPreviewMenuItem,
            this.recentFilesMenuItem,
            this.exportMenuItem,
            this.pasteMenuItem,
            this.editSeparatorA,
            this.undoMenuItem,
            this.redoMenuItem,
            this.viewSeparatorA,
            this.gridMenuItem});
            this.fileMenuButton.Image = ((System.Drawing.Image)(resources.GetObject("FileToolStripMenuItem.Image")));
            this.fileMenuButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.fileMenuButton.Name = "FileToolStripMenuItem";
            this.fileMenuButton.Size = new System.Drawing.Size(56, 29);
            this.fileMenuButton.Text = "File";
            // 
            // openMenuItem
            // 
            this.openMenuItem.Name = "OpenMenu_Quick";
            this.openMenuItem.Size = new System.Drawing.Size(465, 34);
            this.openMenuItem.Text = "Open - q";
            this.openMenuItem.Visible = false;
            // 
            // saveMenuItem
            // 
            this.saveMenuItem.Name = "OpenMenu_Quick_Select_Channels";
            this.saveMenuItem.Size = new System.Drawing.Size(465, 34);
            this.saveMenuItem.Text = "Open - q - select - channels";
            this.saveMenuItem.Visible = false;
            // 
            // saveAsMenuItem
            // 
            this.saveAsMenuItem.Name = "OpenMenu";
            this.saveAsMenuItem.Size = new System.Drawing.Size(465, 34);
            this.saveAsMenuItem.Text = "Open";
            this.saveAsMenuItem.Visible = false;
            // 
            // fileSeparatorA
            // 
            this.fileSeparatorA.Name = "toolStripSeparator2";
            this.fileSeparatorA.Size = new System.Drawing.Size(462, 6);
            this.fileSeparatorA.Visible = false;
            // 
            // printMenuItem
            // 
            this.printMenuItem.Enabled = false;
            this.printMenuItem.Name = "OpenFileForComparisonMenu_Quick";
            this.printMenuItem.Size = new System.Drawing.Size(465, 34);
            this.printMenuItem.Text = "Open For Comparison - q";
            this.printMenuItem.Visible = false;
            // 
            // printPreviewMenuItem
            // 
            this.printPreviewMenuItem.Name = "OpenFileForComparisonMenu_Quick_Select_Channels";
            this.printPreviewMenuItem.Size = new System.Drawing.Size(465, 34);
            this.printPreviewMenuItem.Text = "Open For Comparison - q - select - channels";
            this.printPreviewMenuItem.Visible = false;
            // 
            // recentFilesMenuItem
            // 
            this.recentFilesMenuItem.Enabled = false;
            this.recentFilesMenuItem.Name = "OpenFileForComparisonMenu";
            this.recentFilesMenuItem.Size = new System.Drawing.Size(465, 34);
            this.recentFilesMenuItem.Text = "Open For Comparison";
            this.recentFilesMenuItem.Visible = false;
            // 
            // exportMenuItem
            // 
            this.exportMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.importMenuItem,
            this.copyMenuItem});
            this.exportMenuItem.Enabled = false;
            this.exportMenuItem.Name = "OffsetMenuGroup";
            this.exportMenuItem.Size = new System.Drawing.Size(465, 34);
            this.exportMenuItem.Text = "offset";
            this.exportMenuItem.Visible = false;
            // 
            // importMenuItem
            // 
            this.importMenuItem.Name = "offsetValueToolStripMenuItem";
            this.importMenuItem.Size = new System.Drawing.Size(300, 34);
            this.importMenuItem.Text = "OffsetValue";
            // 
            // copyMenuItem
            // 
            this.copyMenuItem.Enabled = false;
            this.copyMenuItem.Name = "offsetBetween2XValuesToolStripMenuItem";
            this.copyMenuItem.Size = new System.Drawing.Size(300, 34);
            this.copyMenuItem.Text = "OffsetBetween2XValues";
            // 
            // pasteMenuItem
            // 
            this.pasteMenuItem.Enabled = false;
            this.pasteMenuItem.Name = "CloseComparisonFileMenu";
            this.pasteMenuItem.Size = new System.Drawing.Size(465, 34);
            this.pasteMenuItem.Text = "Close Comparison File";
            this.pasteMenuItem.Visible = false;
            // 
            // editSeparatorA
            // 
            this.editSeparatorA.Name = "toolStripSeparator1";
            this.editSeparatorA.Size = new System.Drawing.Size(462, 6);
            this.editSeparatorA.Visible = false;
            // 
            // undoMenuItem
            // 
            this.undoMenuItem.Enabled = false;
            this.undoMenuItem.Name = "PrintToolStripMenuItem";
            this.undoMenuItem.Size = new System.Drawing.Size(465, 34);
            this.undoMenuItem.Text = "Print";
            this.undoMenuItem.Click += new System.EventHandler(this.OnPrintMenuClick);
            // 
            // redoMenuItem
            // 
            this.redoMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.selectAllMenuItem,
            this.clearMenuItem,
            this.viewMenuItem,
            this.zoomInMenuItem,
            this.zoomOutMenuItem,
            this.fitToWindowMenuItem});
            this.redoMenuItem.Enabled = false;
            this.redoMenuItem.Name = "ExportToolStripMenuItem";
            this.redoMenuItem.Size = new System.Drawing.Size(465, 34);
            this.redoMenuItem.Text = "Export";
            // 
            // selectAllMenuItem
            // 
            this.selectAllMenuItem.Name = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            this.selectAllMenuItem.Size = new System.Drawing.Size(610, 34);
            this.selectAllMenuItem.Text = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            this.selectAllMenuItem.Visible = false;
            // 
            // clearMenuItem
            // 
            this.clearMenuItem.Name = "ExportImage";
            this.clearMenuItem.Size = new System.Drawing.Size(610, 34);
            this.clearMenuItem.Text = "Image";
            this.clearMenuItem.Click += new System.EventHandler(this.OnExportImageClick);
            // 
            // viewMenuItem
            // 
            this.viewMenuItem.Name = "ExportToCsvFileToolStripMenuItem";
            this.viewMenuItem.Size = new System.Drawing.Size(610, 34);
            this.viewMenuItem.Text = "ExportToCsvFileToolStripMenuItem";
            this.viewMenuItem.Click += new System.EventHandler(this.OnExportCsvClick);
            // 
            // zoomInMenuItem
            // 
            this.zoomInMenuItem.Name = "ExportToEBLfileToolStripMenuItem";
            this.zoomInMenuItem.Size = new System.Drawing.Size(610, 34);
            this.zoomInMenuItem.Text = "ExportToEBLfileToolStripMenuItem";
            this.zoomInMenuItem.Visible = false;
            // 
            // zoomOutMenuItem
            // 
            this.zoomOutMenuItem.Name = "ExportToMDFFileToolStripMenuItem";
            this.zoomOutMenuItem.Size = new System.Drawing.Size(610, 34);
            this.zoomOutMenuItem.Text = "ExportToMDFFileToolStripMenuItem";
            this.zoomOutMenuItem.Click += new System.EventHandler(this.OnExportMdfClick);
            // 
            // fitToWindowMenuItem
            // 
            this.fitToWindowMenuItem.Name = "ExportTo2DFormatToolStripMenuItem";
            this.fitToWindowMenuItem.Size = new System.Drawing.Size(610, 34);
            this.fitToWindowMenuItem.Text = "ExportTo2DFormatToolStripMenuItem";
            this.fitToWindowMenuItem.Visible = false;
            // 
            // viewSeparatorA
            // 
            this.viewSeparatorA.Name = "toolStripSeparator3";
            this.viewSeparatorA.Size = new System.Drawing.Size(462, 6);
            this.viewSeparatorA.Visible = false;
            // 
            // gridMenuItem
            // 
            this.gridMenuItem.Name = "ExitToolStripMenuItem";
            this.gridMenuItem.Size = new System.Drawing.Size(465, 34);
            this.gridMenuItem.Text = "Exit";
            this.gridMenuItem.Visible = false;
            // 
            // instrumentMenuButton
            // 
            this.instrumentMenuButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.instrumentMenuButton.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.connectMenuItem,
            this.disconnectMenuItem,
            this.autoSetupMenuItem});
            this.instrumentMenuButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.instrumentMenuButton.Name = "CursorsMenuItem";
            this.instrumentMenuButton.Size = new System.Drawing.Size(87, 29);
            this.instrumentMenuButton.Text = "cursors";
            // 
            // connectMenuItem
            // 
            this.connectMenuItem.Checked = true;
            this.connectMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.connectMenuItem.Name = "cursor1ToolStripMenuItem";
            this.connectMenuItem.Size = new System.Drawing.Size(212, 34);
            this.connectMenuItem.Text = "1";
            this.connectMenuItem.Click += new System.EventHandler(this.OnSingleCursorClicked);
            // 
            // disconnectMenuItem
            // 
            this.disconnectMenuItem.Name = "cursor2ToolStripMenuItem";
            this.disconnectMenuItem.Size = new System.Drawing.Size(212, 34);
            this.disconnectMenuItem.Text = "2";
            this.disconnectMenuItem.Click += new System.EventHandler(this.OnTwoCursorsMenuClick);
            // 
            // autoSetupMenuItem
            // 
            this.autoSetupMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.runMenuItem,
            this.stopMenuItem,
            this.singleMenuItem});
            this.autoSetupMenuItem.Name = "CursorWidthMenu";
            this.autoSetupMenuItem.Size = new System.Drawing.Size(212, 34);
            this.autoSetupMenuItem.Text = "cursor width";
            // 
            // runMenuItem
            // 
            this.runMenuItem.Name = "CursorWidth1";
            this.runMenuItem.Size = new System.Drawing.Size(124, 34);
            this.runMenuItem.Text = "1";
            this.runMenuItem.Click += new System.EventHandler(this.OnCursorWidthOneClicked);
            // 
            // stopMenuItem
            // 
            this.stopMenuItem.Name = "CursorWidth3";
            this.stopMenuItem.Size = new System.Drawing.Size(124, 34);
            this.stopMenuItem.Text = "3";
            this.stopMenuItem.Click += new System.EventHandler(this.OnCursorWidthThreeClicked);
            // 
            // singleMenuItem
            // 
            this.singleMenuItem.Name = "CursorWidth5";
            this.singleMenuItem.Size = new System.Drawing.Size(124, 34);
            this.singleMenuItem.Text = "5";
            this.singleMenuItem.Click += new System.EventHandler(this.OnCursorWidthFiveClicked);
            // 
            // instrumentSeparatorA
            // 
            this.instrumentSeparatorA.Name = "toolStripSeparator18";
            this.instrumentSeparatorA.Size = new System.Drawing.Size(6, 34);
            // 
            // helpMenuButton
            // 
            this.helpMenuButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.helpMenuButton.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aboutMenuItem,
            this.helpSeparatorA,
            this.contextMenuItem,
            this.helpTopicsMenuItem,
            this.updateMenuItem,
            this.helpSeparatorB,
            this.AutoSplitPositionMenu,
            this.helpSeparatorC,
            this.licenseMenuItem,
            this.supportMenuItem,
            this.toolsSeparatorA,
            this.optionsMenuItem,
            this.toolsSeparatorB,
            this.logMenuItem,
            this.languageSeparator,
            this.networkMenuItem,
            this.toolStripSeparator16,
            this.proxyMenuItem,
            this.resetSeparator,
            this.calibrationMenuItem,
            this.exportSeparator,
            this.exportSettingsMenuItem,
            this.windowSeparatorA,
            this.windowMenuItem,
            this.windowSeparatorB,
            this.closeAllMenuItem});
            this.helpMenuButton.Image = global::EvteLio.Properties.Resources.gear_22;
            this.helpMenuButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.helpMenuButton.ImageTransparentColor = System.Drawing.Color.White;
            this.helpMenuButton.Name = "OptionsMenu";
            this.helpMenuButton.Size = new System.Drawing.Size(40, 29);
            this.helpMenuButton.Text = "options";
            // 
            // aboutMenuItem
            // 
            this.aboutMenuItem.Checked = true;
            this.aboutMenuItem.CheckOnClick = true;
            this.aboutMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.aboutMenuItem.Name = "TTHelpMenu";
            this.aboutMenuItem.Size = new System.Drawing.Size(389, 34);
            this.aboutMenuItem.Text = "TThelp";
            this.aboutMenuItem.Click += new System.EventHandler(this.OnToggleChartToolTip);
            // 
            // helpSeparatorA
            // 
            this.helpSeparatorA.Name = "toolStripSeparator6";
            this.helpSeparatorA.Size = new System.Drawing.Size(386, 6);
            // 
            // contextMenuItem
            // 
            this.contextMenuItem.CheckOnClick = true;
            this.contextMenuItem.Name = "YValuesAreInterpolated";
            this.contextMenuItem.Size = new System.Drawing.Size(389, 34);
            this.contextMenuItem.Text = "YValuesAreInterpolated";
            this.contextMenuItem.Click += new System.EventHandler(this.OnToggleYValuesInterpolated);
            // 
            // helpTopicsMenuItem
            // 
            this.helpTopicsMenuItem.CheckOnClick = true;
            this.helpTopicsMenuItem.Name = "ValuesOnChartBackgroundMenu";
            this.helpTopicsMenuItem.Size = new System.Drawing.Size(389, 34);
            this.helpTopicsMenuItem.Text = "ValuesOnChartBackground";
            this.helpTopicsMenuItem.Click += new System.EventHandler(this.OnToggleCurrentValuesOnChart);
            // 
            // updateMenuItem
            // 
            this.updateMenuItem.CheckOnClick = true;
            this.updateMenuItem.Name = "ValuesOnBalloonMenu";
            this.updateMenuItem.Size = new System.Drawing.Size(389, 34);
            this.updateMenuItem.Text = "ValuesOnBalloon";
            this.updateMenuItem.Click += new System.EventHandler(this.ValuesOnBalloonMenu_Click);
            // 
            // helpSeparatorB
            // 
            this.helpSeparatorB.Name = "toolStripSeparator8";
            this.helpSeparatorB.Size = new System.Drawing.Size(386, 6);
            // 
            // AutoSplitPositionMenu
            // 
            this.AutoSplitPositionMenu.CheckOnClick = true;
            this.AutoSplitPositionMenu.Name = "AutoSplitPositionMenu";
            this.AutoSplitPositionMenu.Size = new System.Drawing.Size(389, 34);
            this.AutoSplitPositionMenu.Text = "AutoSplitPosition";
            this.AutoSplitPositionMenu.Click += new System.EventHandler(this.OnToggleAutoSplitPosition);
            // 
            // helpSeparatorC
            // 
            this.helpSeparatorC.Name = "toolStripSeparator9";
            this.helpSeparatorC.Size = new System.Drawing.Size(386, 6);
            // 
            // licenseMenuItem
            // 
            this.licenseMenuItem.CheckOnClick = true;
            this.licenseMenuItem.Name = "ApplySavedChannelPropertiesMenu";
            this.licenseMenuItem.Size = new System.Drawing.Size(389, 34);
            this.licenseMenuItem.Text = "ApplySavedProperties";
            this.licenseMenuItem.Click += new System.EventHandler(this.OnToggleApplySavedChannelProperties);
            // 
            // supportMenuItem
            // 
            this.supportMenuItem.Name = "ClearHistoryMenu";
            this.supportMenuItem.Size = new System.Drawing.Size(389, 34);
            this.supportMenuItem.Text = "ClearHistory";
            this.supportMenuItem.Click += new System.EventHandler(this.OnClearHistoryClicked);
            // 
            // toolsSeparatorA
            // 
            this.toolsSeparatorA.Name = "toolStripSeparator10";
            this.toolsSeparatorA.Size = new System.Drawing.Size(386, 6);
            this.toolsSeparatorA.Visible = false;
            // 
            // optionsMenuItem
            // 
            this.optionsMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.preferencesMenuItem,
            this.CommonLayoutListMenu});
            this.optionsMenuItem.Name = "LayoutListManagementMenu";
            this.optionsMenuItem.Size = new System.Drawing.Size(389, 34);
            this.optionsMenuItem.Text = "Layout List Management";
            this.optionsMenuItem.Visible = false;
            // 
            // preferencesMenuItem
            // 
            this.preferencesMenuItem.Checked = true;
            this.preferencesMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.preferencesMenuItem.Name = "FileBasedLayoutListMenu";
            this.preferencesMenuItem.Size = new System.Drawing.Size(281, 34);
            this.preferencesMenuItem.Text = "File Based Layout List";
            this.preferencesMenuItem.Click += new System.EventHandler(this.OnIgnoredEvent);
            // 
            // CommonLayoutListMenu
            // 
            this.CommonLayoutListMenu.Name = "CommonLayoutListMenu";
            this.CommonLayoutListMenu.Size = new System.Drawing.Size(281, 34);
            this.CommonLayoutListMenu.Text = "Common Layout List";
            this.CommonLayoutListMenu.Click += new System.EventHandler(this.OnCommonLayoutClicked);
            // 
            // toolsSeparatorB
            // 
            this.toolsSeparatorB.Name = "toolStripSeparator14";
            this.toolsSeparatorB.Size = new System.Drawing.Size(386, 6);
            this.toolsSeparatorB.Visible = false;
            // 
            // logMenuItem
            // 
            this.logMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.languageComboBox});
            this.logMenuItem.Name = "SegmentCountToolStripMenuItem";
            this.logMenuItem.Size = new System.Drawing.Size(389, 34);
            this.logMenuItem.Text = "Segment count";
            this.logMenuItem.Visible = false;
            // 
            // languageComboBox
            // 
            this.languageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.languageComboBox.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.languageComboBox.Name = "SegmentCountCombo";
            this.languageComboBox.Size = new System.Drawing.Size(121, 33);
            // 
            // languageSeparator
            // 
            this.languageSeparator.Name = "toolStripSeparator11";
            this.languageSeparator.Size = new System.Drawing.Size(386, 6);
            // 
            // networkMenuItem
            // 
            this.networkMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.BlackBackgroundMenu,
            this.WhiteBackgroundMenu});
            this.networkMenuItem.Name = "BackgroundColorMenu";
            this.networkMenuItem.Size = new System.Drawing.Size(389, 34);
            this.networkMenuItem.Text = "Background";
            // 
            // BlackBackgroundMenu
            // 
            this.BlackBackgroundMenu.Checked = true;
            this.BlackBackgroundMenu.CheckState = System.Windows.Forms.CheckState.Checked;
            this.BlackBackgroundMenu.Name = "BlackBackgroundMenu";
            this.BlackBackgroundMenu.Size = new System.Drawing.Size(261, 34);
            this.BlackBackgroundMenu.Text = "Black background";
            this.BlackBackgroundMenu.Click += new System.EventHandler(this.OnDarkBackgroundClicked);
            // 
            // WhiteBackgroundMenu
            // 
            this.WhiteBackgroundMenu.Name = "WhiteBackgroundMenu";
            this.WhiteBackgroundMenu.Size = new System.Drawing.Size(261, 34);
            this.WhiteBackgroundMenu.Text = "White background";
            this.WhiteBackgroundMenu.Click += new System.EventHandler(this.WhiteBackgroundMenu_Click);
            // 
            // toolStripSeparator16
            // 
            this.toolStripSeparator16.Name = "toolStripSeparator16";
            this.toolStripSeparator16.Size = new System.Drawing.Size(386, 6);
            // 
            // proxyMenuItem
            // 
            this.proxyMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.timeoutMenuItem,
            this.retryMenuItem,
            this.resetMenuItem});
            this.proxyMenuItem.Name = "AxesGridManagementMenu";
            this.proxyMenuItem.Size = new System.Drawing.Size(389, 34);
            this.proxyMenuItem.Text = "Axes grid";
            // 
            // timeoutMenuItem
            // 
            this.timeoutMenuItem.Checked = true;
            this.timeoutMenuItem.CheckOnClick = true;
            this.timeoutMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.timeoutMenuItem.Name = "showXAxisGridLinesMenu";
            this.timeoutMenuItem.Size = new System.Drawing.Size(276, 34);
            this.timeoutMenuItem.Text = "ShowXAxisGridLines";
            this.timeoutMenuItem.Click += new System.EventHandler(this.OnToggleXAxisGridLines);
            // 
            // retryMenuItem
            // 
            this.retryMenuItem.Checked = true;
            this.retryMenuItem.CheckOnClick = true;
            this.retryMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.retryMenuItem.Name = "showYAxesGridLinesMenu";
            this.retryMenuItem.Size = new System.Drawing.Size(276, 34);
            this.retryMenuItem.Text = "ShowYAxesGridLines";
            this.retryMenuItem.Click += new System.EventHandler(this.OnToggleYAxesGridLines);
            // 
            // resetMenuItem
            // 
            this.resetMenuItem.Name = "axesGridLinesColorMenu";
            this.resetMenuItem.Size = new System.Drawing.Size(276, 34);
            this.resetMenuItem.Text = "AxesGridLinesColor";
            this.resetMenuItem.Click += new System.EventHandler(this.OnAxisGridLineColorClicked);
            // 
            // resetSeparator
            // 
            this.resetSeparator.Name = "toolStripSeparator12";
            this.resetSeparator.Size = new System.Drawing.Size(386, 6);
            this.resetSeparator.Visible = false;
            // 
            // calibrationMenuItem
            // 
            this.calibrationMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.probeCalMenuItem,
            this.deskewMenuItem,
            this.backupMenuItem,
            this.backupSeparator,
            this.restoreMenuItem,
            this.importSettingsMenuItem});
            this.calibrationMenuItem.Name = "eventToolStripMenuItem";
            this.calibrationMenuItem.Size = new System.Drawing.Size(389, 34);
            this.calibrationMenuItem.Text = "Event";
            this.calibrationMenuItem.Visible = false;
            // 
            // probeCalMenuItem
            // 
            this.probeCalMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.offsetMenuItem,
            this.gainMenuItem,
            this.skewMenuItem});
            this.probeCalMenuItem.Name = "eventLineWidth";
            this.probeCalMenuItem.Size = new System.Drawing.Size(209, 34);
            this.probeCalMenuItem.Text = "Line width";
            // 
            // offsetMenuItem
            // 
            this.offsetMenuItem.CheckOnClick = true;
            this.offsetMenuItem.Name = "EventWidth1";
            this.offsetMenuItem.Size = new System.Drawing.Size(124, 34);
            this.offsetMenuItem.Text = "1";
            // 
            // gainMenuItem
            // 
            this.gainMenuItem.CheckOnClick = true;
            this.gainMenuItem.Name = "EventWidth3";
            this.gainMenuItem.Size = new System.Drawing.Size(124, 34);
            this.gainMenuItem.Text = "3";
            // 
            // skewMenuItem
            // 
            this.skewMenuItem.CheckOnClick = true;
            this.skewMenuItem.Name = "EventWidth5";
            this.skewMenuItem.Size = new System.Drawing.Size(124, 34);
            this.skewMenuItem.Text = "5";
            // 
            // deskewMenuItem
            // 
            this.deskewMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.testMenuItem,
            this.diagnosticsMenuItem,
            this.selfTestMenuItem,
            this.firmwareMenuItem,
            this.upgradeMenuItem});
            this.deskewMenuItem.Name = "eventLinePattern";
            this.deskewMenuItem.Size = new System.Drawing.Size(209, 34);
            this.deskewMenuItem.Text = "Line Type";
            // 
            // testMenuItem
            // 
            this.testMenuItem.CheckOnClick = true;
            this.testMenuItem.Name = "eventSolidLine";
            this.testMenuItem.Size = new System.Drawing.Size(222, 34);
            this.testMenuItem.Text = "Solid line";
            // 
            // diagnosticsMenuItem
            // 
            this.diagnosticsMenuItem.CheckOnClick = true;
            this.diagnosticsMenuItem.Name = "eventDashLine";
            this.diagnosticsMenuItem.Size = new System.Drawing.Size(222, 34);
            this.diagnosticsMenuItem.Text = "Dash line";
            // 
            // selfTestMenuItem
            // 
            this.selfTestMenuItem.CheckOnClick = true;
            this.selfTestMenuItem.Name = "eventDashDotLine";
            this.selfTestMenuItem.Size = new System.Drawing.Size(222, 34);
            this.selfTestMenuItem.Text = "Dash-dot line";
            // 
            // firmwareMenuItem
            // 
            this.firmwareMenuItem.CheckOnClick = true;
            this.firmwareMenuItem.Name = "eventDotLine";
            this.firmwareMenuItem.Size = new System.Drawing.Size(222, 34);
            this.firmwareMenuItem.Text = "Dot line";
            // 
            // upgradeMenuItem
            // 
            this.upgradeMenuItem.CheckOnClick = true;
            this.upgradeMenuItem.Name = "eventSmallDotLine";
            this.upgradeMenuItem.Size = new System.Drawing.Size(222, 34);
            this.upgradeMenuItem.Text = "Small dot line";
            // 
            // backupMenuItem
            // 
            this.backupMenuItem.Name = "eventLineColor";
            this.backupMenuItem.Size = new System.Drawing.Size(209, 34);
            this.backupMenuItem.Text = "Line color";
            // 
            // backupSeparator
            // 
            this.backupSeparator.Name = "toolStripSeparator7";
            this.backupSeparator.Size = new System.Drawing.Size(206, 6);
            // 
            // restoreMenuItem
            // 
            this.restoreMenuItem.Checked = true;
            this.restoreMenuItem.CheckOnClick = true;
            this.restoreMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.restoreMenuItem.Name = "showEventOffset";
            this.restoreMenuItem.Size = new System.Drawing.Size(209, 34);
            this.restoreMenuItem.Text = "Show offset";
            // 
            // importSettingsMenuItem
            // 
            this.importSettingsMenuItem.CheckOnClick = true;
            this.importSettingsMenuItem.Name = "showEventIndex";
            this.importSettingsMenuItem.Size = new System.Drawing.Size(209, 34);
            this.importSettingsMenuItem.Text = "Show index";
            // 
            // exportSeparator
            // 
            this.exportSeparator.Name = "toolStripSeparator15";
            this.exportSeparator.Size = new System.Drawing.Size(386, 6);
            this.exportSeparator.Visible = false;
            // 
            // exportSettingsMenuItem
            // 
            this.exportSettingsMenuItem.Name = "BandsVisibility";
            this.exportSettingsMenuItem.Size = new System.Drawing.Size(389, 34);
            this.exportSettingsMenuItem.Text = "b";
            this.exportSettingsMenuItem.Visible = false;
            // 
            // windowSeparatorA
            // 
            this.windowSeparatorA.Name = "toolStripSeparator13";
            this.windowSeparatorA.Size = new System.Drawing.Size(386, 6);
            this.windowSeparatorA.Visible = false;
            // 
            // windowMenuItem
            // 
            this.windowMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cascadeMenuItem,
            this.tileMenuItem});
            this.windowMenuItem.Name = "UserInteractionWhileOpeningFilesMenuItem";
            this.windowMenuItem.Size = new System.Drawing.Size(389, 34);
            this.windowMenuItem.Text = "User interaction while opening files";
            this.windowMenuItem.Visible = false;
            // 
            // cascadeMenuItem
            // 
            this.cascadeMenuItem.Name = "AutomaticallyDeleteDuplicateChannelsMenuItem";
            this.cascadeMenuItem.Size = new System.Drawing.Size(564, 34);
            this.cascadeMenuItem.Text = "Automatically delete duplicate channels";
            // 
            // tileMenuItem
            // 
            this.tileMenuItem.Name = "AskTheUserWhetherToShowDuplicateChannelsMenuItem";
            this.tileMenuItem.Size = new System.Drawing.Size(564, 34);
            this.tileMenuItem.Text = "Ask the user whether ECT has to show duplicate channles";
            // 
            // windowSeparatorB
            // 
            this.windowSeparatorB.Name = "toolStripSeparator17";
            this.windowSeparatorB.Size = new System.Drawing.Size(386, 6);
            this.windowSeparatorB.Visible = false;
            // 
            // closeAllMenuItem
            // 
            this.closeAllMenuItem.CheckOnClick = true;
            this.closeAllMenuItem.Name = "dateAxisToolStripMenuItem";
            this.closeAllMenuItem.Size = new System.Drawing.Size(389, 34);
            this.closeAllMenuItem.Text = "Date axis";
            this.closeAllMenuItem.Visible = false;
            // 
            // runToolButton
            // 
            this.runToolButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.runToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.runToolButton.Image = ((System.Drawing.Image)(resources.GetObject("ZoomOutToolStripMenuItem.Image")));
            this.runToolButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.runToolButton.Name = "ZoomOutToolStripMenuItem";
            this.runToolButton.Size = new System.Drawing.Size(35, 29);
            this.runToolButton.Text = "zo";
            this.runToolButton.Click += new System.EventHandler(this.OnFullViewClicked);
            // 
            // stopToolButton
            // 
            this.stopToolButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.stopToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.stopToolButton.Image = ((System.Drawing.Image)(resources.GetObject("pz.Image")));
            this.stopToolButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.stopToolButton.Name = "pz";
            this.stopToolButton.Size = new System.Drawing.Size(35, 29);
            this.stopToolButton.Text = "pz";
            this.stopToolButton.Click += new System.EventHandler(this.OnPreviousZoomClicked);
            // 
            // acquisitionWorker
            // 
            this.acquisitionWorker.WorkerSupportsCancellation = true;
            this.acquisitionWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.PollAcquisitionStatus);
            this.acquisitionWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.OnAcquisitionCompleted);
            // 
            // refreshTimer
            // 
            this.refreshTimer.Interval = 1;
            this.refreshTimer.Tick += new System.EventHandler(this.OnToggleAcquisitionClick);
            // 
            // modeItemA
            // 
            this.modeItemA.Text = "No trigger";
            // 
            // modeItemB
            // 
            this.modeItemB.Text = "Rising edge";
            // 
            // modeItemC
            // 
            this.modeItemC.Text = "Falling edge";
            // 
            // modeItemD
            // 
            this.modeItemD.Text = "Debug";
            // 
            // comboItem22
            // 
            this.comboItem22.Text = "Release";
            // 
            // bgW
            // 
            this.bgW.DoWork += new System.ComponentModel.DoWorkEventHandler(this.OnEmptyWorkerStart);
            // 
            // messageTimer
            // 
            this.messageTimer.Interval = 250;
            this.messageTimer.Tick += new System.EventHandler(this.OnMessageTimerTick);
            // 
            // FrmMDI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(144F, 144F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(1462, 849);
            this.Controls.Add(this.chartPanel);
            this.Controls.Add(this.gridSplitter);
            this.Controls.Add(this.gridPanel);
            this.Controls.Add(this.toolBar);
            this.Controls.Add(this.settingsBar);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MinimumSize = new System.Drawing.Size(290, 202);
            this.Name = "FrmMDI";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ECT Oscilloscope";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OnFormClosing);
            this.Load += new System.EventHandler(this.RestoreGridLayout);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.OnFirstPaint);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.HandleShortcutKeys);
            ((System.ComponentModel.ISupportInitialize)(this.settingsBar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.toolBar)).EndInit();
            this.gridPanel.ResumeLayout(false);
            this.resultsSplitter.Panel1.ResumeLayout(false);
            this.resultsSplitter.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.resultsSplitter)).EndInit();
            this.resultsSplitter.ResumeLayout(false);
            this.footerLayout.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.actionBar)).EndInit();
            this.chartPanel.ResumeLayout(false);
            this.mainLayout.ResumeLayout(false);
            this.mainLayout.PerformLayout();
            this.mainToolStrip.ResumeLayout(false);
            this.mainToolStrip.PerformLayout();
            this.ResumeLayout(false);

        }

    }
}
