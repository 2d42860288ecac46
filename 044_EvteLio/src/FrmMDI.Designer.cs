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
            this.mainSettingsBar = new DevComponents.DotNetBar.Bar();
            this.DeviceLabel = new DevComponents.DotNetBar.LabelItem();
            this.DeviceList = new DevComponents.DotNetBar.ComboBoxItem();
            this.deviceSelectItemA = new DevComponents.Editors.ComboItem();
            this.deviceSelectItemB = new DevComponents.Editors.ComboItem();
            this.RefreshButton = new DevComponents.DotNetBar.ButtonItem();
            this.separator1 = new DevComponents.DotNetBar.LabelItem();
            this.BasePeriodLabel = new DevComponents.DotNetBar.LabelItem();
            this.BasePeriod = new DevComponents.DotNetBar.TextBoxItem();
            this.MultiplierLabel = new DevComponents.DotNetBar.LabelItem();
            this.BasePeriodMultiplier = new DevComponents.DotNetBar.ComboBoxItem();
            this.multiplierItem1 = new DevComponents.Editors.ComboItem();
            this.multiplierItem2 = new DevComponents.Editors.ComboItem();
            this.multiplierItem3 = new DevComponents.Editors.ComboItem();
            this.multiplierItem4 = new DevComponents.Editors.ComboItem();
            this.multiplierItem5 = new DevComponents.Editors.ComboItem();
            this.multiplierItem6 = new DevComponents.Editors.ComboItem();
            this.multiplierItem7 = new DevComponents.Editors.ComboItem();
            this.multiplierItem8 = new DevComponents.Editors.ComboItem();
            this.multiplierItem9 = new DevComponents.Editors.ComboItem();
            this.multiplierItem10 = new DevComponents.Editors.ComboItem();
            this.multiplierItem25 = new DevComponents.Editors.ComboItem();
            this.multiplierItem50 = new DevComponents.Editors.ComboItem();
            this.multiplierItem100 = new DevComponents.Editors.ComboItem();
            this.DataPercLabel = new DevComponents.DotNetBar.LabelItem();
            this.DataPercentage = new DevComponents.DotNetBar.ComboBoxItem();
            this.DataPercentageAfterTriggerLabel = new DevComponents.DotNetBar.LabelItem();
            this.DataPercentageAfterTrigger = new DevComponents.DotNetBar.ComboBoxItem();
            this.AboutButton = new DevComponents.DotNetBar.ButtonItem();
            this.channelEnablingGrid = new DevComponents.DotNetBar.SuperGrid.SuperGridControl();
            this.EnabledChannelColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.ChannelDisplayNameColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.ChannelNameColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.AutoScaleColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.activationBar = new DevComponents.DotNetBar.Bar();
            this.TriggerTypeLabel = new DevComponents.DotNetBar.LabelItem();
            this.TriggerType = new DevComponents.DotNetBar.ComboBoxItem();
            this.noTriggerItem = new DevComponents.Editors.ComboItem();
            this.risingEdgeItem = new DevComponents.Editors.ComboItem();
            this.fallingEdgeItem = new DevComponents.Editors.ComboItem();
            this.TriggerChannelNameLabel = new DevComponents.DotNetBar.LabelItem();
            this.TriggerChannelNameList = new DevComponents.DotNetBar.ComboBoxItem();
            this.TriggerVariableValueLabel = new DevComponents.DotNetBar.LabelItem();
            this.TriggerChannelValue = new DevComponents.DotNetBar.TextBoxItem();
            this.ReloadDataButton = new DevComponents.DotNetBar.ButtonItem();
            this.SingleRunButton = new DevComponents.DotNetBar.ButtonItem();
            this.StartStopButton = new DevComponents.DotNetBar.ButtonItem();
            this.labelCounter = new DevComponents.DotNetBar.LabelItem();
            this.labelPeriod = new DevComponents.DotNetBar.LabelItem();
            this.InfoMessage = new DevComponents.DotNetBar.LabelItem();
            this.downloadingProgressCircle = new DevComponents.DotNetBar.CircularProgressItem();
            this.showingProgressCircle = new DevComponents.DotNetBar.CircularProgressItem();
            this.gridPanel = new System.Windows.Forms.Panel();
            this.ChannelList_History_Splitter = new System.Windows.Forms.SplitContainer();
            this.historyLayout = new System.Windows.Forms.TableLayoutPanel();
            this.HistoryBar = new DevComponents.DotNetBar.Bar();
            this.ExportItem = new DevComponents.DotNetBar.ButtonItem();
            this.ExportMDF = new DevComponents.DotNetBar.ButtonItem();
            this.ExportCSV = new DevComponents.DotNetBar.ButtonItem();
            this.separatorP = new DevComponents.DotNetBar.LabelItem();
            this.FilePrefixLabel = new DevComponents.DotNetBar.LabelItem();
            this.PrefixBox = new DevComponents.DotNetBar.TextBoxItem();
            this.history = new DevComponents.DotNetBar.SuperGrid.SuperGridControl();
            this.IndexColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.DateAndTimeColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.ChartColumn = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            this.gridAndChartExpandableSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            this.chartPanel = new System.Windows.Forms.Panel();
            this.chartTableLayout = new System.Windows.Forms.TableLayoutPanel();
            this.mainToolStrip = new System.Windows.Forms.ToolStrip();
            this.FileToolStripMenuItem = new System.Windows.Forms.ToolStripDropDownButton();
            this.OpenMenu_Quick = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenMenu_Quick_Select_Channels = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.OpenFileForComparisonMenu_Quick = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenFileForComparisonMenu_Quick_Select_Channels = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenFileForComparisonMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.OffsetMenuGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.offsetValueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.offsetBetween2XValuesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CloseComparisonFileMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.PrintToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportImage = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportToCsvFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportToEBLfileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportToMDFFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExportTo2DFormatToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.ExitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CursorsMenuItem = new System.Windows.Forms.ToolStripDropDownButton();
            this.cursor1ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cursor2ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CursorWidthMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.CursorWidth1 = new System.Windows.Forms.ToolStripMenuItem();
            this.CursorWidth3 = new System.Windows.Forms.ToolStripMenuItem();
            this.CursorWidth5 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator18 = new System.Windows.Forms.ToolStripSeparator();
            this.OptionsMenu = new System.Windows.Forms.ToolStripDropDownButton();
            this.TTHelpMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.YValuesAreInterpolated = new System.Windows.Forms.ToolStripMenuItem();
            this.ValuesOnChartBackgroundMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.ValuesOnBalloonMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.AutoSplitPositionMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.ApplySavedChannelPropertiesMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.ClearHistoryMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.LayoutListManagementMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.FileBasedLayoutListMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.CommonLayoutListMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator14 = new System.Windows.Forms.ToolStripSeparator();
            this.SegmentCountToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.SegmentCountCombo = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.BackgroundColorMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.BlackBackgroundMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.WhiteBackgroundMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator16 = new System.Windows.Forms.ToolStripSeparator();
            this.AxesGridManagementMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.showXAxisGridLinesMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.showYAxesGridLinesMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.axesGridLinesColorMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            this.eventToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.eventLineWidth = new System.Windows.Forms.ToolStripMenuItem();
            this.EventWidth1 = new System.Windows.Forms.ToolStripMenuItem();
            this.EventWidth3 = new System.Windows.Forms.ToolStripMenuItem();
            this.EventWidth5 = new System.Windows.Forms.ToolStripMenuItem();
            this.eventLinePattern = new System.Windows.Forms.ToolStripMenuItem();
            this.eventSolidLine = new System.Windows.Forms.ToolStripMenuItem();
            this.eventDashLine = new System.Windows.Forms.ToolStripMenuItem();
            this.eventDashDotLine = new System.Windows.Forms.ToolStripMenuItem();
            this.eventDotLine = new System.Windows.Forms.ToolStripMenuItem();
            this.eventSmallDotLine = new System.Windows.Forms.ToolStripMenuItem();
            this.eventLineColor = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.showEventOffset = new System.Windows.Forms.ToolStripMenuItem();
            this.showEventIndex = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator15 = new System.Windows.Forms.ToolStripSeparator();
            this.BandsVisibility = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
            this.UserInteractionWhileOpeningFilesMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.AutomaticallyDeleteDuplicateChannelsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.AskTheUserWhetherToShowDuplicateChannelsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator17 = new System.Windows.Forms.ToolStripSeparator();
            this.dateAxisToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ZoomOutToolStripMenuItem = new System.Windows.Forms.ToolStripButton();
            this.pz = new System.Windows.Forms.ToolStripButton();
            this.acquisitionWorker = new System.ComponentModel.BackgroundWorker();
            this.refreshTimer = new System.Windows.Forms.Timer(this.components);
            this.modeItemA = new DevComponents.Editors.ComboItem();
            this.modeItemB = new DevComponents.Editors.ComboItem();
            this.modeItemC = new DevComponents.Editors.ComboItem();
            this.modeItemD = new DevComponents.Editors.ComboItem();
            this.comboItem22 = new DevComponents.Editors.ComboItem();
            this.bgW = new System.ComponentModel.BackgroundWorker();
            this.messageTimer = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.mainSettingsBar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.activationBar)).BeginInit();
            this.gridPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ChannelList_History_Splitter)).BeginInit();
            this.ChannelList_History_Splitter.Panel1.SuspendLayout();
            this.ChannelList_History_Splitter.Panel2.SuspendLayout();
            this.ChannelList_History_Splitter.SuspendLayout();
            this.historyLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.HistoryBar)).BeginInit();
            this.chartPanel.SuspendLayout();
            this.chartTableLayout.SuspendLayout();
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
            // mainSettingsBar
            // 
            this.mainSettingsBar.AccessibleDescription = "DeviceBar (mainSettingsBar)";
            this.mainSettingsBar.AccessibleName = "DeviceBar";
            this.mainSettingsBar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.mainSettingsBar.AntiAlias = true;
            this.mainSettingsBar.CanAutoHide = false;
            this.mainSettingsBar.CanCustomize = false;
            this.mainSettingsBar.CanDockBottom = false;
            this.mainSettingsBar.CanDockLeft = false;
            this.mainSettingsBar.CanDockRight = false;
            this.mainSettingsBar.CanDockTab = false;
            this.mainSettingsBar.CanDockTop = false;
            this.mainSettingsBar.CanMaximizeFloating = false;
            this.mainSettingsBar.CanMove = false;
            this.mainSettingsBar.CanReorderTabs = false;
            this.mainSettingsBar.CanUndock = false;
            this.mainSettingsBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.mainSettingsBar.DockLine = 1;
            this.mainSettingsBar.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None;
            this.mainSettingsBar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.mainSettingsBar.ForeColor = System.Drawing.Color.Black;
            this.mainSettingsBar.IsMaximized = false;
            this.mainSettingsBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.DeviceLabel,
            this.DeviceList,
            this.RefreshButton,
            this.separator1,
            this.BasePeriodLabel,
            this.BasePeriod,
            this.MultiplierLabel,
            this.BasePeriodMultiplier,
            this.DataPercLabel,
            this.DataPercentage,
            this.DataPercentageAfterTriggerLabel,
            this.DataPercentageAfterTrigger,
            this.AboutButton});
            this.mainSettingsBar.Location = new System.Drawing.Point(0, 0);
            this.mainSettingsBar.Name = "mainSettingsBar";
            this.mainSettingsBar.Size = new System.Drawing.Size(1462, 37);
            this.mainSettingsBar.Stretch = true;
            this.mainSettingsBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.mainSettingsBar.TabIndex = 2;
            this.mainSettingsBar.TabStop = false;
            this.mainSettingsBar.Text = "DeviceBar";
            // 
            // DeviceLabel
            // 
            this.DeviceLabel.Name = "DeviceLabel";
            this.DeviceLabel.Tag = "DEVICE";
            this.DeviceLabel.Text = "Device:";
            // 
            // DeviceList
            // 
            this.DeviceList.ComboWidth = 200;
            this.DeviceList.DropDownHeight = 106;
            this.DeviceList.DropDownWidth = 300;
            this.DeviceList.ItemHeight = 26;
            this.DeviceList.Items.AddRange(new object[] {
            this.deviceSelectItemA,
            this.deviceSelectItemB});
            this.DeviceList.Name = "DeviceList";
            this.DeviceList.Text = "Debug";
            this.DeviceList.SelectedIndexChanged += new System.EventHandler(this.DeviceList_SelectedIndexChanged);
            this.DeviceList.Click += new System.EventHandler(this.DeviceList_Click);
            // 
            // deviceSelectItemA
            // 
            this.deviceSelectItemA.Text = "Debug";
            // 
            // deviceSelectItemB
            // 
            this.deviceSelectItemB.Text = "Release";
            // 
            // RefreshButton
            // 
            this.RefreshButton.Image = global::EvteLio.Properties.Resources.RedoDark;
            this.RefreshButton.Name = "RefreshButton";
            this.RefreshButton.Visible = false;
            this.RefreshButton.Click += new System.EventHandler(this.RefreshButton_Click);
            // 
            // separator1
            // 
            this.separator1.Name = "separator1";
            this.separator1.Text = "|";
            // 
            // BasePeriodLabel
            // 
            this.BasePeriodLabel.Name = "BasePeriodLabel";
            this.BasePeriodLabel.Tag = "BASEPERIOD";
            this.BasePeriodLabel.Text = "Base period us:";
            // 
            // BasePeriod
            // 
            this.BasePeriod.Enabled = false;
            this.BasePeriod.Name = "BasePeriod";
            this.BasePeriod.Text = "0";
            this.BasePeriod.WatermarkColor = System.Drawing.SystemColors.GrayText;
            // 
            // MultiplierLabel
            // 
            this.MultiplierLabel.Name = "MultiplierLabel";
            this.MultiplierLabel.Text = "X";
            // 
            // BasePeriodMultiplier
            // 
            this.BasePeriodMultiplier.DropDownHeight = 106;
            this.BasePeriodMultiplier.Enabled = false;
            this.BasePeriodMultiplier.ItemHeight = 26;
            this.BasePeriodMultiplier.Items.AddRange(new object[] {
            this.multiplierItem1,
            this.multiplierItem2,
            this.multiplierItem3,
            this.multiplierItem4,
            this.multiplierItem5,
            this.multiplierItem6,
            this.multiplierItem7,
            this.multiplierItem8,
            this.multiplierItem9,
            this.multiplierItem10,
            this.multiplierItem25,
            this.multiplierItem50,
            this.multiplierItem100});
            this.BasePeriodMultiplier.Name = "BasePeriodMultiplier";
            this.BasePeriodMultiplier.Text = "1";
            // 
            // multiplierItem1
            // 
            this.multiplierItem1.Text = "1";
            // 
            // multiplierItem2
            // 
            this.multiplierItem2.Text = "2";
            // 
            // multiplierItem3
            // 
            this.multiplierItem3.Text = "3";
            // 
            // multiplierItem4
            // 
            this.multiplierItem4.Text = "4";
            // 
            // multiplierItem5
            // 
            this.multiplierItem5.Text = "5";
            // 
            // multiplierItem6
            // 
            this.multiplierItem6.Text = "6";
            // 
            // multiplierItem7
            // 
            this.multiplierItem7.Text = "7";
            // 
            // multiplierItem8
            // 
            this.multiplierItem8.Text = "8";
            // 
            // multiplierItem9
            // 
            this.multiplierItem9.Text = "9";
            // 
            // multiplierItem10
            // 
            this.multiplierItem10.Text = "10";
            // 
            // multiplierItem25
            // 
            this.multiplierItem25.Text = "25";
            // 
            // multiplierItem50
            // 
            this.multiplierItem50.Text = "50";
            // 
            // multiplierItem100
            // 
            this.multiplierItem100.Text = "100";
            // 
            // DataPercLabel
            // 
            this.DataPercLabel.Name = "DataPercLabel";
            this.DataPercLabel.Tag = "DATABUFFERPERCENTAGE";
            this.DataPercLabel.Text = "Data %";
            // 
            // DataPercentage
            // 
            this.DataPercentage.DropDownHeight = 106;
            this.DataPercentage.ItemHeight = 26;
            this.DataPercentage.Name = "DataPercentage";
            // 
            // DataPercentageAfterTriggerLabel
            // 
            this.DataPercentageAfterTriggerLabel.Name = "DataPercentageAfterTriggerLabel";
            this.DataPercentageAfterTriggerLabel.Tag = "DATAPERCENTAGEAFTERTRIGGER";
            this.DataPercentageAfterTriggerLabel.Text = "Data % after trigger";
            // 
            // DataPercentageAfterTrigger
            // 
            this.DataPercentageAfterTrigger.DropDownHeight = 106;
            this.DataPercentageAfterTrigger.ItemHeight = 26;
            this.DataPercentageAfterTrigger.Name = "DataPercentageAfterTrigger";
            // 
            // AboutButton
            // 
            this.AboutButton.Image = global::EvteLio.Properties.Resources.info;
            this.AboutButton.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.AboutButton.Name = "AboutButton";
            this.AboutButton.Click += new System.EventHandler(this.OnAboutClick);
            // 
            // channelEnablingGrid
            // 
            this.channelEnablingGrid.BackColor = System.Drawing.Color.White;
            this.channelEnablingGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.channelEnablingGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed;
            this.channelEnablingGrid.ForeColor = System.Drawing.Color.Black;
            this.channelEnablingGrid.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            this.channelEnablingGrid.Location = new System.Drawing.Point(0, 0);
            this.channelEnablingGrid.Name = "channelEnablingGrid";
            this.channelEnablingGrid.PrimaryGrid.Columns.Add(this.EnabledChannelColumn);
            this.channelEnablingGrid.PrimaryGrid.Columns.Add(this.ChannelDisplayNameColumn);
            this.channelEnablingGrid.PrimaryGrid.Columns.Add(this.ChannelNameColumn);
            this.channelEnablingGrid.PrimaryGrid.Columns.Add(this.AutoScaleColumn);
            this.channelEnablingGrid.PrimaryGrid.ShowRowHeaders = false;
            this.channelEnablingGrid.Size = new System.Drawing.Size(198, 487);
            this.channelEnablingGrid.TabIndex = 0;
            // 
            // EnabledChannelColumn
            // 
            this.EnabledChannelColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.EnabledChannelColumn.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl);
            this.EnabledChannelColumn.HeaderText = "Enabled";
            this.EnabledChannelColumn.Name = "EnabledChannel";
            // 
            // ChannelDisplayNameColumn
            // 
            this.ChannelDisplayNameColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.ColumnHeader;
            this.ChannelDisplayNameColumn.HeaderText = "Display name";
            this.ChannelDisplayNameColumn.Name = "ChannelDisplayName";
            // 
            // ChannelNameColumn
            // 
            this.ChannelNameColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.ColumnHeader;
            this.ChannelNameColumn.HeaderText = "Factory name";
            this.ChannelNameColumn.Name = "ChannelName";
            // 
            // AutoScaleColumn
            // 
            this.AutoScaleColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.AutoScaleColumn.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl);
            this.AutoScaleColumn.Name = "AutoScale";
            // 
            // activationBar
            // 
            this.activationBar.AccessibleDescription = "DotNetBar Bar (activationBar)";
            this.activationBar.AccessibleName = "DotNetBar Bar";
            this.activationBar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.activationBar.CanAutoHide = false;
            this.activationBar.CanCustomize = false;
            this.activationBar.CanDockBottom = false;
            this.activationBar.CanDockLeft = false;
            this.activationBar.CanDockRight = false;
            this.activationBar.CanDockTab = false;
            this.activationBar.CanDockTop = false;
            this.activationBar.CanMaximizeFloating = false;
            this.activationBar.CanMove = false;
            this.activationBar.CanReorderTabs = false;
            this.activationBar.CanUndock = false;
            this.activationBar.Dock = System.Windows.Forms.DockStyle.Top;
            this.activationBar.DockLine = 1;
            this.activationBar.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None;
            this.activationBar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.activationBar.ForeColor = System.Drawing.Color.Black;
            this.activationBar.IsMaximized = false;
            this.activationBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.TriggerTypeLabel,
            this.TriggerType,
            this.TriggerChannelNameLabel,
            this.TriggerChannelNameList,
            this.TriggerVariableValueLabel,
            this.TriggerChannelValue,
            this.ReloadDataButton,
            this.SingleRunButton,
            this.StartStopButton,
            this.labelCounter,
            this.labelPeriod,
            this.InfoMessage,
            this.downloadingProgressCircle,
            this.showingProgressCircle});
            this.activationBar.Location = new System.Drawing.Point(0, 37);
            this.activationBar.Name = "activationBar";
            this.activationBar.Size = new System.Drawing.Size(1462, 45);
            this.activationBar.Stretch = true;
            this.activationBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.activationBar.TabIndex = 4;
            this.activationBar.TabStop = false;
            // 
            // TriggerTypeLabel
            // 
            this.TriggerTypeLabel.Name = "TriggerTypeLabel";
            this.TriggerTypeLabel.Tag = "TRIGGERTYPE";
            this.TriggerTypeLabel.Text = "Trigger type:";
            // 
            // TriggerType
            // 
            this.TriggerType.ComboWidth = 150;
            this.TriggerType.DropDownHeight = 150;
            this.TriggerType.ItemHeight = 26;
            this.TriggerType.Items.AddRange(new object[] {
            this.noTriggerItem,
            this.risingEdgeItem,
            this.fallingEdgeItem});
            this.TriggerType.Name = "TriggerType";
            this.TriggerType.Text = "1";
            // 
            // noTriggerItem
            // 
            this.noTriggerItem.Text = "No trigger";
            // 
            // risingEdgeItem
            // 
            this.risingEdgeItem.Text = "Rising edge";
            // 
            // fallingEdgeItem
            // 
            this.fallingEdgeItem.Text = "Falling edge";
            // 
            // TriggerChannelNameLabel
            // 
            this.TriggerChannelNameLabel.Name = "TriggerChannelNameLabel";
            this.TriggerChannelNameLabel.Text = "Trigger:";
            // 
            // TriggerChannelNameList
            // 
            this.TriggerChannelNameList.ComboWidth = 300;
            this.TriggerChannelNameList.DropDownHeight = 106;
            this.TriggerChannelNameList.DropDownWidth = 300;
            this.TriggerChannelNameList.ItemHeight = 26;
            this.TriggerChannelNameList.Name = "TriggerChannelNameList";
            // 
            // TriggerVariableValueLabel
            // 
            this.TriggerVariableValueLabel.Name = "TriggerVariableValueLabel";
            this.TriggerVariableValueLabel.Tag = "TRIGGERCHANNELREFERENCEVALUE";
            this.TriggerVariableValueLabel.Text = "Value:";
            // 
            // TriggerChannelValue
            // 
            this.TriggerChannelValue.Name = "TriggerChannelValue";
            this.TriggerChannelValue.WatermarkColor = System.Drawing.SystemColors.GrayText;
            // 
            // ReloadDataButton
            // 
            this.ReloadDataButton.Image = global::EvteLio.Properties.Resources.reload;
            this.ReloadDataButton.ImageFixedSize = new System.Drawing.Size(24, 24);
            this.ReloadDataButton.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Center;
            this.ReloadDataButton.Name = "ReloadDataButton";
            this.ReloadDataButton.Tag = "RELOADDATA";
            this.ReloadDataButton.Click += new System.EventHandler(this.ReloadDataButton_Click);
            // 
            // SingleRunButton
            // 
            this.SingleRunButton.Name = "SingleRunButton";
            this.SingleRunButton.Tag = "SINGLERUN";
            this.SingleRunButton.Text = "sr";
            this.SingleRunButton.Click += new System.EventHandler(this.SingleRunButton_Click);
            // 
            // StartStopButton
            // 
            this.StartStopButton.BeginGroup = true;
            this.StartStopButton.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.StartStopButton.Enabled = false;
            this.StartStopButton.Name = "StartStopButton";
            this.StartStopButton.Symbol = "\uF04B";
            this.StartStopButton.Tag = "STARTSTOP";
            this.StartStopButton.Click += new System.EventHandler(this.OnStartAcquisitionClicked);
            // 
            // labelCounter
            // 
            this.labelCounter.Name = "labelCounter";
            this.labelCounter.Text = "0";
            this.labelCounter.Visible = false;
            // 
            // labelPeriod
            // 
            this.labelPeriod.Name = "labelPeriod";
            this.labelPeriod.Text = "0s";
            this.labelPeriod.Visible = false;
            // 
            // InfoMessage
            // 
            this.InfoMessage.Name = "InfoMessage";
            this.InfoMessage.Text = "IM";
            this.InfoMessage.Visible = false;
            // 
            // downloadingProgressCircle
            // 
            this.downloadingProgressCircle.AnimationSpeed = 1;
            this.downloadingProgressCircle.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.downloadingProgressCircle.Name = "downloadingProgressCircle";
            this.downloadingProgressCircle.PieBorderDark = System.Drawing.Color.LightGray;
            this.downloadingProgressCircle.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Ring;
            this.downloadingProgressCircle.ProgressColor = System.Drawing.Color.OrangeRed;
            this.downloadingProgressCircle.Visible = false;
            // 
            // showingProgressCircle
            // 
            this.showingProgressCircle.AnimationSpeed = 1;
            this.showingProgressCircle.Name = "showingProgressCircle";
            this.showingProgressCircle.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Ring;
            this.showingProgressCircle.ProgressColor = System.Drawing.Color.LightSeaGreen;
            this.showingProgressCircle.Visible = false;
            // 
            // gridPanel
            // 
            this.gridPanel.Controls.Add(this.ChannelList_History_Splitter);
            this.gridPanel.Dock = System.Windows.Forms.DockStyle.Left;
            this.gridPanel.Location = new System.Drawing.Point(0, 82);
            this.gridPanel.Name = "gridPanel";
            this.gridPanel.Size = new System.Drawing.Size(198, 767);
            this.gridPanel.TabIndex = 5;
            // 
            // ChannelList_History_Splitter
            // 
            this.ChannelList_History_Splitter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ChannelList_History_Splitter.Location = new System.Drawing.Point(0, 0);
            this.ChannelList_History_Splitter.Name = "ChannelList_History_Splitter";
            this.ChannelList_History_Splitter.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // ChannelList_History_Splitter.Panel1
            // 
            this.ChannelList_History_Splitter.Panel1.Controls.Add(this.channelEnablingGrid);
            // 
            // ChannelList_History_Splitter.Panel2
            // 
            this.ChannelList_History_Splitter.Panel2.Controls.Add(this.historyLayout);
            this.ChannelList_History_Splitter.Size = new System.Drawing.Size(198, 767);
            this.ChannelList_History_Splitter.SplitterDistance = 487;
            this.ChannelList_History_Splitter.TabIndex = 1;
            // 
            // historyLayout
            // 
            this.historyLayout.ColumnCount = 1;
            this.historyLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.historyLayout.Controls.Add(this.HistoryBar, 0, 0);
            this.historyLayout.Controls.Add(this.history, 0, 1);
            this.historyLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.historyLayout.Location = new System.Drawing.Point(0, 0);
            this.historyLayout.Name = "historyLayout";
            this.historyLayout.RowCount = 2;
            this.historyLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34F));
            this.historyLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.historyLayout.Size = new System.Drawing.Size(198, 276);
            this.historyLayout.TabIndex = 3;
            // 
            // HistoryBar
            // 
            this.HistoryBar.AntiAlias = true;
            this.HistoryBar.CanAutoHide = false;
            this.HistoryBar.CanCustomize = false;
            this.HistoryBar.CanDockBottom = false;
            this.HistoryBar.CanDockLeft = false;
            this.HistoryBar.CanDockRight = false;
            this.HistoryBar.CanDockTab = false;
            this.HistoryBar.CanDockTop = false;
            this.HistoryBar.CanMaximizeFloating = false;
            this.HistoryBar.CanMove = false;
            this.HistoryBar.CanReorderTabs = false;
            this.HistoryBar.CanUndock = false;
            this.HistoryBar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.HistoryBar.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            this.HistoryBar.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None;
            this.HistoryBar.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.HistoryBar.IsMaximized = false;
            this.HistoryBar.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.ExportItem,
            this.separatorP,
            this.FilePrefixLabel,
            this.PrefixBox});
            this.HistoryBar.Location = new System.Drawing.Point(3, 3);
            this.HistoryBar.Name = "HistoryBar";
            this.HistoryBar.Size = new System.Drawing.Size(192, 33);
            this.HistoryBar.Stretch = true;
            this.HistoryBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.HistoryBar.TabIndex = 2;
            this.HistoryBar.TabStop = false;
            this.HistoryBar.Text = "HistoryBar";
            // 
            // ExportItem
            // 
            this.ExportItem.Name = "ExportItem";
            this.ExportItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.ExportMDF,
            this.ExportCSV});
            this.ExportItem.Tag = "EXPORTALL";
            this.ExportItem.Text = "ex";
            // 
            // ExportMDF
            // 
            this.ExportMDF.Name = "ExportMDF";
            this.ExportMDF.Tag = "EXPORTALLMDF";
            this.ExportMDF.Text = "mdf";
            this.ExportMDF.Click += new System.EventHandler(this.OnBrowseMdfClick);
            // 
            // ExportCSV
            // 
            this.ExportCSV.Name = "ExportCSV";
            this.ExportCSV.Tag = "EXPORTALLCSV";
            this.ExportCSV.Text = "csv";
            this.ExportCSV.Click += new System.EventHandler(this.OnBrowseCsvClick);
            // 
            // separatorP
            // 
            this.separatorP.Name = "separatorP";
            this.separatorP.Text = "|";
            // 
            // FilePrefixLabel
            // 
            this.FilePrefixLabel.Name = "FilePrefixLabel";
            this.FilePrefixLabel.Tag = "FilePrefixLabel";
            this.FilePrefixLabel.Text = "prefix:";
            // 
            // PrefixBox
            // 
            this.PrefixBox.Name = "PrefixBox";
            this.PrefixBox.Stretch = true;
            this.PrefixBox.WatermarkColor = System.Drawing.SystemColors.GrayText;
            this.PrefixBox.TextChanged += new System.EventHandler(this.OnFilePrefixChanged);
            // 
            // history
            // 
            this.history.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.history.BackColor = System.Drawing.Color.White;
            this.history.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed;
            this.history.ForeColor = System.Drawing.Color.Black;
            this.history.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            this.history.Location = new System.Drawing.Point(3, 37);
            this.history.Name = "history";
            this.history.PrimaryGrid.Columns.Add(this.IndexColumn);
            this.history.PrimaryGrid.Columns.Add(this.DateAndTimeColumn);
            this.history.PrimaryGrid.Columns.Add(this.ChartColumn);
            this.history.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.RowWithCellHighlight;
            this.history.PrimaryGrid.ShowRowHeaders = false;
            this.history.Size = new System.Drawing.Size(192, 236);
            this.history.TabIndex = 1;
            this.history.CellDoubleClick += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridCellDoubleClickEventArgs>(this.OnHistoryDoubleClick);
            this.history.SelectionChanged += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridEventArgs>(this.OnHistorySelectionChanged);
            this.history.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnHistoryKeyDown);
            // 
            // IndexColumn
            // 
            this.IndexColumn.AllowEdit = false;
            this.IndexColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.IndexColumn.Name = "Index";
            // 
            // DateAndTimeColumn
            // 
            this.DateAndTimeColumn.AllowEdit = false;
            this.DateAndTimeColumn.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            this.DateAndTimeColumn.HeaderText = "Date and time";
            this.DateAndTimeColumn.Name = "DateAndTime";
            // 
            // ChartColumn
            // 
            this.ChartColumn.AllowEdit = false;
            this.ChartColumn.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridImageEditControl);
            this.ChartColumn.Name = "Chart";
            this.ChartColumn.Visible = false;
            // 
            // gridAndChartExpandableSplitter
            // 
            this.gridAndChartExpandableSplitter.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridAndChartExpandableSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridAndChartExpandableSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.gridAndChartExpandableSplitter.ExpandableControl = this.gridPanel;
            this.gridAndChartExpandableSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridAndChartExpandableSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridAndChartExpandableSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.gridAndChartExpandableSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gridAndChartExpandableSplitter.GripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.gridAndChartExpandableSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gridAndChartExpandableSplitter.GripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.gridAndChartExpandableSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.gridAndChartExpandableSplitter.HotBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(252)))), ((int)(((byte)(151)))), ((int)(((byte)(61)))));
            this.gridAndChartExpandableSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(184)))), ((int)(((byte)(94)))));
            this.gridAndChartExpandableSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.gridAndChartExpandableSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.gridAndChartExpandableSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridAndChartExpandableSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridAndChartExpandableSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.gridAndChartExpandableSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.gridAndChartExpandableSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.gridAndChartExpandableSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.gridAndChartExpandableSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.gridAndChartExpandableSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.gridAndChartExpandableSplitter.Location = new System.Drawing.Point(198, 82);
            this.gridAndChartExpandableSplitter.Name = "gridAndChartExpandableSplitter";
            this.gridAndChartExpandableSplitter.Size = new System.Drawing.Size(6, 767);
            this.gridAndChartExpandableSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007;
            this.gridAndChartExpandableSplitter.TabIndex = 6;
            this.gridAndChartExpandableSplitter.TabStop = false;
            // 
            // chartPanel
            // 
            this.chartPanel.Controls.Add(this.chartTableLayout);
            this.chartPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartPanel.Location = new System.Drawing.Point(204, 82);
            this.chartPanel.Name = "chartPanel";
            this.chartPanel.Size = new System.Drawing.Size(1258, 767);
            this.chartPanel.TabIndex = 7;
            // 
            // chartTableLayout
            // 
            this.chartTableLayout.ColumnCount = 1;
            this.chartTableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.chartTableLayout.Controls.Add(this.mainToolStrip, 0, 0);
            this.chartTableLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartTableLayout.Location = new System.Drawing.Point(0, 0);
            this.chartTableLayout.Name = "chartTableLayout";
            this.chartTableLayout.RowCount = 2;
            this.chartTableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.chartTableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.chartTableLayout.Size = new System.Drawing.Size(1258, 767);
            this.chartTableLayout.TabIndex = 0;
            // 
            // mainToolStrip
            // 
            this.mainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mainToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.mainToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileToolStripMenuItem,
            this.CursorsMenuItem,
            this.toolStripSeparator18,
            this.OptionsMenu,
            this.ZoomOutToolStripMenuItem,
            this.pz});
            this.mainToolStrip.Location = new System.Drawing.Point(0, 0);
            this.mainToolStrip.Name = "mainToolStrip";
            this.mainToolStrip.Padding = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mainToolStrip.Size = new System.Drawing.Size(1258, 34);
            this.mainToolStrip.TabIndex = 10;
            // 
            // FileToolStripMenuItem
            // 
            this.FileToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.FileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.OpenMenu_Quick,
            this.OpenMenu_Quick_Select_Channels,
            this.OpenMenu,
            this.toolStripSeparator2,
            this.OpenFileForComparisonMenu_Quick,
            this.OpenFileForComparisonMenu_Quick_Select_Channels,
            this.OpenFileForComparisonMenu,
            this.OffsetMenuGroup,
            this.CloseComparisonFileMenu,
            this.toolStripSeparator1,
            this.PrintToolStripMenuItem,
            this.ExportToolStripMenuItem,
            this.toolStripSeparator3,
            this.ExitToolStripMenuItem});
            this.FileToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("FileToolStripMenuItem.Image")));
            this.FileToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.FileToolStripMenuItem.Name = "FileToolStripMenuItem";
            this.FileToolStripMenuItem.Size = new System.Drawing.Size(56, 29);
            this.FileToolStripMenuItem.Text = "File";
            // 
            // OpenMenu_Quick
            // 
            this.OpenMenu_Quick.Name = "OpenMenu_Quick";
            this.OpenMenu_Quick.Size = new System.Drawing.Size(465, 34);
            this.OpenMenu_Quick.Text = "Open - q";
            this.OpenMenu_Quick.Visible = false;
            // 
            // OpenMenu_Quick_Select_Channels
            // 
            this.OpenMenu_Quick_Select_Channels.Name = "OpenMenu_Quick_Select_Channels";
            this.OpenMenu_Quick_Select_Channels.Size = new System.Drawing.Size(465, 34);
            this.OpenMenu_Quick_Select_Channels.Text = "Open - q - select - channels";
            this.OpenMenu_Quick_Select_Channels.Visible = false;
            // 
            // OpenMenu
            // 
            this.OpenMenu.Name = "OpenMenu";
            this.OpenMenu.Size = new System.Drawing.Size(465, 34);
            this.OpenMenu.Text = "Open";
            this.OpenMenu.Visible = false;
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(462, 6);
            this.toolStripSeparator2.Visible = false;
            // 
            // OpenFileForComparisonMenu_Quick
            // 
            this.OpenFileForComparisonMenu_Quick.Enabled = false;
            this.OpenFileForComparisonMenu_Quick.Name = "OpenFileForComparisonMenu_Quick";
            this.OpenFileForComparisonMenu_Quick.Size = new System.Drawing.Size(465, 34);
            this.OpenFileForComparisonMenu_Quick.Text = "Open For Comparison - q";
            this.OpenFileForComparisonMenu_Quick.Visible = false;
            // 
            // OpenFileForComparisonMenu_Quick_Select_Channels
            // 
            this.OpenFileForComparisonMenu_Quick_Select_Channels.Name = "OpenFileForComparisonMenu_Quick_Select_Channels";
            this.OpenFileForComparisonMenu_Quick_Select_Channels.Size = new System.Drawing.Size(465, 34);
            this.OpenFileForComparisonMenu_Quick_Select_Channels.Text = "Open For Comparison - q - select - channels";
            this.OpenFileForComparisonMenu_Quick_Select_Channels.Visible = false;
            // 
            // OpenFileForComparisonMenu
            // 
            this.OpenFileForComparisonMenu.Enabled = false;
            this.OpenFileForComparisonMenu.Name = "OpenFileForComparisonMenu";
            this.OpenFileForComparisonMenu.Size = new System.Drawing.Size(465, 34);
            this.OpenFileForComparisonMenu.Text = "Open For Comparison";
            this.OpenFileForComparisonMenu.Visible = false;
            // 
            // OffsetMenuGroup
            // 
            this.OffsetMenuGroup.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.offsetValueToolStripMenuItem,
            this.offsetBetween2XValuesToolStripMenuItem});
            this.OffsetMenuGroup.Enabled = false;
            this.OffsetMenuGroup.Name = "OffsetMenuGroup";
            this.OffsetMenuGroup.Size = new System.Drawing.Size(465, 34);
            this.OffsetMenuGroup.Text = "offset";
            this.OffsetMenuGroup.Visible = false;
            // 
            // offsetValueToolStripMenuItem
            // 
            this.offsetValueToolStripMenuItem.Name = "offsetValueToolStripMenuItem";
            this.offsetValueToolStripMenuItem.Size = new System.Drawing.Size(300, 34);
            this.offsetValueToolStripMenuItem.Text = "OffsetValue";
            // 
            // offsetBetween2XValuesToolStripMenuItem
            // 
            this.offsetBetween2XValuesToolStripMenuItem.Enabled = false;
            this.offsetBetween2XValuesToolStripMenuItem.Name = "offsetBetween2XValuesToolStripMenuItem";
            this.offsetBetween2XValuesToolStripMenuItem.Size = new System.Drawing.Size(300, 34);
            this.offsetBetween2XValuesToolStripMenuItem.Text = "OffsetBetween2XValues";
            // 
            // CloseComparisonFileMenu
            // 
            this.CloseComparisonFileMenu.Enabled = false;
            this.CloseComparisonFileMenu.Name = "CloseComparisonFileMenu";
            this.CloseComparisonFileMenu.Size = new System.Drawing.Size(465, 34);
            this.CloseComparisonFileMenu.Text = "Close Comparison File";
            this.CloseComparisonFileMenu.Visible = false;
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(462, 6);
            this.toolStripSeparator1.Visible = false;
            // 
            // PrintToolStripMenuItem
            // 
            this.PrintToolStripMenuItem.Enabled = false;
            this.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem";
            this.PrintToolStripMenuItem.Size = new System.Drawing.Size(465, 34);
            this.PrintToolStripMenuItem.Text = "Print";
            this.PrintToolStripMenuItem.Click += new System.EventHandler(this.OnPrintMenuClick);
            // 
            // ExportToolStripMenuItem
            // 
            this.ExportToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem,
            this.ExportImage,
            this.ExportToCsvFileToolStripMenuItem,
            this.ExportToEBLfileToolStripMenuItem,
            this.ExportToMDFFileToolStripMenuItem,
            this.ExportTo2DFormatToolStripMenuItem});
            this.ExportToolStripMenuItem.Enabled = false;
            this.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem";
            this.ExportToolStripMenuItem.Size = new System.Drawing.Size(465, 34);
            this.ExportToolStripMenuItem.Text = "Export";
            // 
            // ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem
            // 
            this.ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Name = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            this.ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Size = new System.Drawing.Size(610, 34);
            this.ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Text = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            this.ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Visible = false;
            // 
            // ExportImage
            // 
            this.ExportImage.Name = "ExportImage";
            this.ExportImage.Size = new System.Drawing.Size(610, 34);
            this.ExportImage.Text = "Image";
            this.ExportImage.Click += new System.EventHandler(this.OnExportImageClick);
            // 
            // ExportToCsvFileToolStripMenuItem
            // 
            this.ExportToCsvFileToolStripMenuItem.Name = "ExportToCsvFileToolStripMenuItem";
            this.ExportToCsvFileToolStripMenuItem.Size = new System.Drawing.Size(610, 34);
            this.ExportToCsvFileToolStripMenuItem.Text = "ExportToCsvFileToolStripMenuItem";
            this.ExportToCsvFileToolStripMenuItem.Click += new System.EventHandler(this.OnExportCsvClick);
            // 
            // ExportToEBLfileToolStripMenuItem
            // 
            this.ExportToEBLfileToolStripMenuItem.Name = "ExportToEBLfileToolStripMenuItem";
            this.ExportToEBLfileToolStripMenuItem.Size = new System.Drawing.Size(610, 34);
            this.ExportToEBLfileToolStripMenuItem.Text = "ExportToEBLfileToolStripMenuItem";
            this.ExportToEBLfileToolStripMenuItem.Visible = false;
            // 
            // ExportToMDFFileToolStripMenuItem
            // 
            this.ExportToMDFFileToolStripMenuItem.Name = "ExportToMDFFileToolStripMenuItem";
            this.ExportToMDFFileToolStripMenuItem.Size = new System.Drawing.Size(610, 34);
            this.ExportToMDFFileToolStripMenuItem.Text = "ExportToMDFFileToolStripMenuItem";
            this.ExportToMDFFileToolStripMenuItem.Click += new System.EventHandler(this.OnExportMdfClick);
            // 
            // ExportTo2DFormatToolStripMenuItem
            // 
            this.ExportTo2DFormatToolStripMenuItem.Name = "ExportTo2DFormatToolStripMenuItem";
            this.ExportTo2DFormatToolStripMenuItem.Size = new System.Drawing.Size(610, 34);
            this.ExportTo2DFormatToolStripMenuItem.Text = "ExportTo2DFormatToolStripMenuItem";
            this.ExportTo2DFormatToolStripMenuItem.Visible = false;
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(462, 6);
            this.toolStripSeparator3.Visible = false;
            // 
            // ExitToolStripMenuItem
            // 
            this.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem";
            this.ExitToolStripMenuItem.Size = new System.Drawing.Size(465, 34);
            this.ExitToolStripMenuItem.Text = "Exit";
            this.ExitToolStripMenuItem.Visible = false;
            // 
            // CursorsMenuItem
            // 
            this.CursorsMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.CursorsMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cursor1ToolStripMenuItem,
            this.cursor2ToolStripMenuItem,
            this.CursorWidthMenu});
            this.CursorsMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.CursorsMenuItem.Name = "CursorsMenuItem";
            this.CursorsMenuItem.Size = new System.Drawing.Size(87, 29);
            this.CursorsMenuItem.Text = "cursors";
            // 
            // cursor1ToolStripMenuItem
            // 
            this.cursor1ToolStripMenuItem.Checked = true;
            this.cursor1ToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cursor1ToolStripMenuItem.Name = "cursor1ToolStripMenuItem";
            this.cursor1ToolStripMenuItem.Size = new System.Drawing.Size(212, 34);
            this.cursor1ToolStripMenuItem.Text = "1";
            this.cursor1ToolStripMenuItem.Click += new System.EventHandler(this.OnSingleCursorClicked);
            // 
            // cursor2ToolStripMenuItem
            // 
            this.cursor2ToolStripMenuItem.Name = "cursor2ToolStripMenuItem";
            this.cursor2ToolStripMenuItem.Size = new System.Drawing.Size(212, 34);
            this.cursor2ToolStripMenuItem.Text = "2";
            this.cursor2ToolStripMenuItem.Click += new System.EventHandler(this.OnTwoCursorsMenuClick);
            // 
            // CursorWidthMenu
            // 
            this.CursorWidthMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.CursorWidth1,
            this.CursorWidth3,
            this.CursorWidth5});
            this.CursorWidthMenu.Name = "CursorWidthMenu";
            this.CursorWidthMenu.Size = new System.Drawing.Size(212, 34);
            this.CursorWidthMenu.Text = "cursor width";
            // 
            // CursorWidth1
            // 
            this.CursorWidth1.Name = "CursorWidth1";
            this.CursorWidth1.Size = new System.Drawing.Size(124, 34);
            this.CursorWidth1.Text = "1";
            this.CursorWidth1.Click += new System.EventHandler(this.OnCursorWidthOneClicked);
            // 
            // CursorWidth3
            // 
            this.CursorWidth3.Name = "CursorWidth3";
            this.CursorWidth3.Size = new System.Drawing.Size(124, 34);
            this.CursorWidth3.Text = "3";
            this.CursorWidth3.Click += new System.EventHandler(this.OnCursorWidthThreeClicked);
            // 
            // CursorWidth5
            // 
            this.CursorWidth5.Name = "CursorWidth5";
            this.CursorWidth5.Size = new System.Drawing.Size(124, 34);
            this.CursorWidth5.Text = "5";
            this.CursorWidth5.Click += new System.EventHandler(this.OnCursorWidthFiveClicked);
            // 
            // toolStripSeparator18
            // 
            this.toolStripSeparator18.Name = "toolStripSeparator18";
            this.toolStripSeparator18.Size = new System.Drawing.Size(6, 34);
            // 
            // OptionsMenu
            // 
            this.OptionsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.OptionsMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.TTHelpMenu,
            this.toolStripSeparator6,
            this.YValuesAreInterpolated,
            this.ValuesOnChartBackgroundMenu,
            this.ValuesOnBalloonMenu,
            this.toolStripSeparator8,
            this.AutoSplitPositionMenu,
            this.toolStripSeparator9,
            this.ApplySavedChannelPropertiesMenu,
            this.ClearHistoryMenu,
            this.toolStripSeparator10,
            this.LayoutListManagementMenu,
            this.toolStripSeparator14,
            this.SegmentCountToolStripMenuItem,
            this.toolStripSeparator11,
            this.BackgroundColorMenu,
            this.toolStripSeparator16,
            this.AxesGridManagementMenu,
            this.toolStripSeparator12,
            this.eventToolStripMenuItem,
            this.toolStripSeparator15,
            this.BandsVisibility,
            this.toolStripSeparator13,
            this.UserInteractionWhileOpeningFilesMenuItem,
            this.toolStripSeparator17,
            this.dateAxisToolStripMenuItem});
            this.OptionsMenu.Image = global::EvteLio.Properties.Resources.gear_22;
            this.OptionsMenu.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.OptionsMenu.ImageTransparentColor = System.Drawing.Color.White;
            this.OptionsMenu.Name = "OptionsMenu";
            this.OptionsMenu.Size = new System.Drawing.Size(40, 29);
            this.OptionsMenu.Text = "options";
            // 
            // TTHelpMenu
            // 
            this.TTHelpMenu.Checked = true;
            this.TTHelpMenu.CheckOnClick = true;
            this.TTHelpMenu.CheckState = System.Windows.Forms.CheckState.Checked;
            this.TTHelpMenu.Name = "TTHelpMenu";
            this.TTHelpMenu.Size = new System.Drawing.Size(389, 34);
            this.TTHelpMenu.Text = "TThelp";
            this.TTHelpMenu.Click += new System.EventHandler(this.OnToggleChartToolTip);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(386, 6);
            // 
            // YValuesAreInterpolated
            // 
            this.YValuesAreInterpolated.CheckOnClick = true;
            this.YValuesAreInterpolated.Name = "YValuesAreInterpolated";
            this.YValuesAreInterpolated.Size = new System.Drawing.Size(389, 34);
            this.YValuesAreInterpolated.Text = "YValuesAreInterpolated";
            this.YValuesAreInterpolated.Click += new System.EventHandler(this.OnToggleYValuesInterpolated);
            // 
            // ValuesOnChartBackgroundMenu
            // 
            this.ValuesOnChartBackgroundMenu.CheckOnClick = true;
            this.ValuesOnChartBackgroundMenu.Name = "ValuesOnChartBackgroundMenu";
            this.ValuesOnChartBackgroundMenu.Size = new System.Drawing.Size(389, 34);
            this.ValuesOnChartBackgroundMenu.Text = "ValuesOnChartBackground";
            this.ValuesOnChartBackgroundMenu.Click += new System.EventHandler(this.OnToggleCurrentValuesOnChart);
            // 
            // ValuesOnBalloonMenu
            // 
            this.ValuesOnBalloonMenu.CheckOnClick = true;
            this.ValuesOnBalloonMenu.Name = "ValuesOnBalloonMenu";
            this.ValuesOnBalloonMenu.Size = new System.Drawing.Size(389, 34);
            this.ValuesOnBalloonMenu.Text = "ValuesOnBalloon";
            this.ValuesOnBalloonMenu.Click += new System.EventHandler(this.ValuesOnBalloonMenu_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(386, 6);
            // 
            // AutoSplitPositionMenu
            // 
            this.AutoSplitPositionMenu.CheckOnClick = true;
            this.AutoSplitPositionMenu.Name = "AutoSplitPositionMenu";
            this.AutoSplitPositionMenu.Size = new System.Drawing.Size(389, 34);
            this.AutoSplitPositionMenu.Text = "AutoSplitPosition";
            this.AutoSplitPositionMenu.Click += new System.EventHandler(this.OnToggleAutoSplitPosition);
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            this.toolStripSeparator9.Size = new System.Drawing.Size(386, 6);
            // 
            // ApplySavedChannelPropertiesMenu
            // 
            this.ApplySavedChannelPropertiesMenu.CheckOnClick = true;
            this.ApplySavedChannelPropertiesMenu.Name = "ApplySavedChannelPropertiesMenu";
            this.ApplySavedChannelPropertiesMenu.Size = new System.Drawing.Size(389, 34);
            this.ApplySavedChannelPropertiesMenu.Text = "ApplySavedProperties";
            this.ApplySavedChannelPropertiesMenu.Click += new System.EventHandler(this.OnToggleApplySavedChannelProperties);
            // 
            // ClearHistoryMenu
            // 
            this.ClearHistoryMenu.Name = "ClearHistoryMenu";
            this.ClearHistoryMenu.Size = new System.Drawing.Size(389, 34);
            this.ClearHistoryMenu.Text = "ClearHistory";
            this.ClearHistoryMenu.Click += new System.EventHandler(this.OnClearHistoryClicked);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(386, 6);
            this.toolStripSeparator10.Visible = false;
            // 
            // LayoutListManagementMenu
            // 
            this.LayoutListManagementMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileBasedLayoutListMenu,
            this.CommonLayoutListMenu});
            this.LayoutListManagementMenu.Name = "LayoutListManagementMenu";
            this.LayoutListManagementMenu.Size = new System.Drawing.Size(389, 34);
            this.LayoutListManagementMenu.Text = "Layout List Management";
            this.LayoutListManagementMenu.Visible = false;
            // 
            // FileBasedLayoutListMenu
            // 
            this.FileBasedLayoutListMenu.Checked = true;
            this.FileBasedLayoutListMenu.CheckState = System.Windows.Forms.CheckState.Checked;
            this.FileBasedLayoutListMenu.Name = "FileBasedLayoutListMenu";
            this.FileBasedLayoutListMenu.Size = new System.Drawing.Size(281, 34);
            this.FileBasedLayoutListMenu.Text = "File Based Layout List";
            this.FileBasedLayoutListMenu.Click += new System.EventHandler(this.OnIgnoredEvent);
            // 
            // CommonLayoutListMenu
            // 
            this.CommonLayoutListMenu.Name = "CommonLayoutListMenu";
            this.CommonLayoutListMenu.Size = new System.Drawing.Size(281, 34);
            this.CommonLayoutListMenu.Text = "Common Layout List";
            this.CommonLayoutListMenu.Click += new System.EventHandler(this.OnCommonLayoutClicked);
            // 
            // toolStripSeparator14
            // 
            this.toolStripSeparator14.Name = "toolStripSeparator14";
            this.toolStripSeparator14.Size = new System.Drawing.Size(386, 6);
            this.toolStripSeparator14.Visible = false;
            // 
            // SegmentCountToolStripMenuItem
            // 
            this.SegmentCountToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.SegmentCountCombo});
            this.SegmentCountToolStripMenuItem.Name = "SegmentCountToolStripMenuItem";
            this.SegmentCountToolStripMenuItem.Size = new System.Drawing.Size(389, 34);
            this.SegmentCountToolStripMenuItem.Text = "Segment count";
            this.SegmentCountToolStripMenuItem.Visible = false;
            // 
            // SegmentCountCombo
            // 
            this.SegmentCountCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.SegmentCountCombo.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.SegmentCountCombo.Name = "SegmentCountCombo";
            this.SegmentCountCombo.Size = new System.Drawing.Size(121, 33);
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new System.Drawing.Size(386, 6);
            // 
            // BackgroundColorMenu
            // 
            this.BackgroundColorMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.BlackBackgroundMenu,
            this.WhiteBackgroundMenu});
            this.BackgroundColorMenu.Name = "BackgroundColorMenu";
            this.BackgroundColorMenu.Size = new System.Drawing.Size(389, 34);
            this.BackgroundColorMenu.Text = "Background";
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
            // AxesGridManagementMenu
            // 
            this.AxesGridManagementMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.showXAxisGridLinesMenu,
            this.showYAxesGridLinesMenu,
            this.axesGridLinesColorMenu});
            this.AxesGridManagementMenu.Name = "AxesGridManagementMenu";
            this.AxesGridManagementMenu.Size = new System.Drawing.Size(389, 34);
            this.AxesGridManagementMenu.Text = "Axes grid";
            // 
            // showXAxisGridLinesMenu
            // 
            this.showXAxisGridLinesMenu.Checked = true;
            this.showXAxisGridLinesMenu.CheckOnClick = true;
            this.showXAxisGridLinesMenu.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showXAxisGridLinesMenu.Name = "showXAxisGridLinesMenu";
            this.showXAxisGridLinesMenu.Size = new System.Drawing.Size(276, 34);
            this.showXAxisGridLinesMenu.Text = "ShowXAxisGridLines";
            this.showXAxisGridLinesMenu.Click += new System.EventHandler(this.OnToggleXAxisGridLines);
            // 
            // showYAxesGridLinesMenu
            // 
            this.showYAxesGridLinesMenu.Checked = true;
            this.showYAxesGridLinesMenu.CheckOnClick = true;
            this.showYAxesGridLinesMenu.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showYAxesGridLinesMenu.Name = "showYAxesGridLinesMenu";
            this.showYAxesGridLinesMenu.Size = new System.Drawing.Size(276, 34);
            this.showYAxesGridLinesMenu.Text = "ShowYAxesGridLines";
            this.showYAxesGridLinesMenu.Click += new System.EventHandler(this.OnToggleYAxesGridLines);
            // 
            // axesGridLinesColorMenu
            // 
            this.axesGridLinesColorMenu.Name = "axesGridLinesColorMenu";
            this.axesGridLinesColorMenu.Size = new System.Drawing.Size(276, 34);
            this.axesGridLinesColorMenu.Text = "AxesGridLinesColor";
            this.axesGridLinesColorMenu.Click += new System.EventHandler(this.OnAxisGridLineColorClicked);
            // 
            // toolStripSeparator12
            // 
            this.toolStripSeparator12.Name = "toolStripSeparator12";
            this.toolStripSeparator12.Size = new System.Drawing.Size(386, 6);
            this.toolStripSeparator12.Visible = false;
            // 
            // eventToolStripMenuItem
            // 
            this.eventToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.eventLineWidth,
            this.eventLinePattern,
            this.eventLineColor,
            this.toolStripSeparator7,
            this.showEventOffset,
            this.showEventIndex});
            this.eventToolStripMenuItem.Name = "eventToolStripMenuItem";
            this.eventToolStripMenuItem.Size = new System.Drawing.Size(389, 34);
            this.eventToolStripMenuItem.Text = "Event";
            this.eventToolStripMenuItem.Visible = false;
            // 
            // eventLineWidth
            // 
            this.eventLineWidth.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.EventWidth1,
            this.EventWidth3,
            this.EventWidth5});
            this.eventLineWidth.Name = "eventLineWidth";
            this.eventLineWidth.Size = new System.Drawing.Size(209, 34);
            this.eventLineWidth.Text = "Line width";
            // 
            // EventWidth1
            // 
            this.EventWidth1.CheckOnClick = true;
            this.EventWidth1.Name = "EventWidth1";
            this.EventWidth1.Size = new System.Drawing.Size(124, 34);
            this.EventWidth1.Text = "1";
            // 
            // EventWidth3
            // 
            this.EventWidth3.CheckOnClick = true;
            this.EventWidth3.Name = "EventWidth3";
            this.EventWidth3.Size = new System.Drawing.Size(124, 34);
            this.EventWidth3.Text = "3";
            // 
            // EventWidth5
            // 
            this.EventWidth5.CheckOnClick = true;
            this.EventWidth5.Name = "EventWidth5";
            this.EventWidth5.Size = new System.Drawing.Size(124, 34);
            this.EventWidth5.Text = "5";
            // 
            // eventLinePattern
            // 
            this.eventLinePattern.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.eventSolidLine,
            this.eventDashLine,
            this.eventDashDotLine,
            this.eventDotLine,
            this.eventSmallDotLine});
            this.eventLinePattern.Name = "eventLinePattern";
            this.eventLinePattern.Size = new System.Drawing.Size(209, 34);
            this.eventLinePattern.Text = "Line Type";
            // 
            // eventSolidLine
            // 
            this.eventSolidLine.CheckOnClick = true;
            this.eventSolidLine.Name = "eventSolidLine";
            this.eventSolidLine.Size = new System.Drawing.Size(222, 34);
            this.eventSolidLine.Text = "Solid line";
            // 
            // eventDashLine
            // 
            this.eventDashLine.CheckOnClick = true;
            this.eventDashLine.Name = "eventDashLine";
            this.eventDashLine.Size = new System.Drawing.Size(222, 34);
            this.eventDashLine.Text = "Dash line";
            // 
            // eventDashDotLine
            // 
            this.eventDashDotLine.CheckOnClick = true;
            this.eventDashDotLine.Name = "eventDashDotLine";
            this.eventDashDotLine.Size = new System.Drawing.Size(222, 34);
            this.eventDashDotLine.Text = "Dash-dot line";
            // 
            // eventDotLine
            // 
            this.eventDotLine.CheckOnClick = true;
            this.eventDotLine.Name = "eventDotLine";
            this.eventDotLine.Size = new System.Drawing.Size(222, 34);
            this.eventDotLine.Text = "Dot line";
            // 
            // eventSmallDotLine
            // 
            this.eventSmallDotLine.CheckOnClick = true;
            this.eventSmallDotLine.Name = "eventSmallDotLine";
            this.eventSmallDotLine.Size = new System.Drawing.Size(222, 34);
            this.eventSmallDotLine.Text = "Small dot line";
            // 
            // eventLineColor
            // 
            this.eventLineColor.Name = "eventLineColor";
            this.eventLineColor.Size = new System.Drawing.Size(209, 34);
            this.eventLineColor.Text = "Line color";
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new System.Drawing.Size(206, 6);
            // 
            // showEventOffset
            // 
            this.showEventOffset.Checked = true;
            this.showEventOffset.CheckOnClick = true;
            this.showEventOffset.CheckState = System.Windows.Forms.CheckState.Checked;
            this.showEventOffset.Name = "showEventOffset";
            this.showEventOffset.Size = new System.Drawing.Size(209, 34);
            this.showEventOffset.Text = "Show offset";
            // 
            // showEventIndex
            // 
            this.showEventIndex.CheckOnClick = true;
            this.showEventIndex.Name = "showEventIndex";
            this.showEventIndex.Size = new System.Drawing.Size(209, 34);
            this.showEventIndex.Text = "Show index";
            // 
            // toolStripSeparator15
            // 
            this.toolStripSeparator15.Name = "toolStripSeparator15";
            this.toolStripSeparator15.Size = new System.Drawing.Size(386, 6);
            this.toolStripSeparator15.Visible = false;
            // 
            // BandsVisibility
            // 
            this.BandsVisibility.Name = "BandsVisibility";
            this.BandsVisibility.Size = new System.Drawing.Size(389, 34);
            this.BandsVisibility.Text = "b";
            this.BandsVisibility.Visible = false;
            // 
            // toolStripSeparator13
            // 
            this.toolStripSeparator13.Name = "toolStripSeparator13";
            this.toolStripSeparator13.Size = new System.Drawing.Size(386, 6);
            this.toolStripSeparator13.Visible = false;
            // 
            // UserInteractionWhileOpeningFilesMenuItem
            // 
            this.UserInteractionWhileOpeningFilesMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.AutomaticallyDeleteDuplicateChannelsMenuItem,
            this.AskTheUserWhetherToShowDuplicateChannelsMenuItem});
            this.UserInteractionWhileOpeningFilesMenuItem.Name = "UserInteractionWhileOpeningFilesMenuItem";
            this.UserInteractionWhileOpeningFilesMenuItem.Size = new System.Drawing.Size(389, 34);
            this.UserInteractionWhileOpeningFilesMenuItem.Text = "User interaction while opening files";
            this.UserInteractionWhileOpeningFilesMenuItem.Visible = false;
            // 
            // AutomaticallyDeleteDuplicateChannelsMenuItem
            // 
            this.AutomaticallyDeleteDuplicateChannelsMenuItem.Name = "AutomaticallyDeleteDuplicateChannelsMenuItem";
            this.AutomaticallyDeleteDuplicateChannelsMenuItem.Size = new System.Drawing.Size(564, 34);
            this.AutomaticallyDeleteDuplicateChannelsMenuItem.Text = "Automatically delete duplicate channels";
            // 
            // AskTheUserWhetherToShowDuplicateChannelsMenuItem
            // 
            this.AskTheUserWhetherToShowDuplicateChannelsMenuItem.Name = "AskTheUserWhetherToShowDuplicateChannelsMenuItem";
            this.AskTheUserWhetherToShowDuplicateChannelsMenuItem.Size = new System.Drawing.Size(564, 34);
            this.AskTheUserWhetherToShowDuplicateChannelsMenuItem.Text = "Ask the user whether ECT has to show duplicate channles";
            // 
            // toolStripSeparator17
            // 
            this.toolStripSeparator17.Name = "toolStripSeparator17";
            this.toolStripSeparator17.Size = new System.Drawing.Size(386, 6);
            this.toolStripSeparator17.Visible = false;
            // 
            // dateAxisToolStripMenuItem
            // 
            this.dateAxisToolStripMenuItem.CheckOnClick = true;
            this.dateAxisToolStripMenuItem.Name = "dateAxisToolStripMenuItem";
            this.dateAxisToolStripMenuItem.Size = new System.Drawing.Size(389, 34);
            this.dateAxisToolStripMenuItem.Text = "Date axis";
            this.dateAxisToolStripMenuItem.Visible = false;
            // 
            // ZoomOutToolStripMenuItem
            // 
            this.ZoomOutToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.ZoomOutToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.ZoomOutToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("ZoomOutToolStripMenuItem.Image")));
            this.ZoomOutToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ZoomOutToolStripMenuItem.Name = "ZoomOutToolStripMenuItem";
            this.ZoomOutToolStripMenuItem.Size = new System.Drawing.Size(35, 29);
            this.ZoomOutToolStripMenuItem.Text = "zo";
            this.ZoomOutToolStripMenuItem.Click += new System.EventHandler(this.OnFullViewClicked);
            // 
            // pz
            // 
            this.pz.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.pz.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.pz.Image = ((System.Drawing.Image)(resources.GetObject("pz.Image")));
            this.pz.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.pz.Name = "pz";
            this.pz.Size = new System.Drawing.Size(35, 29);
            this.pz.Text = "pz";
            this.pz.Click += new System.EventHandler(this.OnPreviousZoomClicked);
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
            this.refreshTimer.Tick += new System.EventHandler(this.refreshTimer_Tick);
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
            this.Controls.Add(this.gridAndChartExpandableSplitter);
            this.Controls.Add(this.gridPanel);
            this.Controls.Add(this.activationBar);
            this.Controls.Add(this.mainSettingsBar);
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
            ((System.ComponentModel.ISupportInitialize)(this.mainSettingsBar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.activationBar)).EndInit();
            this.gridPanel.ResumeLayout(false);
            this.ChannelList_History_Splitter.Panel1.ResumeLayout(false);
            this.ChannelList_History_Splitter.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ChannelList_History_Splitter)).EndInit();
            this.ChannelList_History_Splitter.ResumeLayout(false);
            this.historyLayout.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.HistoryBar)).EndInit();
            this.chartPanel.ResumeLayout(false);
            this.chartTableLayout.ResumeLayout(false);
            this.chartTableLayout.PerformLayout();
            this.mainToolStrip.ResumeLayout(false);
            this.mainToolStrip.PerformLayout();
            this.ResumeLayout(false);

        }

    }
}
