/*
 * Builds the control's layout: a collapsible left channel grid with toolbars and search, and a
 * right area with cursor-time labels above a split chart.
 */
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
        /// Layout is suspended on each container until every child and event handler is set, then
        /// resumed, so layout runs once at the end.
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
            this.ChannelListLayout = new System.Windows.Forms.TableLayoutPanel();
            this.detailsToolStrip = new System.Windows.Forms.ToolStrip();
            this.HideAll = new System.Windows.Forms.ToolStripButton();
            this.ShowAll = new System.Windows.Forms.ToolStripButton();
            this.manage = new System.Windows.Forms.ToolStripButton();
            this.FirstSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ChannelCompactButton = new System.Windows.Forms.ToolStripButton();
            this.DetailsCompactButton = new System.Windows.Forms.ToolStripButton();
            this.SecondSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ThirdSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ConfigureToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.PropertiesButton = new System.Windows.Forms.ToolStripButton();
            this.deviceInfoButton = new System.Windows.Forms.ToolStripButton();
            this.Test = new System.Windows.Forms.ToolStripButton();
            this.LayoutGroup = new System.Windows.Forms.GroupBox();
            this.layoutTablePanel = new System.Windows.Forms.TableLayoutPanel();
            this.SearchLayout = new System.Windows.Forms.TableLayoutPanel();
            this.SearchTextBox = new System.Windows.Forms.TextBox();
            this.footerToolStrip = new System.Windows.Forms.ToolStrip();
            this.searchIconButton = new System.Windows.Forms.ToolStripButton();
            this.layoutToolStrip = new System.Windows.Forms.ToolStrip();
            this.EsportaInModello = new System.Windows.Forms.ToolStripButton();
            this.importTemplateButton = new System.Windows.Forms.ToolStripButton();
            this.layoutSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.EliminaModello = new System.Windows.Forms.ToolStripButton();
            this.layoutSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.LayOutComboBox = new System.Windows.Forms.ToolStripComboBox();
            this.GridAndCommonPropertiesPanel = new DevComponents.DotNetBar.PanelEx();
            this.seriesDataGrid = new DevComponents.DotNetBar.Controls.DataGridViewX();
            this.fileColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ManagedC = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.ChannelDisplayNameC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.channelNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColorC = new System.Windows.Forms.DataGridViewButtonColumn();
            this.VisibleC = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.AxisIsVisibleC = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.minColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MinimumValueC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Value1C = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MinimumBetweenCursorsC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DifferenceC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.AverageBetweenCursorsC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MaximumBetweenCursorsC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Value2C = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.maximumValueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MaximumC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.UnitC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.SegmentC = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.thicknessColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.styleComboColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.FormatC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.formulaColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.SamplingRateC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.deviceNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.IDSymbolC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.GUIDC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.commonPropertiesSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            this.channelProperties = new ZentaRio.ChannelPropertiesControl2();
            this.headerLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.InfoLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.SecondCursorLabel = new System.Windows.Forms.Label();
            this.dtime = new System.Windows.Forms.Label();
            this.firstCursorLabel = new System.Windows.Forms.Label();
            this.SplitOrientationButton = new System.Windows.Forms.Button();
            this.chartSplitContainer = new System.Windows.Forms.SplitContainer();
            this.updateTimer = new System.Windows.Forms.Timer(this.components);
            this.helpTooltip = new DevComponents.DotNetBar.SuperTooltip();
            this.channelContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.channelGridPanel = new DevComponents.DotNetBar.PanelEx();
            this.ChannelSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            this.ChannelListLayout.SuspendLayout();
            this.detailsToolStrip.SuspendLayout();
            this.LayoutGroup.SuspendLayout();
            this.layoutTablePanel.SuspendLayout();
            this.SearchLayout.SuspendLayout();
            this.footerToolStrip.SuspendLayout();
            this.layoutToolStrip.SuspendLayout();
            this.GridAndCommonPropertiesPanel.SuspendLayout();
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
            this.ChannelListLayout.ColumnCount = 1;
            this.ChannelListLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.ChannelListLayout.Controls.Add(this.detailsToolStrip, 0, 0);
            this.ChannelListLayout.Controls.Add(this.LayoutGroup, 0, 1);
            this.ChannelListLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ChannelListLayout.Location = new System.Drawing.Point(0, 0);
            this.ChannelListLayout.Margin = new System.Windows.Forms.Padding(4);
            this.ChannelListLayout.Name = "ChannelListLayout";
            this.ChannelListLayout.RowCount = 2;
            this.ChannelListLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
            this.ChannelListLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.ChannelListLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.ChannelListLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.ChannelListLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.ChannelListLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.ChannelListLayout.Size = new System.Drawing.Size(450, 852);
            this.ChannelListLayout.TabIndex = 1;
            // 
            // fileToolStrip
            // 
            this.detailsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.detailsToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.detailsToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.HideAll,
            this.ShowAll,
            this.manage,
            this.FirstSeparator,
            this.ChannelCompactButton,
            this.DetailsCompactButton,
            this.SecondSeparator,
            this.ThirdSeparator,
            this.ConfigureToolStripButton,
            this.PropertiesButton,
            this.deviceInfoButton,
            this.Test});
            this.detailsToolStrip.Location = new System.Drawing.Point(0, 0);
            this.detailsToolStrip.Name = "fileToolStrip";
            this.detailsToolStrip.Padding = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.detailsToolStrip.Size = new System.Drawing.Size(450, 31);
            this.detailsToolStrip.TabIndex = 5;
            // 
            // HideAll
            // 
            this.HideAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.HideAll.Image = ((System.Drawing.Image)(resources.GetObject("HideAll.Image")));
            this.HideAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.HideAll.Name = "HideAll";
            this.HideAll.Size = new System.Drawing.Size(51, 28);
            this.HideAll.Text = "Hide all";
            this.HideAll.Visible = false;
            this.HideAll.Click += new System.EventHandler(this.HideAll_Click);
            // 
            // ShowAll
            // 
            this.ShowAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.ShowAll.Image = ((System.Drawing.Image)(resources.GetObject("ShowAll.Image")));
            this.ShowAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ShowAll.Name = "ShowAll";
            this.ShowAll.Size = new System.Drawing.Size(55, 28);
            this.ShowAll.Text = "Show all";
            this.ShowAll.Visible = false;
            this.ShowAll.Click += new System.EventHandler(this.ShowAll_Click);
            // 
            // manage
            // 
            this.manage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.manage.Image = ((System.Drawing.Image)(resources.GetObject("manage.Image")));
            this.manage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.manage.Name = "manage";
            this.manage.Size = new System.Drawing.Size(54, 28);
            this.manage.Text = "Manage";
            this.manage.Visible = false;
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
            this.DetailsCompactButton.Click += new System.EventHandler(this.OnDetailsToggleClicked);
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
            this.ConfigureToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ConfigureToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("ConfigureToolStripButton.Image")));
            this.ConfigureToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ConfigureToolStripButton.Name = "ConfigureToolStripButton";
            this.ConfigureToolStripButton.Size = new System.Drawing.Size(28, 28);
            this.ConfigureToolStripButton.Click += new System.EventHandler(this.OpenConfigurationForm);
            // 
            // PropertiesButton
            // 
            this.PropertiesButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText;
            this.PropertiesButton.Image = ((System.Drawing.Image)(resources.GetObject("PropertiesButton.Image")));
            this.PropertiesButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.PropertiesButton.Name = "PropertiesButton";
            this.PropertiesButton.Size = new System.Drawing.Size(28, 28);
            this.PropertiesButton.ToolTipText = "P";
            this.PropertiesButton.Click += new System.EventHandler(this.ShowFileProperties);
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
            this.Test.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.Test.Image = ((System.Drawing.Image)(resources.GetObject("Test.Image")));
            this.Test.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.Test.Name = "Test";
            this.Test.Size = new System.Drawing.Size(32, 28);
            this.Test.Text = "Test";
            this.Test.Visible = false;
            this.Test.Click += new System.EventHandler(this.Test_Click);
            // 
            // LayoutGroup
            // 
            this.LayoutGroup.Controls.Add(this.layoutTablePanel);
            this.LayoutGroup.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LayoutGroup.Location = new System.Drawing.Point(4, 44);
            this.LayoutGroup.Margin = new System.Windows.Forms.Padding(4);
            this.LayoutGroup.Name = "LayoutGroup";
            this.LayoutGroup.Padding = new System.Windows.Forms.Padding(4);
            this.LayoutGroup.Size = new System.Drawing.Size(442, 804);
            this.LayoutGroup.TabIndex = 6;
            this.LayoutGroup.TabStop = false;
            this.LayoutGroup.Tag = "LayoutGroup";
            this.LayoutGroup.Text = "Layout";
            // 
            // LayoutTableLayout
            // 
            this.layoutTablePanel.ColumnCount = 1;
            this.layoutTablePanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layoutTablePanel.Controls.Add(this.SearchLayout, 0, 1);
            this.layoutTablePanel.Controls.Add(this.layoutToolStrip, 0, 0);
            this.layoutTablePanel.Controls.Add(this.GridAndCommonPropertiesPanel, 0, 2);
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
            this.SearchLayout.ColumnCount = 2;
            this.SearchLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44F));
            this.SearchLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.SearchLayout.Controls.Add(this.SearchTextBox, 1, 0);
            this.SearchLayout.Controls.Add(this.footerToolStrip, 0, 0);
            this.SearchLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SearchLayout.Location = new System.Drawing.Point(4, 46);
            this.SearchLayout.Margin = new System.Windows.Forms.Padding(4);
            this.SearchLayout.Name = "SearchLayout";
            this.SearchLayout.RowCount = 1;
            this.SearchLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.SearchLayout.Size = new System.Drawing.Size(426, 37);
            this.SearchLayout.TabIndex = 1;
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
            this.EsportaInModello,
            this.importTemplateButton,
            this.layoutSeparator1,
            this.EliminaModello,
            this.layoutSeparator2,
            this.LayOutComboBox});
            this.layoutToolStrip.Location = new System.Drawing.Point(4, 0);
            this.layoutToolStrip.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.layoutToolStrip.Name = "ToolStripRighe";
            this.layoutToolStrip.Padding = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.layoutToolStrip.Size = new System.Drawing.Size(426, 31);
            this.layoutToolStrip.TabIndex = 1;
            this.layoutToolStrip.Text = "ToolStrip1";
            this.layoutToolStrip.SizeChanged += new System.EventHandler(this.layoutToolStrip_SizeChanged);
            // 
            // EsportaInModello
            // 
            this.EsportaInModello.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.EsportaInModello.Image = ((System.Drawing.Image)(resources.GetObject("EsportaInModello.Image")));
            this.EsportaInModello.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.EsportaInModello.Name = "EsportaInModello";
            this.EsportaInModello.Size = new System.Drawing.Size(28, 28);
            this.EsportaInModello.ToolTipText = "-> CTT";
            this.EsportaInModello.Click += new System.EventHandler(this.ExportTemplate);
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
            this.EliminaModello.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.EliminaModello.Image = ((System.Drawing.Image)(resources.GetObject("EliminaModello.Image")));
            this.EliminaModello.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.EliminaModello.Name = "EliminaModello";
            this.EliminaModello.Size = new System.Drawing.Size(28, 28);
            this.EliminaModello.Click += new System.EventHandler(this.EliminaModello_Click);
            // 
            // toolStripSeparator2
            // 
            this.layoutSeparator2.Name = "toolStripSeparator2";
            this.layoutSeparator2.Size = new System.Drawing.Size(6, 31);
            // 
            // LayOutComboBox
            // 
            this.LayOutComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.LayOutComboBox.Items.AddRange(new object[] {
            "-"});
            this.LayOutComboBox.Name = "LayOutComboBox";
            this.LayOutComboBox.Size = new System.Drawing.Size(180, 31);
            this.LayOutComboBox.SelectedIndexChanged += new System.EventHandler(this.LayOutComboBox_SelectedIndexChanged);
            // 
            // GridAndCommonPropertiesPanel
            // 
            this.GridAndCommonPropertiesPanel.CanvasColor = System.Drawing.SystemColors.Control;
            this.GridAndCommonPropertiesPanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.GridAndCommonPropertiesPanel.Controls.Add(this.seriesDataGrid);
            this.GridAndCommonPropertiesPanel.Controls.Add(this.commonPropertiesSplitter);
            this.GridAndCommonPropertiesPanel.Controls.Add(this.channelProperties);
            this.GridAndCommonPropertiesPanel.DisabledBackColor = System.Drawing.Color.Empty;
            this.GridAndCommonPropertiesPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridAndCommonPropertiesPanel.Location = new System.Drawing.Point(4, 91);
            this.GridAndCommonPropertiesPanel.Margin = new System.Windows.Forms.Padding(4);
            this.GridAndCommonPropertiesPanel.Name = "GridAndCommonPropertiesPanel";
            this.GridAndCommonPropertiesPanel.Size = new System.Drawing.Size(426, 682);
            this.GridAndCommonPropertiesPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.GridAndCommonPropertiesPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.GridAndCommonPropertiesPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.GridAndCommonPropertiesPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.GridAndCommonPropertiesPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.GridAndCommonPropertiesPanel.Style.GradientAngle = 90;
            this.GridAndCommonPropertiesPanel.TabIndex = 4;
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
            this.ManagedC,
            this.ChannelDisplayNameC,
            this.channelNameColumn,
            this.ColorC,
            this.VisibleC,
            this.AxisIsVisibleC,
            this.minColumn,
            this.MinimumValueC,
            this.Value1C,
            this.MinimumBetweenCursorsC,
            this.DifferenceC,
            this.AverageBetweenCursorsC,
            this.MaximumBetweenCursorsC,
            this.Value2C,
            this.maximumValueColumn,
            this.MaximumC,
            this.UnitC,
            this.SegmentC,
            this.thicknessColumn,
            this.styleComboColumn,
            this.FormatC,
            this.formulaColumn,
            this.SamplingRateC,
            this.deviceNameColumn,
            this.IDSymbolC,
            this.GUIDC});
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
            this.ManagedC.HeaderText = "ManagedC";
            this.ManagedC.MinimumWidth = 8;
            this.ManagedC.Name = "ManagedC";
            this.ManagedC.Visible = false;
            this.ManagedC.Width = 150;
            // 
            // ChannelDisplayNameC
            // 
            displayNameCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ChannelDisplayNameC.DefaultCellStyle = displayNameCellStyle;
            this.ChannelDisplayNameC.HeaderText = "ChannelDisplayNameC";
            this.ChannelDisplayNameC.MinimumWidth = 8;
            this.ChannelDisplayNameC.Name = "ChannelDisplayNameC";
            this.ChannelDisplayNameC.ReadOnly = true;
            this.ChannelDisplayNameC.Width = 71;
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
            this.ColorC.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ColorC.HeaderText = "ColorC";
            this.ColorC.MinimumWidth = 8;
            this.ColorC.Name = "ColorC";
            this.ColorC.Width = 30;
            // 
            // VisibleC
            // 
            visibleCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            visibleCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            visibleCellStyle.NullValue = false;
            this.VisibleC.DefaultCellStyle = visibleCellStyle;
            this.VisibleC.HeaderText = "VisibleC";
            this.VisibleC.MinimumWidth = 8;
            this.VisibleC.Name = "VisibleC";
            this.VisibleC.Width = 43;
            // 
            // AxisIsVisibleC
            // 
            axisVisibleCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            axisVisibleCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            axisVisibleCellStyle.NullValue = false;
            this.AxisIsVisibleC.DefaultCellStyle = axisVisibleCellStyle;
            this.AxisIsVisibleC.HeaderText = "AxisIsVisibleC";
            this.AxisIsVisibleC.MinimumWidth = 8;
            this.AxisIsVisibleC.Name = "AxisIsVisibleC";
            this.AxisIsVisibleC.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.AxisIsVisibleC.Width = 48;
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
            this.MinimumValueC.DefaultCellStyle = minimumValueCellStyle;
            this.MinimumValueC.HeaderText = "MinimumValueC";
            this.MinimumValueC.MinimumWidth = 8;
            this.MinimumValueC.Name = "MinimumValueC";
            this.MinimumValueC.ReadOnly = true;
            this.MinimumValueC.Width = 150;
            // 
            // Value1C
            // 
            value1CellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            value1CellStyle.Format = "0.####";
            this.Value1C.DefaultCellStyle = value1CellStyle;
            this.Value1C.HeaderText = "Value1C";
            this.Value1C.MinimumWidth = 40;
            this.Value1C.Name = "Value1C";
            this.Value1C.ReadOnly = true;
            this.Value1C.Width = 65;
            // 
            // MinimumBetweenCursorsC
            // 
            minimumBetweenCursorsCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            minimumBetweenCursorsCellStyle.Format = "0.####";
            this.MinimumBetweenCursorsC.DefaultCellStyle = minimumBetweenCursorsCellStyle;
            this.MinimumBetweenCursorsC.HeaderText = "MinimumBetweenCursorsC";
            this.MinimumBetweenCursorsC.MinimumWidth = 40;
            this.MinimumBetweenCursorsC.Name = "MinimumBetweenCursorsC";
            this.MinimumBetweenCursorsC.ReadOnly = true;
            this.MinimumBetweenCursorsC.Width = 65;
            // 
            // DifferenceC
            // 
            differenceCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            differenceCellStyle.Format = "0.####";
            this.DifferenceC.DefaultCellStyle = differenceCellStyle;
            this.DifferenceC.HeaderText = "DifferenceC";
            this.DifferenceC.MinimumWidth = 40;
            this.DifferenceC.Name = "DifferenceC";
            this.DifferenceC.ReadOnly = true;
            this.DifferenceC.Width = 65;
            // 
            // AverageBetweenCursorsC
            // 
            averageBetweenCursorsCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            averageBetweenCursorsCellStyle.Format = "0.####";
            this.AverageBetweenCursorsC.DefaultCellStyle = averageBetweenCursorsCellStyle;
            this.AverageBetweenCursorsC.HeaderText = "AverageBetweenCursorsC";
            this.AverageBetweenCursorsC.MinimumWidth = 40;
            this.AverageBetweenCursorsC.Name = "AverageBetweenCursorsC";
            this.AverageBetweenCursorsC.ReadOnly = true;
            this.AverageBetweenCursorsC.Width = 65;
            // 
            // MaximumBetweenCursorsC
            // 
            maximumBetweenCursorsCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            maximumBetweenCursorsCellStyle.Format = "0.####";
            this.MaximumBetweenCursorsC.DefaultCellStyle = maximumBetweenCursorsCellStyle;
            this.MaximumBetweenCursorsC.HeaderText = "MaximumBetweenCursorsC";
            this.MaximumBetweenCursorsC.MinimumWidth = 40;
            this.MaximumBetweenCursorsC.Name = "MaximumBetweenCursorsC";
            this.MaximumBetweenCursorsC.ReadOnly = true;
            this.MaximumBetweenCursorsC.Width = 65;
            // 
            // Value2C
            // 
            value2CellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            value2CellStyle.Format = "0.####";
            this.Value2C.DefaultCellStyle = value2CellStyle;
            this.Value2C.HeaderText = "Value2C";
            this.Value2C.MinimumWidth = 40;
            this.Value2C.Name = "Value2C";
            this.Value2C.ReadOnly = true;
            this.Value2C.Width = 65;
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
            this.MaximumC.DefaultCellStyle = maximumCellStyle;
            this.MaximumC.HeaderText = "MaximumC";
            this.MaximumC.MinimumWidth = 40;
            this.MaximumC.Name = "MaximumC";
            this.MaximumC.Width = 65;
            // 
            // UnitC
            // 
            unitCellStyle.BackColor = System.Drawing.Color.WhiteSmoke;
            this.UnitC.DefaultCellStyle = unitCellStyle;
            this.UnitC.HeaderText = "UnitC";
            this.UnitC.MinimumWidth = 50;
            this.UnitC.Name = "UnitC";
            this.UnitC.ReadOnly = true;
            this.UnitC.Width = 51;
            // 
            // SegmentC
            // 
            this.SegmentC.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.SegmentC.HeaderText = "SegmentC";
            this.SegmentC.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.SegmentC.MinimumWidth = 8;
            this.SegmentC.Name = "SegmentC";
            this.SegmentC.Width = 65;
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
            this.FormatC.HeaderText = "FormatC";
            this.FormatC.MinimumWidth = 50;
            this.FormatC.Name = "FormatC";
            this.FormatC.Width = 150;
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
            this.SamplingRateC.DefaultCellStyle = samplingRateCellStyle;
            this.SamplingRateC.HeaderText = "Hz";
            this.SamplingRateC.MinimumWidth = 30;
            this.SamplingRateC.Name = "SamplingRateC";
            this.SamplingRateC.ReadOnly = true;
            this.SamplingRateC.Width = 50;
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
            this.IDSymbolC.DefaultCellStyle = idSymbolCellStyle;
            this.IDSymbolC.HeaderText = "IDSymbolC";
            this.IDSymbolC.MinimumWidth = 8;
            this.IDSymbolC.Name = "IDSymbolC";
            this.IDSymbolC.ReadOnly = true;
            this.IDSymbolC.Visible = false;
            this.IDSymbolC.Width = 150;
            // 
            // GUIDC
            // 
            this.GUIDC.HeaderText = "GUIDC";
            this.GUIDC.MinimumWidth = 8;
            this.GUIDC.Name = "GUIDC";
            this.GUIDC.ReadOnly = true;
            this.GUIDC.Visible = false;
            this.GUIDC.Width = 150;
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
            this.InfoLayoutPanel.Controls.Add(this.dtime, 2, 0);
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
            this.dtime.AutoSize = true;
            this.dtime.BackColor = System.Drawing.Color.Black;
            this.dtime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dtime.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dtime.ForeColor = System.Drawing.Color.White;
            this.dtime.Location = new System.Drawing.Point(321, 0);
            this.dtime.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.dtime.Name = "dtime";
            this.dtime.Size = new System.Drawing.Size(264, 36);
            this.dtime.TabIndex = 1;
            this.dtime.Text = "T2-T1";
            this.dtime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
            this.SplitOrientationButton.Click += new System.EventHandler(this.SplitOrientationButton_Click);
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
            this.channelGridPanel.Controls.Add(this.ChannelListLayout);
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
            this.Load += new System.EventHandler(this.ELVENOChart_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.OnFirstPaint);
            this.Resize += new System.EventHandler(this.OnLayoutChanged);
            this.ChannelListLayout.ResumeLayout(false);
            this.ChannelListLayout.PerformLayout();
            this.detailsToolStrip.ResumeLayout(false);
            this.detailsToolStrip.PerformLayout();
            this.LayoutGroup.ResumeLayout(false);
            this.layoutTablePanel.ResumeLayout(false);
            this.layoutTablePanel.PerformLayout();
            this.SearchLayout.ResumeLayout(false);
            this.SearchLayout.PerformLayout();
            this.footerToolStrip.ResumeLayout(false);
            this.footerToolStrip.PerformLayout();
            this.layoutToolStrip.ResumeLayout(false);
            this.layoutToolStrip.PerformLayout();
            this.GridAndCommonPropertiesPanel.ResumeLayout(false);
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
