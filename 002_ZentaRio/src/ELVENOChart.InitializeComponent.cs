using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using AlsaVo;
using System.Drawing;
using System.Xml.Serialization;
using ElneTix;
using System.Threading;
using DevComponents.DotNetBar.SuperGrid;
namespace ZentaRio
{
    /// <summary>
    /// Chart control 
    /// </summary>
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// Builds the controls with layout suspended until the end; updateTimer starts enabled, so
        /// ticks begin right after construction.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ELVENOChart));
            System.Windows.Forms.DataGridViewCellStyle columnHeadersCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle defaultCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle rowHeadersCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle fileCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle displayNameCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle channelNameCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle visibleCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle axisVisibleCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle minimumCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle minimumValueCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle value1CellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle minimumBetweenCursorsCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle differenceCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle averageBetweenCursorsCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle maximumBetweenCursorsCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle value2CellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle maximumValueCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle maximumCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle unitCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle formulaCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle samplingRateCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle deviceNameCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle idSymbolCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            this.mainLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.detailsToolStrip = new System.Windows.Forms.ToolStrip();
            this.OpenButton = new System.Windows.Forms.ToolStripButton();
            this.SaveButton = new System.Windows.Forms.ToolStripButton();
            this.ExportButton = new System.Windows.Forms.ToolStripButton();
            this.FirstSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ChannelCompactButton = new System.Windows.Forms.ToolStripButton();
            this.DetailsCompactButton = new System.Windows.Forms.ToolStripButton();
            this.SecondSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ThirdSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ToggleChannelsButton = new System.Windows.Forms.ToolStripButton();
            this.HelpButton = new System.Windows.Forms.ToolStripButton();
            this.deviceInfoButton = new System.Windows.Forms.ToolStripButton();
            this.zoomButton = new System.Windows.Forms.ToolStripButton();
            this.channelGroupBox = new System.Windows.Forms.GroupBox();
            this.layoutTablePanel = new System.Windows.Forms.TableLayoutPanel();
            this.ChannelLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.SearchTextBox = new System.Windows.Forms.TextBox();
            this.footerToolStrip = new System.Windows.Forms.ToolStrip();
            this.searchIconButton = new System.Windows.Forms.ToolStripButton();
            this.layoutToolStrip = new System.Windows.Forms.ToolStrip();
            this.ToggleDetailsButton = new System.Windows.Forms.ToolStripButton();
            this.importTemplateButton = new System.Windows.Forms.ToolStripButton();
            this.layoutSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.detailsButton = new System.Windows.Forms.ToolStripButton();
            this.layoutSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.FileSelectorComboBox = new System.Windows.Forms.ToolStripComboBox();
            this.detailsPanel = new DevComponents.DotNetBar.PanelEx();
            this.seriesDataGrid = new DevComponents.DotNetBar.Controls.DataGridViewX();
            this.fileColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.visibleColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.unitColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.channelNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.actionColumn = new System.Windows.Forms.DataGridViewButtonColumn();
            this.selectedColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.enabledColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.minColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.maxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.scaleColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.offsetColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sideColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.indexColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.descriptionColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.startColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.maximumValueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.durationColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.valueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.unitComboColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.thicknessColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.styleComboColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.commentColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.formulaColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.sourceColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.deviceNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stateColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.rankColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.commonPropertiesSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            this.channelProperties = new ZentaRio.ChannelPropertiesControl2();
            this.headerLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.InfoLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.SecondCursorLabel = new System.Windows.Forms.Label();
            this.EndLabel = new System.Windows.Forms.Label();
            this.firstCursorLabel = new System.Windows.Forms.Label();
            this.SplitOrientationButton = new System.Windows.Forms.Button();
            this.chartSplitContainer = new System.Windows.Forms.SplitContainer();
            this.updateTimer = new System.Windows.Forms.Timer(this.components);
            this.helpTooltip = new DevComponents.DotNetBar.SuperTooltip();
            this.channelContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.channelGridPanel = new DevComponents.DotNetBar.PanelEx();
            this.ChannelSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            this.mainLayoutPanel.SuspendLayout();
            this.detailsToolStrip.SuspendLayout();
            this.channelGroupBox.SuspendLayout();
            this.layoutTablePanel.SuspendLayout();
            this.ChannelLayoutPanel.SuspendLayout();
            this.footerToolStrip.SuspendLayout();
            this.layoutToolStrip.SuspendLayout();
            this.detailsPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.seriesDataGrid)).BeginInit();
            this.headerLayoutPanel.SuspendLayout();
            this.InfoLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chartSplitContainer)).BeginInit();
            this.chartSplitContainer.SuspendLayout();
            this.channelGridPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // ChannelListLayout
            // 
            this.mainLayoutPanel.ColumnCount = 1;
            this.mainLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayoutPanel.Controls.Add(this.detailsToolStrip, 0, 0);
            this.mainLayoutPanel.Controls.Add(this.channelGroupBox, 0, 1);
            this.mainLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mainLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.mainLayoutPanel.Name = "ChannelListLayout";
            this.mainLayoutPanel.RowCount = 2;
            this.mainLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
            this.mainLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.mainLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.mainLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.mainLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.mainLayoutPanel.Size = new System.Drawing.Size(450, 852);
            this.mainLayoutPanel.TabIndex = 1;
            // 
            // fileToolStrip
            // 
            this.detailsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.detailsToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.detailsToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.OpenButton,
            this.SaveButton,
            this.ExportButton,
            this.FirstSeparator,
            this.ChannelCompactButton,
            this.DetailsCompactButton,
            this.SecondSeparator,
            this.ThirdSeparator,
            this.ToggleChannelsButton,
            this.HelpButton,
            this.deviceInfoButton,
            this.zoomButton});
            this.detailsToolStrip.Location = new System.Drawing.Point(0, 0);
            this.detailsToolStrip.Name = "fileToolStrip";
            this.detailsToolStrip.Padding = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.detailsToolStrip.Size = new System.Drawing.Size(450, 31);
            this.detailsToolStrip.TabIndex = 5;
            // 
            // HideAll
            // 
            this.OpenButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.OpenButton.Image = ((System.Drawing.Image)(resources.GetObject("HideAll.Image")));
            this.OpenButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.OpenButton.Name = "HideAll";
            this.OpenButton.Size = new System.Drawing.Size(51, 28);
            this.OpenButton.Text = "Hide all";
            this.OpenButton.Visible = false;
            this.OpenButton.Click += new System.EventHandler(this.OnPlaceholderEventA);
            // 
            // ShowAll
            // 
            this.SaveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.SaveButton.Image = ((System.Drawing.Image)(resources.GetObject("ShowAll.Image")));
            this.SaveButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.SaveButton.Name = "ShowAll";
            this.SaveButton.Size = new System.Drawing.Size(55, 28);
            this.SaveButton.Text = "Show all";
            this.SaveButton.Visible = false;
            this.SaveButton.Click += new System.EventHandler(this.OnPlaceholderEventB);
            // 
            // manage
            // 
            this.ExportButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.ExportButton.Image = ((System.Drawing.Image)(resources.GetObject("manage.Image")));
            this.ExportButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ExportButton.Name = "manage";
            this.ExportButton.Size = new System.Drawing.Size(54, 28);
            this.ExportButton.Text = "Manage";
            this.ExportButton.Visible = false;
            // 
            // ToolStripSeparator3
            // 
            this.FirstSeparator.Name = "ToolStripSeparator3";
            this.FirstSeparator.Size = new System.Drawing.Size(6, 31);
            this.FirstSeparator.Visible = false;
            // 
            // CompactExpandChannelsToolStripButton
            // 
            this.ChannelCompactButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.ChannelCompactButton.Image = ((System.Drawing.Image)(resources.GetObject("CompactExpandChannelsToolStripButton.Image")));
            this.ChannelCompactButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ChannelCompactButton.Name = "CompactExpandChannelsToolStripButton";
            this.ChannelCompactButton.Size = new System.Drawing.Size(23, 28);
            this.ChannelCompactButton.Text = "ce";
            this.ChannelCompactButton.Click += new System.EventHandler(this.OnChannelToggleClicked);
            // 
            // CompactExpandDetailsToolStripButton
            // 
            this.DetailsCompactButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.DetailsCompactButton.Image = ((System.Drawing.Image)(resources.GetObject("CompactExpandDetailsToolStripButton.Image")));
            this.DetailsCompactButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.DetailsCompactButton.Name = "CompactExpandDetailsToolStripButton";
            this.DetailsCompactButton.Size = new System.Drawing.Size(24, 28);
            this.DetailsCompactButton.Text = "cd";
            this.DetailsCompactButton.Click += new System.EventHandler(this.hlistaDettagli_DoubleClick);
            // 
            // CompactExpandComboBox
            // 
            this.SecondSeparator.Name = "CompactExpandComboBox";
            this.SecondSeparator.Size = new System.Drawing.Size(6, 31);
            this.SecondSeparator.Visible = false;
            // 
            // ToolStripSeparator4
            // 
            this.ThirdSeparator.Name = "ToolStripSeparator4";
            this.ThirdSeparator.Size = new System.Drawing.Size(6, 31);
            // 
            // ConfigureToolStripButton
            // 
            this.ToggleChannelsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ToggleChannelsButton.Image = ((System.Drawing.Image)(resources.GetObject("ConfigureToolStripButton.Image")));
            this.ToggleChannelsButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ToggleChannelsButton.Name = "ConfigureToolStripButton";
            this.ToggleChannelsButton.Size = new System.Drawing.Size(28, 28);
            this.ToggleChannelsButton.Click += new System.EventHandler(this.OpenConfigurationForm);
            // 
            // PropertiesButton
            // 
            this.HelpButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText;
            this.HelpButton.Image = ((System.Drawing.Image)(resources.GetObject("PropertiesButton.Image")));
            this.HelpButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.HelpButton.Name = "PropertiesButton";
            this.HelpButton.Size = new System.Drawing.Size(28, 28);
            this.HelpButton.ToolTipText = "P";
            this.HelpButton.Click += new System.EventHandler(this.ShowFileProperties);
            // 
            // DeviceInfoButton
            // 
            this.deviceInfoButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.deviceInfoButton.Image = global::ZentaRio.Properties.Resources.memory_164_24;
            this.deviceInfoButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.deviceInfoButton.Name = "DeviceInfoButton";
            this.deviceInfoButton.Size = new System.Drawing.Size(28, 28);
            this.deviceInfoButton.Text = "DeviceInfo";
            this.deviceInfoButton.Click += new System.EventHandler(this.ShowDeviceInfoInEditor);
            // 
            // Test
            // 
            this.zoomButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.zoomButton.Image = ((System.Drawing.Image)(resources.GetObject("Test.Image")));
            this.zoomButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.zoomButton.Name = "Test";
            this.zoomButton.Size = new System.Drawing.Size(32, 28);
            this.zoomButton.Text = "Test";
            this.zoomButton.Visible = false;
            this.zoomButton.Click += new System.EventHandler(this.HandleUnusedEvent);
            // 
            // LayoutGroup
            // 
            this.channelGroupBox.Controls.Add(this.layoutTablePanel);
            this.channelGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.channelGroupBox.Location = new System.Drawing.Point(4, 44);
            this.channelGroupBox.Margin = new System.Windows.Forms.Padding(4);
            this.channelGroupBox.Name = "LayoutGroup";
            this.channelGroupBox.Padding = new System.Windows.Forms.Padding(4);
            this.channelGroupBox.Size = new System.Drawing.Size(442, 804);
            this.channelGroupBox.TabIndex = 6;
            this.channelGroupBox.TabStop = false;
            this.channelGroupBox.Tag = "LayoutGroup";
            this.channelGroupBox.Text = "Layout";
            // 
            // LayoutTableLayout
            // 
            this.layoutTablePanel.ColumnCount = 1;
            this.layoutTablePanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layoutTablePanel.Controls.Add(this.ChannelLayoutPanel, 0, 1);
            this.layoutTablePanel.Controls.Add(this.layoutToolStrip, 0, 0);
            this.layoutTablePanel.Controls.Add(this.detailsPanel, 0, 2);
            this.layoutTablePanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layoutTablePanel.Location = new System.Drawing.Point(4, 23);
            this.layoutTablePanel.Margin = new System.Windows.Forms.Padding(4);
            this.layoutTablePanel.Name = "LayoutTableLayout";
            this.layoutTablePanel.RowCount = 3;
            this.layoutTablePanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42F));
            this.layoutTablePanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45F));
            this.layoutTablePanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layoutTablePanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.layoutTablePanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.layoutTablePanel.Size = new System.Drawing.Size(434, 777);
            this.layoutTablePanel.TabIndex = 0;
            // 
            // SearchLayout
            // 
            this.ChannelLayoutPanel.ColumnCount = 2;
            this.ChannelLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44F));
            this.ChannelLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.ChannelLayoutPanel.Controls.Add(this.SearchTextBox, 1, 0);
            this.ChannelLayoutPanel.Controls.Add(this.footerToolStrip, 0, 0);
            this.ChannelLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ChannelLayoutPanel.Location = new System.Drawing.Point(4, 46);
            this.ChannelLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.ChannelLayoutPanel.Name = "SearchLayout";
            this.ChannelLayoutPanel.RowCount = 1;
            this.ChannelLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.ChannelLayoutPanel.Size = new System.Drawing.Size(426, 37);
            this.ChannelLayoutPanel.TabIndex = 1;
            // 
            // Ricercato
            // 
            this.SearchTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.SearchTextBox.Location = new System.Drawing.Point(48, 5);
            this.SearchTextBox.Margin = new System.Windows.Forms.Padding(4, 0, 0, 0);
            this.SearchTextBox.Name = "Ricercato";
            this.SearchTextBox.Size = new System.Drawing.Size(378, 26);
            this.SearchTextBox.TabIndex = 0;
            this.SearchTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnSearchKeyDown);
            // 
            // zoomToolbar
            // 
            this.footerToolStrip.Dock = System.Windows.Forms.DockStyle.Fill;
            this.footerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.footerToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.footerToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.searchIconButton});
            this.footerToolStrip.Location = new System.Drawing.Point(0, 0);
            this.footerToolStrip.Name = "zoomToolbar";
            this.footerToolStrip.Size = new System.Drawing.Size(44, 37);
            this.footerToolStrip.TabIndex = 1;
            this.footerToolStrip.Text = "toolStrip1";
            // 
            // zoomIconToolStripButton
            // 
            this.searchIconButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.searchIconButton.Image = global::ZentaRio.Properties.Resources.find_1196_16;
            this.searchIconButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.searchIconButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.searchIconButton.Name = "zoomIconToolStripButton";
            this.searchIconButton.Size = new System.Drawing.Size(23, 34);
            this.searchIconButton.Text = "toolStripButton1";
            // 
            // ToolStripRighe
            // 
            this.layoutToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.layoutToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.layoutToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ToggleDetailsButton,
            this.importTemplateButton,
            this.layoutSeparator1,
            this.detailsButton,
            this.layoutSeparator2,
            this.FileSelectorComboBox});
            this.layoutToolStrip.Location = new System.Drawing.Point(4, 0);
            this.layoutToolStrip.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.layoutToolStrip.Name = "ToolStripRighe";
            this.layoutToolStrip.Padding = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.layoutToolStrip.Size = new System.Drawing.Size(426, 31);
            this.layoutToolStrip.TabIndex = 1;
            this.layoutToolStrip.Text = "ToolStrip1";
            this.layoutToolStrip.SizeChanged += new System.EventHandler(this.eventMarkerChartToolStrip_Resize);
            // 
            // EsportaInModello
            // 
            this.ToggleDetailsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ToggleDetailsButton.Image = ((System.Drawing.Image)(resources.GetObject("EsportaInModello.Image")));
            this.ToggleDetailsButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ToggleDetailsButton.Name = "EsportaInModello";
            this.ToggleDetailsButton.Size = new System.Drawing.Size(28, 28);
            this.ToggleDetailsButton.ToolTipText = "-> CTT";
            this.ToggleDetailsButton.Click += new System.EventHandler(this.ExportTemplate);
            // 
            // ImportaDaModello
            // 
            this.importTemplateButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.importTemplateButton.Image = ((System.Drawing.Image)(resources.GetObject("ImportaDaModello.Image")));
            this.importTemplateButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.importTemplateButton.Name = "ImportaDaModello";
            this.importTemplateButton.Size = new System.Drawing.Size(28, 28);
            this.importTemplateButton.ToolTipText = " CTT ->";
            this.importTemplateButton.Click += new System.EventHandler(this.ImportTemplate);
            // 
            // toolStripSeparator1
            // 
            this.layoutSeparator1.Name = "toolStripSeparator1";
            this.layoutSeparator1.Size = new System.Drawing.Size(6, 31);
            // 
            // EliminaModello
            // 
            this.detailsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.detailsButton.Image = ((System.Drawing.Image)(resources.GetObject("EliminaModello.Image")));
            this.detailsButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.detailsButton.Name = "EliminaModello";
            this.detailsButton.Size = new System.Drawing.Size(28, 28);
            this.detailsButton.Click += new System.EventHandler(this.HandleLayoutRefresh);
            // 
            // toolStripSeparator2
            // 
            this.layoutSeparator2.Name = "toolStripSeparator2";
            this.layoutSeparator2.Size = new System.Drawing.Size(6, 31);
            // 
            // LayOutComboBox
            // 
            this.FileSelectorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.FileSelectorComboBox.Items.AddRange(new object[] {
            "-"});
            this.FileSelectorComboBox.Name = "LayOutComboBox";
            this.FileSelectorComboBox.Size = new System.Drawing.Size(180, 31);
            this.FileSelectorComboBox.SelectedIndexChanged += new System.EventHandler(this.PartComboSelectionChanged);
            // 
            // GridAndCommonPropertiesPanel
            // 
            this.detailsPanel.CanvasColor = System.Drawing.SystemColors.Control;
            this.detailsPanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.detailsPanel.Controls.Add(this.seriesDataGrid);
            this.detailsPanel.Controls.Add(this.commonPropertiesSplitter);
            this.detailsPanel.Controls.Add(this.channelProperties);
            this.detailsPanel.DisabledBackColor = System.Drawing.Color.Empty;
            this.detailsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.detailsPanel.Location = new System.Drawing.Point(4, 91);
            this.detailsPanel.Margin = new System.Windows.Forms.Padding(4);
            this.detailsPanel.Name = "GridAndCommonPropertiesPanel";
            this.detailsPanel.Size = new System.Drawing.Size(426, 682);
            this.detailsPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.detailsPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.detailsPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.detailsPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.detailsPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.detailsPanel.Style.GradientAngle = 90;
            this.detailsPanel.TabIndex = 4;
            // 
            // SeriesDataGrid
            // 
            this.seriesDataGrid.AllowUserToAddRows = false;
            this.seriesDataGrid.AllowUserToDeleteRows = false;
            this.seriesDataGrid.AllowUserToOrderColumns = true;
            this.seriesDataGrid.AllowUserToResizeRows = false;
            this.seriesDataGrid.BackgroundColor = System.Drawing.Color.White;
            this.seriesDataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable;
            columnHeadersCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            columnHeadersCellStyle.BackColor = System.Drawing.SystemColors.Control;
            columnHeadersCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            columnHeadersCellStyle.ForeColor = System.Drawing.Color.Black;
            columnHeadersCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            columnHeadersCellStyle.SelectionForeColor = System.Drawing.Color.Black;
            columnHeadersCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.seriesDataGrid.ColumnHeadersDefaultCellStyle = columnHeadersCellStyle;
            this.seriesDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.seriesDataGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.fileColumn,
            this.visibleColumn,
            this.unitColumn,
            this.channelNameColumn,
            this.actionColumn,
            this.selectedColumn,
            this.enabledColumn,
            this.minColumn,
            this.maxColumn,
            this.scaleColumn,
            this.offsetColumn,
            this.sideColumn,
            this.indexColumn,
            this.descriptionColumn,
            this.startColumn,
            this.maximumValueColumn,
            this.durationColumn,
            this.valueColumn,
            this.unitComboColumn,
            this.thicknessColumn,
            this.styleComboColumn,
            this.commentColumn,
            this.formulaColumn,
            this.sourceColumn,
            this.deviceNameColumn,
            this.stateColumn,
            this.rankColumn});
            defaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            defaultCellStyle.BackColor = System.Drawing.Color.White;
            defaultCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            defaultCellStyle.ForeColor = System.Drawing.Color.Black;
            defaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            defaultCellStyle.SelectionForeColor = System.Drawing.Color.Black;
            defaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.seriesDataGrid.DefaultCellStyle = defaultCellStyle;
            this.seriesDataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.seriesDataGrid.EnableHeadersVisualStyles = false;
            this.seriesDataGrid.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(208)))), ((int)(((byte)(215)))), ((int)(((byte)(229)))));
            this.seriesDataGrid.Location = new System.Drawing.Point(0, 0);
            this.seriesDataGrid.Margin = new System.Windows.Forms.Padding(4);
            this.seriesDataGrid.Name = "SeriesDataGrid";
            rowHeadersCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            rowHeadersCellStyle.BackColor = System.Drawing.SystemColors.Control;
            rowHeadersCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            rowHeadersCellStyle.ForeColor = System.Drawing.Color.Black;
            rowHeadersCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            rowHeadersCellStyle.SelectionForeColor = System.Drawing.Color.Black;
            rowHeadersCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.seriesDataGrid.RowHeadersDefaultCellStyle = rowHeadersCellStyle;
            this.seriesDataGrid.RowHeadersWidth = 30;
            this.seriesDataGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.seriesDataGrid.Size = new System.Drawing.Size(426, 544);
            this.seriesDataGrid.TabIndex = 0;
            // 
            // SideC
            // 
            fileCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            fileCellStyle.NullValue = null;
            this.fileColumn.DefaultCellStyle = fileCellStyle;
            this.fileColumn.HeaderText = "file";
            this.fileColumn.MinimumWidth = 8;
            this.fileColumn.Name = "SideC";
            this.fileColumn.ReadOnly = true;
            this.fileColumn.Width = 45;
            // 
            // ManagedC
            // 
            this.visibleColumn.HeaderText = "ManagedC";
            this.visibleColumn.MinimumWidth = 8;
            this.visibleColumn.Name = "ManagedC";
            this.visibleColumn.Visible = false;
            this.visibleColumn.Width = 150;
            // 
            // ChannelDisplayNameC
            // 
            displayNameCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.unitColumn.DefaultCellStyle = displayNameCellStyle;
            this.unitColumn.HeaderText = "ChannelDisplayNameC";
            this.unitColumn.MinimumWidth = 8;
            this.unitColumn.Name = "ChannelDisplayNameC";
            this.unitColumn.ReadOnly = true;
            this.unitColumn.Width = 71;
            // 
            // ChannelNameC
            // 
            channelNameCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.channelNameColumn.DefaultCellStyle = channelNameCellStyle;
            this.channelNameColumn.HeaderText = "ChannelNameC";
            this.channelNameColumn.MinimumWidth = 8;
            this.channelNameColumn.Name = "ChannelNameC";
            this.channelNameColumn.ReadOnly = true;
            this.channelNameColumn.Visible = false;
            this.channelNameColumn.Width = 150;
            // 
            // ColorC
            // 
            this.actionColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.actionColumn.HeaderText = "ColorC";
            this.actionColumn.MinimumWidth = 8;
            this.actionColumn.Name = "ColorC";
            this.actionColumn.Width = 30;
            // 
            // VisibleC
            // 
            visibleCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            visibleCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            visibleCellStyle.NullValue = false;
            this.selectedColumn.DefaultCellStyle = visibleCellStyle;
            this.selectedColumn.HeaderText = "VisibleC";
            this.selectedColumn.MinimumWidth = 8;
            this.selectedColumn.Name = "VisibleC";
            this.selectedColumn.Width = 43;
            // 
            // AxisIsVisibleC
            // 
            axisVisibleCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            axisVisibleCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            axisVisibleCellStyle.NullValue = false;
            this.enabledColumn.DefaultCellStyle = axisVisibleCellStyle;
            this.enabledColumn.HeaderText = "AxisIsVisibleC";
            this.enabledColumn.MinimumWidth = 8;
            this.enabledColumn.Name = "AxisIsVisibleC";
            this.enabledColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.enabledColumn.Width = 48;
            // 
            // MinimumC
            // 
            minimumCellStyle.Format = "0.####";
            minimumCellStyle.NullValue = null;
            this.minColumn.DefaultCellStyle = minimumCellStyle;
            this.minColumn.HeaderText = "MinimumC";
            this.minColumn.MinimumWidth = 40;
            this.minColumn.Name = "MinimumC";
            this.minColumn.Width = 65;
            // 
            // MinimumValueC
            // 
            minimumValueCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            minimumValueCellStyle.Format = "0.####";
            this.maxColumn.DefaultCellStyle = minimumValueCellStyle;
            this.maxColumn.HeaderText = "MinimumValueC";
            this.maxColumn.MinimumWidth = 8;
            this.maxColumn.Name = "MinimumValueC";
            this.maxColumn.ReadOnly = true;
            this.maxColumn.Width = 150;
            // 
            // Value1C
            // 
            value1CellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            value1CellStyle.Format = "0.####";
            this.scaleColumn.DefaultCellStyle = value1CellStyle;
            this.scaleColumn.HeaderText = "Value1C";
            this.scaleColumn.MinimumWidth = 40;
            this.scaleColumn.Name = "Value1C";
            this.scaleColumn.ReadOnly = true;
            this.scaleColumn.Width = 65;
            // 
            // MinimumBetweenCursorsC
            // 
            minimumBetweenCursorsCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            minimumBetweenCursorsCellStyle.Format = "0.####";
            this.offsetColumn.DefaultCellStyle = minimumBetweenCursorsCellStyle;
            this.offsetColumn.HeaderText = "MinimumBetweenCursorsC";
            this.offsetColumn.MinimumWidth = 40;
            this.offsetColumn.Name = "MinimumBetweenCursorsC";
            this.offsetColumn.ReadOnly = true;
            this.offsetColumn.Width = 65;
            // 
            // DifferenceC
            // 
            differenceCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            differenceCellStyle.Format = "0.####";
            this.sideColumn.DefaultCellStyle = differenceCellStyle;
            this.sideColumn.HeaderText = "DifferenceC";
            this.sideColumn.MinimumWidth = 40;
            this.sideColumn.Name = "DifferenceC";
            this.sideColumn.ReadOnly = true;
            this.sideColumn.Width = 65;
            // 
            // AverageBetweenCursorsC
            // 
            averageBetweenCursorsCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            averageBetweenCursorsCellStyle.Format = "0.####";
            this.indexColumn.DefaultCellStyle = averageBetweenCursorsCellStyle;
            this.indexColumn.HeaderText = "AverageBetweenCursorsC";
            this.indexColumn.MinimumWidth = 40;
            this.indexColumn.Name = "AverageBetweenCursorsC";
            this.indexColumn.ReadOnly = true;
            this.indexColumn.Width = 65;
            // 
            // MaximumBetweenCursorsC
            // 
            maximumBetweenCursorsCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            maximumBetweenCursorsCellStyle.Format = "0.####";
            this.descriptionColumn.DefaultCellStyle = maximumBetweenCursorsCellStyle;
            this.descriptionColumn.HeaderText = "MaximumBetweenCursorsC";
            this.descriptionColumn.MinimumWidth = 40;
            this.descriptionColumn.Name = "MaximumBetweenCursorsC";
            this.descriptionColumn.ReadOnly = true;
            this.descriptionColumn.Width = 65;
            // 
            // Value2C
            // 
            value2CellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            value2CellStyle.Format = "0.####";
            this.startColumn.DefaultCellStyle = value2CellStyle;
            this.startColumn.HeaderText = "Value2C";
            this.startColumn.MinimumWidth = 40;
            this.startColumn.Name = "Value2C";
            this.startColumn.ReadOnly = true;
            this.startColumn.Width = 65;
            // 
            // MaximumValueC
            // 
            maximumValueCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            maximumValueCellStyle.Format = "0.####";
            this.maximumValueColumn.DefaultCellStyle = maximumValueCellStyle;
            this.maximumValueColumn.HeaderText = "MaximumValueC";
            this.maximumValueColumn.MinimumWidth = 8;
            this.maximumValueColumn.Name = "MaximumValueC";
            this.maximumValueColumn.ReadOnly = true;
            this.maximumValueColumn.Width = 150;
            // 
            // MaximumC
            // 
            maximumCellStyle.Format = "0.####";
            this.durationColumn.DefaultCellStyle = maximumCellStyle;
            this.durationColumn.HeaderText = "MaximumC";
            this.durationColumn.MinimumWidth = 40;
            this.durationColumn.Name = "MaximumC";
            this.durationColumn.Width = 65;
            // 
            // UnitC
            // 
            unitCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.valueColumn.DefaultCellStyle = unitCellStyle;
            this.valueColumn.HeaderText = "UnitC";
            this.valueColumn.MinimumWidth = 50;
            this.valueColumn.Name = "UnitC";
            this.valueColumn.ReadOnly = true;
            this.valueColumn.Width = 51;
            // 
            // SegmentC
            // 
            this.unitComboColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.unitComboColumn.HeaderText = "SegmentC";
            this.unitComboColumn.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.unitComboColumn.MinimumWidth = 8;
            this.unitComboColumn.Name = "SegmentC";
            this.unitComboColumn.Width = 65;
            // 
            // ThicknessC
            // 
            this.thicknessColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.thicknessColumn.HeaderText = "ThicknessC";
            this.thicknessColumn.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.thicknessColumn.MinimumWidth = 8;
            this.thicknessColumn.Name = "ThicknessC";
            this.thicknessColumn.Width = 62;
            // 
            // LineTypeC
            // 
            this.styleComboColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.styleComboColumn.HeaderText = "LineTypeC";
            this.styleComboColumn.Items.AddRange(new object[] {
            "0",
            "1",
            "2",
            "3",
            "4",
            "5",
            "6",
            "7"});
            this.styleComboColumn.MinimumWidth = 160;
            this.styleComboColumn.Name = "LineTypeC";
            this.styleComboColumn.Visible = false;
            this.styleComboColumn.Width = 160;
            // 
            // FormatC
            // 
            this.commentColumn.HeaderText = "FormatC";
            this.commentColumn.MinimumWidth = 50;
            this.commentColumn.Name = "FormatC";
            this.commentColumn.Width = 150;
            // 
            // FormulaC
            // 
            formulaCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.formulaColumn.DefaultCellStyle = formulaCellStyle;
            this.formulaColumn.HeaderText = "FormulaC";
            this.formulaColumn.MinimumWidth = 50;
            this.formulaColumn.Name = "FormulaC";
            this.formulaColumn.ReadOnly = true;
            this.formulaColumn.Width = 150;
            // 
            // SamplingRateC
            // 
            samplingRateCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.sourceColumn.DefaultCellStyle = samplingRateCellStyle;
            this.sourceColumn.HeaderText = "Hz";
            this.sourceColumn.MinimumWidth = 30;
            this.sourceColumn.Name = "SamplingRateC";
            this.sourceColumn.ReadOnly = true;
            this.sourceColumn.Width = 50;
            // 
            // DeviceNameC
            // 
            deviceNameCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.deviceNameColumn.DefaultCellStyle = deviceNameCellStyle;
            this.deviceNameColumn.HeaderText = "DeviceNameC";
            this.deviceNameColumn.MinimumWidth = 8;
            this.deviceNameColumn.Name = "DeviceNameC";
            this.deviceNameColumn.ReadOnly = true;
            this.deviceNameColumn.Visible = false;
            this.deviceNameColumn.Width = 150;
            // 
            // IDSymbolC
            // 
            idSymbolCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.stateColumn.DefaultCellStyle = idSymbolCellStyle;
            this.stateColumn.HeaderText = "IDSymbolC";
            this.stateColumn.MinimumWidth = 8;
            this.stateColumn.Name = "IDSymbolC";
            this.stateColumn.ReadOnly = true;
            this.stateColumn.Visible = false;
            this.stateColumn.Width = 150;
            // 
            // GUIDC
            // 
            this.rankColumn.HeaderText = "GUIDC";
            this.rankColumn.MinimumWidth = 8;
            this.rankColumn.Name = "GUIDC";
            this.rankColumn.ReadOnly = true;
            this.rankColumn.Visible = false;
            this.rankColumn.Width = 150;
            // 
            // CommonPropertiesSplitter
            // 
            this.commonPropertiesSplitter.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.commonPropertiesSplitter.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.commonPropertiesSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.commonPropertiesSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.commonPropertiesSplitter.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.commonPropertiesSplitter.Enabled = false;
            this.commonPropertiesSplitter.Expandable = false;
            this.commonPropertiesSplitter.ExpandableControl = this.channelProperties;
            this.commonPropertiesSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.commonPropertiesSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.commonPropertiesSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.commonPropertiesSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.commonPropertiesSplitter.ForeColor = System.Drawing.Color.Black;
            this.commonPropertiesSplitter.GripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.commonPropertiesSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.commonPropertiesSplitter.GripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.commonPropertiesSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.commonPropertiesSplitter.HotBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(252)))), ((int)(((byte)(151)))), ((int)(((byte)(61)))));
            this.commonPropertiesSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(184)))), ((int)(((byte)(94)))));
            this.commonPropertiesSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.commonPropertiesSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.commonPropertiesSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.commonPropertiesSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.commonPropertiesSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.commonPropertiesSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.commonPropertiesSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.commonPropertiesSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.commonPropertiesSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.commonPropertiesSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.commonPropertiesSplitter.Location = new System.Drawing.Point(0, 544);
            this.commonPropertiesSplitter.Margin = new System.Windows.Forms.Padding(4);
            this.commonPropertiesSplitter.MinSize = 0;
            this.commonPropertiesSplitter.Name = "CommonPropertiesSplitter";
            this.commonPropertiesSplitter.Size = new System.Drawing.Size(426, 9);
            this.commonPropertiesSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007;
            this.commonPropertiesSplitter.TabIndex = 0;
            this.commonPropertiesSplitter.TabStop = false;
            this.commonPropertiesSplitter.SplitterMoving += new System.Windows.Forms.SplitterEventHandler(this.HandleEmptySplitterMoved);
            // 
            // QuickChange
            // 
            this.channelProperties.AxisVisibility = System.Windows.Forms.CheckState.Unchecked;
            this.channelProperties.ChannelVisibility = System.Windows.Forms.CheckState.Unchecked;
            this.channelProperties.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.channelProperties.Format = null;
            this.channelProperties.LineThicknessValue = -1;
            this.channelProperties.LineTypeIndex = -1;
            this.channelProperties.Location = new System.Drawing.Point(0, 553);
            this.channelProperties.Margin = new System.Windows.Forms.Padding(4);
            this.channelProperties.MaximumString = null;
            this.channelProperties.MinimumString = null;
            this.channelProperties.Name = "QuickChange";
            this.channelProperties.SegmentValue = -1;
            this.channelProperties.Size = new System.Drawing.Size(426, 129);
            this.channelProperties.TabIndex = 3;
            // 
            // LayoutGraficiETempi
            // 
            this.headerLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.headerLayoutPanel.ColumnCount = 1;
            this.headerLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.headerLayoutPanel.Controls.Add(this.InfoLayoutPanel, 0, 0);
            this.headerLayoutPanel.Controls.Add(this.chartSplitContainer, 0, 1);
            this.headerLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.headerLayoutPanel.Location = new System.Drawing.Point(459, 0);
            this.headerLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.headerLayoutPanel.Name = "LayoutGraficiETempi";
            this.headerLayoutPanel.RowCount = 2;
            this.headerLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36F));
            this.headerLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.headerLayoutPanel.Size = new System.Drawing.Size(861, 852);
            this.headerLayoutPanel.TabIndex = 10;
            // 
            // TimesTabelLayout
            // 
            this.InfoLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.InfoLayoutPanel.ColumnCount = 4;
            this.InfoLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45F));
            this.InfoLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.InfoLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.InfoLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.InfoLayoutPanel.Controls.Add(this.SecondCursorLabel, 3, 0);
            this.InfoLayoutPanel.Controls.Add(this.EndLabel, 2, 0);
            this.InfoLayoutPanel.Controls.Add(this.firstCursorLabel, 1, 0);
            this.InfoLayoutPanel.Controls.Add(this.SplitOrientationButton, 0, 0);
            this.InfoLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.InfoLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.InfoLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.InfoLayoutPanel.Name = "TimesTabelLayout";
            this.InfoLayoutPanel.RowCount = 1;
            this.InfoLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.InfoLayoutPanel.Size = new System.Drawing.Size(861, 36);
            this.InfoLayoutPanel.TabIndex = 2;
            // 
            // currentPositionX2
            // 
            this.SecondCursorLabel.AutoSize = true;
            this.SecondCursorLabel.BackColor = System.Drawing.Color.DarkGoldenrod;
            this.SecondCursorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SecondCursorLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.SecondCursorLabel.ForeColor = System.Drawing.Color.White;
            this.SecondCursorLabel.Location = new System.Drawing.Point(593, 0);
            this.SecondCursorLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.SecondCursorLabel.Name = "currentPositionX2";
            this.SecondCursorLabel.Size = new System.Drawing.Size(264, 36);
            this.SecondCursorLabel.TabIndex = 2;
            this.SecondCursorLabel.Text = "T2";
            this.SecondCursorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.SecondCursorLabel.Click += new System.EventHandler(this.OnSecondCursorRequested);
            // 
            // dtime
            // 
            this.EndLabel.AutoSize = true;
            this.EndLabel.BackColor = System.Drawing.Color.Black;
            this.EndLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.EndLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.EndLabel.ForeColor = System.Drawing.Color.White;
            this.EndLabel.Location = new System.Drawing.Point(321, 0);
            this.EndLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.EndLabel.Name = "dtime";
            this.EndLabel.Size = new System.Drawing.Size(264, 36);
            this.EndLabel.TabIndex = 1;
            this.EndLabel.Text = "T2-T1";
            this.EndLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // currentPositionX1
            // 
            this.firstCursorLabel.AutoSize = true;
            this.firstCursorLabel.BackColor = System.Drawing.Color.Maroon;
            this.firstCursorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.firstCursorLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.firstCursorLabel.ForeColor = System.Drawing.Color.White;
            this.firstCursorLabel.Location = new System.Drawing.Point(49, 0);
            this.firstCursorLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.firstCursorLabel.Name = "currentPositionX1";
            this.firstCursorLabel.Size = new System.Drawing.Size(264, 36);
            this.firstCursorLabel.TabIndex = 0;
            this.firstCursorLabel.Text = "T1";
            this.firstCursorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.firstCursorLabel.Click += new System.EventHandler(this.OnFirstCursorRequested);
            // 
            // AlignG
            // 
            this.SplitOrientationButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitOrientationButton.Location = new System.Drawing.Point(0, 0);
            this.SplitOrientationButton.Margin = new System.Windows.Forms.Padding(0);
            this.SplitOrientationButton.Name = "AlignG";
            this.SplitOrientationButton.Size = new System.Drawing.Size(45, 36);
            this.SplitOrientationButton.TabIndex = 3;
            this.SplitOrientationButton.UseVisualStyleBackColor = true;
            this.SplitOrientationButton.Click += new System.EventHandler(this.OnSplitterLoaded);
            // 
            // MainAndOverview
            // 
            this.chartSplitContainer.BackColor = System.Drawing.SystemColors.Control;
            this.chartSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chartSplitContainer.Location = new System.Drawing.Point(4, 40);
            this.chartSplitContainer.Margin = new System.Windows.Forms.Padding(4);
            this.chartSplitContainer.Name = "MainAndOverview";
            this.chartSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.chartSplitContainer.Panel1.BackColor = System.Drawing.Color.Transparent;
            this.chartSplitContainer.Panel1MinSize = 0;
            this.chartSplitContainer.Panel2.BackColor = System.Drawing.Color.Transparent;
            this.chartSplitContainer.Panel2MinSize = 0;
            this.chartSplitContainer.Size = new System.Drawing.Size(853, 808);
            this.chartSplitContainer.SplitterDistance = 626;
            this.chartSplitContainer.SplitterWidth = 6;
            this.chartSplitContainer.TabIndex = 9;
            // 
            // updateTimer
            // 
            this.updateTimer.Enabled = true;
            this.updateTimer.Tick += new System.EventHandler(this.HandleCurrentValuesTimer);
            // 
            // helpTooltip
            // 
            this.helpTooltip.DefaultTooltipSettings = new DevComponents.DotNetBar.SuperTooltipInfo("", "", "", null, null, DevComponents.DotNetBar.eTooltipColor.System);
            this.helpTooltip.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            // 
            // ChannelContextMenuStrip
            // 
            this.channelContextMenuStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.channelContextMenuStrip.Name = "ChannelContextMenuStrip";
            this.channelContextMenuStrip.Size = new System.Drawing.Size(61, 4);
            // 
            // lefttoppanel
            // 
            this.channelGridPanel.CanvasColor = System.Drawing.SystemColors.Control;
            this.channelGridPanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.channelGridPanel.Controls.Add(this.mainLayoutPanel);
            this.channelGridPanel.DisabledBackColor = System.Drawing.Color.Empty;
            this.channelGridPanel.Dock = System.Windows.Forms.DockStyle.Left;
            this.channelGridPanel.Location = new System.Drawing.Point(0, 0);
            this.channelGridPanel.Margin = new System.Windows.Forms.Padding(4);
            this.channelGridPanel.Name = "lefttoppanel";
            this.channelGridPanel.Size = new System.Drawing.Size(450, 852);
            this.channelGridPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.channelGridPanel.Style.BackColor1.Color = System.Drawing.Color.Transparent;
            this.channelGridPanel.Style.BackColor2.Color = System.Drawing.Color.Transparent;
            this.channelGridPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.channelGridPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.channelGridPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.channelGridPanel.Style.GradientAngle = 90;
            this.channelGridPanel.TabIndex = 11;
            // 
            // ChartAndListSplitContainer
            // 
            this.ChannelSplitter.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.ChannelSplitter.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.ChannelSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.ChannelSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.ChannelSplitter.ExpandableControl = this.channelGridPanel;
            this.ChannelSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.ChannelSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.ChannelSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.ChannelSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.ChannelSplitter.ForeColor = System.Drawing.Color.Black;
            this.ChannelSplitter.GripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.ChannelSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.ChannelSplitter.GripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.ChannelSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.ChannelSplitter.HotBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(252)))), ((int)(((byte)(151)))), ((int)(((byte)(61)))));
            this.ChannelSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(184)))), ((int)(((byte)(94)))));
            this.ChannelSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.ChannelSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.ChannelSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.ChannelSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.ChannelSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.ChannelSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.ChannelSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.ChannelSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.ChannelSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.ChannelSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.ChannelSplitter.Location = new System.Drawing.Point(450, 0);
            this.ChannelSplitter.Margin = new System.Windows.Forms.Padding(4);
            this.ChannelSplitter.Name = "ChartAndListSplitContainer";
            this.ChannelSplitter.Size = new System.Drawing.Size(9, 852);
            this.ChannelSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007;
            this.ChannelSplitter.TabIndex = 15;
            this.ChannelSplitter.TabStop = false;
            this.ChannelSplitter.ExpandedChanged += new DevComponents.DotNetBar.ExpandChangeEventHandler(this.OnSplitterExpandedChanged);
            // 
            // ELVENOChart
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.headerLayoutPanel);
            this.Controls.Add(this.ChannelSplitter);
            this.Controls.Add(this.channelGridPanel);
            this.DoubleBuffered = true;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "ELVENOChart";
            this.Size = new System.Drawing.Size(1320, 852);
            this.Load += new System.EventHandler(this.HandleIgnoredGridEvent);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.OnFirstPaint);
            this.Resize += new System.EventHandler(this.OnLayoutChanged);
            this.mainLayoutPanel.ResumeLayout(false);
            this.mainLayoutPanel.PerformLayout();
            this.detailsToolStrip.ResumeLayout(false);
            this.detailsToolStrip.PerformLayout();
            this.channelGroupBox.ResumeLayout(false);
            this.layoutTablePanel.ResumeLayout(false);
            this.layoutTablePanel.PerformLayout();
            this.ChannelLayoutPanel.ResumeLayout(false);
            this.ChannelLayoutPanel.PerformLayout();
            this.footerToolStrip.ResumeLayout(false);
            this.footerToolStrip.PerformLayout();
            this.layoutToolStrip.ResumeLayout(false);
            this.layoutToolStrip.PerformLayout();
            this.detailsPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.seriesDataGrid)).EndInit();
            this.headerLayoutPanel.ResumeLayout(false);
            this.InfoLayoutPanel.ResumeLayout(false);
            this.InfoLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chartSplitContainer)).EndInit();
            this.chartSplitContainer.ResumeLayout(false);
            this.channelGridPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
