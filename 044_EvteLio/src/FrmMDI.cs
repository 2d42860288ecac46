/*
 * Builds the main window of an oscilloscope acquisition tool and tears it down again on close. The
 * constructor sets field defaults, loads the language texts and shared libraries, opens
 * communication, creates the oscilloscope object and the chart, and loads display settings. It
 * then fills the combo lists and the device list, and attaches the change handlers only after
 * that. Closing is refused while the refresh timer runs. Otherwise it disposes the chart, saves
 * settings, closes communication, deletes temporary files and releases the remoting objects. Much
 * of the shared state lives in static ProjectLibrary members that the constructor, the device list
 * and the closing handler all use.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using GallaNor;
using EvteLio.Properties;
using TorriRix;


namespace EvteLio
{
  public partial class FrmMDI : Form
  {
    private double basePeriodValue;
    private bool isFullyLoaded;
    private bool pendingMaximize;
    /// <summary>
    /// Starts at 1 and is replaced by the screen-based multiplier only after library initialisation
    /// succeeds. If initialisation fails, it stays 1 for the lifetime of the form.
    /// </summary>
    private readonly float screenScale;
    /// <summary>
    /// Readonly, so only the constructor can bind it. It is bound to AdvanceProgress only after the
    /// early return for failed library initialisation, so it is null on that path.
    /// </summary>
    private readonly FrmMDI.RefreshCallback refreshCallback;
    private ulong runsStarted;
    private bool autoRestart;
    private Stopwatch elapsedTimer;
    private ulong captureCount;
    private bool isRecording;
    /// <summary>
    /// Created empty in the constructor before InitializeComponent runs, so it is never null once
    /// construction starts.
    /// </summary>
    private List<FrmMDI.CaptureRecord> captureHistory;
    /// <summary>
    /// Per-channel flags keyed by a string. The readonly dictionary starts empty, and entries are
    /// never replaced wholesale, only added or changed.
    /// </summary>
    private readonly Dictionary<string, bool> autoScaleByChannel;
    private bool showChartToolTip;
    private bool yValuesAreInterpolated;
    private bool currentValuesOnChartBackground;
    private bool currentValuesOnBalloon;
    private bool autoSplitPosition;
    private bool applySavedChannelProperties;
    private int cursorCount;
    private int cursorWidth;
    private Color axisGridLineColor;
    private bool showXAxisGridLines;
    private bool showYAxesGridLines;
    private FrmMDI.AcquisitionMode acquisitionMode;
    private bool isAcquiring;
    private System.Windows.Forms.ProgressBar progressBar;
    private ZentaRio.ELVENOChart chart;
    private System.ComponentModel.IContainer components;
    private DevComponents.Editors.ComboItem timeBaseItemFast;
    private DevComponents.Editors.ComboItem timeBaseItemSlow;
    private DevComponents.Editors.ComboItem voltsRangeItem;
    private DevComponents.Editors.ComboItem couplingItem;
    private DevComponents.Editors.ComboItem probeRatioItem;
    private DevComponents.Editors.ComboItem triggerModeItem;
    private DevComponents.Editors.ComboItem triggerLevelItem;
    private DevComponents.Editors.ComboItem triggerSourceItem;
    private DevComponents.Editors.ComboItem averagingItem;
    private DevComponents.Editors.ComboItem displayModeItem;
    private DevComponents.Editors.ComboItem persistenceItem;
    private DevComponents.Editors.ComboItem colorSchemeItem;
    private DevComponents.DotNetBar.Bar mainSettingsBar;
    private DevComponents.DotNetBar.LabelItem DeviceLabel;
    private DevComponents.DotNetBar.ComboBoxItem DeviceList;
    private DevComponents.Editors.ComboItem deviceSelectItemA;
    private DevComponents.Editors.ComboItem deviceSelectItemB;
    private DevComponents.DotNetBar.LabelItem BasePeriodLabel;
    private DevComponents.DotNetBar.TextBoxItem BasePeriod;
    private DevComponents.DotNetBar.LabelItem MultiplierLabel;
    private DevComponents.DotNetBar.ComboBoxItem BasePeriodMultiplier;
    private DevComponents.Editors.ComboItem multiplierItem1;
    private DevComponents.Editors.ComboItem multiplierItem2;
    private DevComponents.Editors.ComboItem multiplierItem3;
    private DevComponents.Editors.ComboItem multiplierItem4;
    private DevComponents.Editors.ComboItem multiplierItem5;
    private DevComponents.Editors.ComboItem multiplierItem6;
    private DevComponents.Editors.ComboItem multiplierItem7;
    private DevComponents.Editors.ComboItem multiplierItem8;
    private DevComponents.Editors.ComboItem multiplierItem9;
    private DevComponents.Editors.ComboItem multiplierItem10;
    private DevComponents.DotNetBar.LabelItem DataPercLabel;
    private DevComponents.DotNetBar.ComboBoxItem DataPercentage;
    private DevComponents.DotNetBar.LabelItem DataPercentageAfterTriggerLabel;
    private DevComponents.DotNetBar.ComboBoxItem DataPercentageAfterTrigger;
    private DevComponents.DotNetBar.SuperGrid.SuperGridControl channelEnablingGrid;
    private DevComponents.DotNetBar.SuperGrid.GridColumn EnabledChannelColumn;
    private DevComponents.DotNetBar.SuperGrid.GridColumn ChannelNameColumn;
    private DevComponents.DotNetBar.Bar activationBar;
    private DevComponents.DotNetBar.LabelItem TriggerTypeLabel;
    private DevComponents.DotNetBar.ComboBoxItem TriggerType;
    private DevComponents.Editors.ComboItem noTriggerItem;
    private DevComponents.Editors.ComboItem risingEdgeItem;
    private DevComponents.Editors.ComboItem fallingEdgeItem;
    private DevComponents.DotNetBar.LabelItem TriggerChannelNameLabel;
    private DevComponents.DotNetBar.LabelItem TriggerVariableValueLabel;
    private DevComponents.DotNetBar.ButtonItem StartStopButton;
    private DevComponents.DotNetBar.ComboBoxItem TriggerChannelNameList;
    private DevComponents.DotNetBar.TextBoxItem TriggerChannelValue;
    private System.Windows.Forms.Panel gridPanel;
    private DevComponents.DotNetBar.ExpandableSplitter gridAndChartExpandableSplitter;
    private System.Windows.Forms.Panel chartPanel;
    private System.ComponentModel.BackgroundWorker acquisitionWorker;
    private System.Windows.Forms.Timer refreshTimer;
    private System.Windows.Forms.TableLayoutPanel chartTableLayout;
    private DevComponents.Editors.ComboItem modeItemA;
    private DevComponents.Editors.ComboItem modeItemB;
    private DevComponents.Editors.ComboItem modeItemC;
    private DevComponents.Editors.ComboItem modeItemD;
    private DevComponents.Editors.ComboItem comboItem22;
    private System.Windows.Forms.ToolStrip mainToolStrip;
    private System.Windows.Forms.ToolStripDropDownButton FileToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem OpenMenu_Quick;
    private System.Windows.Forms.ToolStripMenuItem OpenMenu_Quick_Select_Channels;
    private System.Windows.Forms.ToolStripMenuItem OpenMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
    private System.Windows.Forms.ToolStripMenuItem OpenFileForComparisonMenu_Quick;
    private System.Windows.Forms.ToolStripMenuItem OpenFileForComparisonMenu_Quick_Select_Channels;
    private System.Windows.Forms.ToolStripMenuItem OpenFileForComparisonMenu;
    private System.Windows.Forms.ToolStripMenuItem OffsetMenuGroup;
    private System.Windows.Forms.ToolStripMenuItem offsetValueToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem offsetBetween2XValuesToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem CloseComparisonFileMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
    private System.Windows.Forms.ToolStripMenuItem PrintToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem ExportToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem ExportImage;
    private System.Windows.Forms.ToolStripMenuItem ExportToCsvFileToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem ExportToEBLfileToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem ExportToMDFFileToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem ExportTo2DFormatToolStripMenuItem;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
    private System.Windows.Forms.ToolStripMenuItem ExitToolStripMenuItem;
    private System.Windows.Forms.ToolStripDropDownButton CursorsMenuItem;
    private System.Windows.Forms.ToolStripMenuItem cursor1ToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem cursor2ToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem CursorWidthMenu;
    private System.Windows.Forms.ToolStripMenuItem CursorWidth1;
    private System.Windows.Forms.ToolStripMenuItem CursorWidth3;
    private System.Windows.Forms.ToolStripMenuItem CursorWidth5;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator18;
    private System.Windows.Forms.ToolStripDropDownButton OptionsMenu;
    private System.Windows.Forms.ToolStripMenuItem TTHelpMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
    private System.Windows.Forms.ToolStripMenuItem ValuesOnChartBackgroundMenu;
    private System.Windows.Forms.ToolStripMenuItem ValuesOnBalloonMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
    private System.Windows.Forms.ToolStripMenuItem AutoSplitPositionMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
    private System.Windows.Forms.ToolStripMenuItem ApplySavedChannelPropertiesMenu;
    private System.Windows.Forms.ToolStripMenuItem ClearHistoryMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
    private System.Windows.Forms.ToolStripMenuItem LayoutListManagementMenu;
    private System.Windows.Forms.ToolStripMenuItem FileBasedLayoutListMenu;
    private System.Windows.Forms.ToolStripMenuItem CommonLayoutListMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator14;
    private System.Windows.Forms.ToolStripMenuItem SegmentCountToolStripMenuItem;
    private System.Windows.Forms.ToolStripComboBox SegmentCountCombo;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator11;
    private System.Windows.Forms.ToolStripMenuItem BackgroundColorMenu;
    private System.Windows.Forms.ToolStripMenuItem BlackBackgroundMenu;
    private System.Windows.Forms.ToolStripMenuItem WhiteBackgroundMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator16;
    private System.Windows.Forms.ToolStripMenuItem AxesGridManagementMenu;
    private System.Windows.Forms.ToolStripMenuItem showXAxisGridLinesMenu;
    private System.Windows.Forms.ToolStripMenuItem showYAxesGridLinesMenu;
    private System.Windows.Forms.ToolStripMenuItem axesGridLinesColorMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator12;
    private System.Windows.Forms.ToolStripMenuItem eventToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem eventLineWidth;
    private System.Windows.Forms.ToolStripMenuItem EventWidth1;
    private System.Windows.Forms.ToolStripMenuItem EventWidth3;
    private System.Windows.Forms.ToolStripMenuItem EventWidth5;
    private System.Windows.Forms.ToolStripMenuItem eventLinePattern;
    private System.Windows.Forms.ToolStripMenuItem eventSolidLine;
    private System.Windows.Forms.ToolStripMenuItem eventDashLine;
    private System.Windows.Forms.ToolStripMenuItem eventDashDotLine;
    private System.Windows.Forms.ToolStripMenuItem eventDotLine;
    private System.Windows.Forms.ToolStripMenuItem eventSmallDotLine;
    private System.Windows.Forms.ToolStripMenuItem eventLineColor;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
    private System.Windows.Forms.ToolStripMenuItem showEventOffset;
    private System.Windows.Forms.ToolStripMenuItem showEventIndex;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator15;
    private System.Windows.Forms.ToolStripMenuItem BandsVisibility;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
    private System.Windows.Forms.ToolStripMenuItem UserInteractionWhileOpeningFilesMenuItem;
    private System.Windows.Forms.ToolStripMenuItem AutomaticallyDeleteDuplicateChannelsMenuItem;
    private System.Windows.Forms.ToolStripMenuItem AskTheUserWhetherToShowDuplicateChannelsMenuItem;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator17;
    private System.Windows.Forms.ToolStripMenuItem dateAxisToolStripMenuItem;
    private System.Windows.Forms.ToolStripButton ZoomOutToolStripMenuItem;
    private System.Windows.Forms.ToolStripButton pz;
    private DevComponents.DotNetBar.LabelItem labelCounter;
    private DevComponents.DotNetBar.LabelItem labelPeriod;
    private DevComponents.DotNetBar.SuperGrid.GridColumn AutoScaleColumn;
    private DevComponents.DotNetBar.ButtonItem RefreshButton;
    private DevComponents.DotNetBar.LabelItem separator1;
    private DevComponents.DotNetBar.ButtonItem AboutButton;
    private System.Windows.Forms.SplitContainer ChannelList_History_Splitter;
    private DevComponents.DotNetBar.SuperGrid.SuperGridControl history;
    private DevComponents.DotNetBar.SuperGrid.GridColumn IndexColumn;
    private DevComponents.DotNetBar.SuperGrid.GridColumn DateAndTimeColumn;
    private DevComponents.DotNetBar.SuperGrid.GridColumn ChartColumn;
    private DevComponents.DotNetBar.LabelItem InfoMessage;
    private System.ComponentModel.BackgroundWorker bgW;
    private DevComponents.DotNetBar.ButtonItem SingleRunButton;
    private DevComponents.DotNetBar.CircularProgressItem downloadingProgressCircle;
    private DevComponents.DotNetBar.CircularProgressItem showingProgressCircle;
    private DevComponents.DotNetBar.ButtonItem ReloadDataButton;
    private DevComponents.DotNetBar.Bar HistoryBar;
    private DevComponents.DotNetBar.ButtonItem ExportItem;
    private DevComponents.DotNetBar.ButtonItem ExportMDF;
    private DevComponents.DotNetBar.ButtonItem ExportCSV;
    private DevComponents.DotNetBar.LabelItem separatorP;
    private DevComponents.DotNetBar.LabelItem FilePrefixLabel;
    private DevComponents.DotNetBar.TextBoxItem PrefixBox;
    private DevComponents.DotNetBar.SuperGrid.GridColumn ChannelDisplayNameColumn;
    private System.Windows.Forms.TableLayoutPanel historyLayout;
    private System.Windows.Forms.Timer messageTimer;
    private DevComponents.Editors.ComboItem multiplierItem25;
    private DevComponents.Editors.ComboItem multiplierItem50;
    private DevComponents.Editors.ComboItem multiplierItem100;
    private System.Windows.Forms.ToolStripMenuItem YValuesAreInterpolated;

    /// <summary>
    /// Reports through result whether construction completed. On failed library initialisation,
    /// result becomes false and the constructor returns right after InitializeComponent and the
    /// language setup. On that path no communication is opened, no chart is created, no handlers
    /// are attached and messageTimer is not enabled here.
    /// </summary>
    public FrmMDI(out bool result)
    {
      // Defaults are set before InitializeComponent, so they are already in place for anything the
      // designer code triggers. screenScale holds 1 until the screen multiplier is known.
      this.screenScale = 1f;
      this.captureHistory = new List<FrmMDI.CaptureRecord>();
      this.autoScaleByChannel = new Dictionary<string, bool>();
      this.yValuesAreInterpolated = true;
      this.autoSplitPosition = true;
      this.applySavedChannelProperties = true;
      this.cursorCount = 1;
      this.cursorWidth = 1;
      this.axisGridLineColor = Color.LightGray;
      this.showXAxisGridLines = true;
      this.showYAxesGridLines = true;
      // Assumed true, and cleared only when the shared libraries fail to initialise.
      result = true;
      this.InitializeComponent();
      // The language dictionary must be loaded before the per-form texts and ApplyMenuTexts below
      // can look entries up in it.
      LanguageAndUIStaticClass.IndividuaLingua(-1);
      LanguageAndUIStaticClass.InizializzaDizionario(ProjectLibrary.MENU_SDB);
      // The libraries are initialised with this form's assembly. Failure aborts the rest of
      // construction.
      if (!ProjectLibrary.InitECTLibraries(base.GetType().Assembly))
      {
        result = false;
        return;
      }
      // Must come before MacroCaricaLinguaForm, because that call takes the scale as an argument.
      this.screenScale = TorriRix.ScreenInfo.GetScreenBasedMultiplier(this);
      LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, base.Name, false, this.screenScale);
      // The flag is set to 1 only when the main menu module is running. pendingMaximize becomes
      // true on both branches.
      if (!ProcessAndWindowModule.MainManuModuleIsNOTRunning())
      {
        ProjectLibrary.extern_pending_notify_flag = 1;
        this.pendingMaximize = true;
      }
      else
      {
        this.pendingMaximize = true;
      }
      // Runs after the language has been loaded so that menu captions use the loaded dictionary.
      this.ApplyMenuTexts();
      // Restores the export file prefix saved from the previous session.
      this.PrefixBox.Text = Settings.Default.filePrefix;
      // Communication is opened before the oscilloscope object and the chart are created.
      // OnFormClosing closes it again with ChiudiComunicazione.
      ProjectLibrary.ApriComunicazione();
      ProjectLibrary.MyOscilloscope = new OscilloscopeClass();
      // The chart goes into column 0, row 1 of chartTableLayout. OnFormClosing disposes it from
      // the same cell, so both coordinates must change together.
      CreateChartControl(this.chartTableLayout, 0, 1);
      // Display settings are loaded after the chart exists, and the chart status is updated from
      // them.
      this.LoadDisplaySettings();
      this.UpdateChartStatus();
      // Moves the flag from 1 to 2 only after the chart and display settings are ready. If the
      // branch above never set it to 1, it is left unchanged.
      if (ProjectLibrary.extern_pending_notify_flag == 1)
      {
        ProjectLibrary.extern_pending_notify_flag = 2;
      }
      this.refreshCallback = new RefreshCallback(this.AdvanceProgress);
      ((GridContainer)this.history.PrimaryGrid).Rows.Clear();
      this.ExportItem.Enabled = false;
      // Order matters. The lists are filled and the default state loaded before handlers are
      // attached, so filling them does not fire OnTriggerChanged, DataPercentage_SelectedIndexChanged and the
      // others.
      this.PopulateComboItems();
      this.LoadDefaultState();
      this.SubscribeControlEvents();
      // Enabled last, after every handler is attached, so its ticks never see a half-built form.
      this.messageTimer.Enabled = true;
    }

    /// <summary>
    /// Attaches seven change handlers. C# events add a handler once per call, so calling this twice
    /// without UnsubscribeControlEvents makes every handler fire twice per change.
    /// </summary>
    private void SubscribeControlEvents()
    {
      this.TriggerType.SelectedIndexChanged += this.OnTriggerChanged;
      this.TriggerChannelNameList.SelectedIndexChanged += this.TriggerChannelNameList_SelectedIndexChanged;
      this.TriggerChannelValue.TextChanged += this.TriggerChannelValue_TextChanged;
      this.BasePeriodMultiplier.SelectedIndexChanged += this.BasePeriodMultiplier_SelectedIndexChanged;
      this.DataPercentage.SelectedIndexChanged += this.DataPercentage_SelectedIndexChanged;
      this.DataPercentageAfterTrigger.SelectedIndexChanged += this.DataPercentageAfterTrigger_SelectedIndexChanged;
      this.channelEnablingGrid.CellValueChanged += this.OnChannelGridCellValueChanged;
    }

    /// <summary>
    /// Detaches the same seven handlers that SubscribeControlEvents attaches. Removing a handler
    /// that is not attached is a no-op in C#, so an extra call does no harm.
    /// </summary>
    private void UnsubscribeControlEvents()
    {
      this.TriggerType.SelectedIndexChanged -= this.OnTriggerChanged;
      this.TriggerChannelNameList.SelectedIndexChanged -= this.TriggerChannelNameList_SelectedIndexChanged;
      this.TriggerChannelValue.TextChanged -= this.TriggerChannelValue_TextChanged;
      this.BasePeriodMultiplier.SelectedIndexChanged -= this.BasePeriodMultiplier_SelectedIndexChanged;
      this.DataPercentage.SelectedIndexChanged -= this.DataPercentage_SelectedIndexChanged;
      this.DataPercentageAfterTrigger.SelectedIndexChanged -= this.DataPercentageAfterTrigger_SelectedIndexChanged;
      this.channelEnablingGrid.CellValueChanged -= this.OnChannelGridCellValueChanged;
    }

    /// <summary>
    /// The chart configuration is loaded first, so that the start button is refreshed against the
    /// loaded state.
    /// </summary>
    private void LoadDefaultState()
    {
      this.LoadChartConfiguration();
      this.RefreshStartButton();
    }

    /// <summary>
    /// Fills DataPercentage with "1" followed by "10" to "100" in steps of ten, which gives 11
    /// entries. DataPercentageAfterTrigger is cleared and receives only "10" to "100", 10 entries.
    /// The device list is then rebuilt.
    /// </summary>
    private void PopulateComboItems()
    {
      this.DataPercentage.Items.Add("1");
      // percentage takes the values 10, 20, …, 100: ten passes, with the bound 100 included.
      for (int percentage = 10; percentage <= 100; percentage += 10)
        this.DataPercentage.Items.Add(percentage.ToString());
      this.DataPercentageAfterTrigger.Items.Clear();
      for (int percentage = 10; percentage <= 100; percentage += 10)
        this.DataPercentageAfterTrigger.Items.Add(percentage.ToString());
      // Both flags are reset before PopulateDeviceList ends in ChooseDevice, so device selection
      // starts from an unset, unloaded state.
      ProjectLibrary.deviceIsSet = false;
      ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
      this.PopulateDeviceList();
    }

    /// <summary>
    /// Restores the splitter layout that OnFormClosing saves. Only the grid panel width comes from
    /// settings, and its height is kept as it is.
    /// </summary>
    private void RestoreGridLayout(object sender, EventArgs e)
    {
      Size size = this.gridPanel.Size;
      size.Width = Settings.Default.gridAndChartSliptter_SplitterDistance;
      this.gridPanel.Size = size;
      this.gridAndChartExpandableSplitter.Expanded = Settings.Default.gridPanelIsExpanded;
    }

    /// <summary>
    /// Closing is cancelled while the refresh timer is enabled, so the form stays open until
    /// refreshing stops. After that, the chart is disposed before settings are saved and
    /// communication is closed.
    /// </summary>
    private void OnFormClosing(object sender, FormClosingEventArgs e)
    {
      if (this.refreshTimer.Enabled)
      {
        e.Cancel = true;
        return;
      }
      this.DisposeChartControl(this.chartTableLayout, 0, 1);
      this.SaveSettings();
      ProjectLibrary.ChiudiComunicazione();
      // These two values are written into Settings.Default before the Save call below, so they are
      // persisted together with the other settings.
      Settings.Default.gridPanelIsExpanded = this.gridAndChartExpandableSplitter.Expanded;
      Settings.Default.gridAndChartSliptter_SplitterDistance = this.gridPanel.Size.Width;
      Settings.Default.Save();
      // Deletes temporary files created since the program's recorded start time.
      TorriRix.FileSystem.DeleteTemporaryFilesSinceDate(OscilloscopeLauncher.Program.StartTime);
      // Each remoting step has its own try block, so an exception in one step does not skip the
      // ones after it, and nothing thrown here escapes the closing handler.
      try
      {
        ProjectLibrary.MyRemoteDatabaseManagementStartStopObj.EndRemoting();
      }
      catch
      {
      }
      try
      {
        ProjectLibrary.MyRemoteDatabaseManagementStartStopObj.Dispose();
      }
      catch
      {
      }
      try
      {
        ProjectLibrary.MyRemoteDatabaseManagementStartStopObj = null;
      }
      catch
      {
      }
      // The same end, dispose and clear sequence is repeated for the agent object, followed by
      // clearing its interface reference.
      try
      {
        ProjectLibrary.MyRemotable32AgentStartStopObj.EndRemoting();
      }
      catch
      {
      }
      try
      {
        ProjectLibrary.MyRemotable32AgentStartStopObj.Dispose();
      }
      catch
      {
      }
      try
      {
        ProjectLibrary.MyRemotable32AgentStartStopObj = null;
      }
      catch
      {
      }
      try
      {
        ProjectLibrary.MyRemotable32AgentInterfaceObj = null;
      }
      catch
      {
      }
    }

    /// <summary>
    /// Rebuilds the device combo with the control disabled, so the user cannot pick while items are
    /// being replaced. It preselects the saved device, or the first one, and finally hands over to
    /// ChooseDevice.
    /// </summary>
    private void PopulateDeviceList()
    {
      this.DeviceList.Enabled = false;
      this.DeviceList.Text = "";
      this.DeviceList.Items.Clear();
      this.DeviceList.Text = "";
      // The registry value, trimmed and upper-cased, serves only as the default if no saved
      // setting exists.
      string deviceBaseName = ProjectLibrary.ECTSharedDataClassObj.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper();
      // Reads key DeviceBaseName from section OscilloscopeConfiguration, falling back to the
      // registry name read above.
      string savedDeviceName = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", deviceBaseName).settingValue;
      DataTable deviceTable = ProjectLibrary.ECTSharedDataClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(ProjectLibrary.MyRemoteDeviceManagementInterfaceObj, ProjectLibrary.MyRemotable32AgentInterfaceObj, ProjectLibrary.MyAlterParameter, "ECT Oscilloscope", false, false, false);
      // Walks every row from 0 to Count − 1. An empty table adds nothing and leaves Text empty.
      for (int i = 0; i <= deviceTable.Rows.Count - 1; i += 1)
      {
        // && binds tighter than ||, so a row passes when ChildrenCount is 0, or when it is
        // negative and Main is true. For example, 0 passes, 2 fails, −1 with Main false fails, and
        // −1 with Main true passes.
        if (Convert.ToInt32(deviceTable.Rows[i]["ChildrenCount"]) == 0 || Convert.ToInt32(deviceTable.Rows[i]["ChildrenCount"]) < 0 && Convert.ToBoolean(deviceTable.Rows[i]["Main"]))
        {
          string deviceFriendlyName = Convert.ToString(deviceTable.Rows[i]["DeviceName"]);
          // Rows with an empty name are skipped, so they never appear in the list.
          if (deviceFriendlyName != "")
          {
            int originalDeviceIndex = Convert.ToInt32(deviceTable.Rows[i]["OriginalDeviceIndex"]);
            // A row is listed only when DtbHaOscilloscopio returns true for its original device
            // index.
            if (ProjectLibrary.ECTSharedDataClassObj.DtbHaOscilloscopio(originalDeviceIndex))
            {
              this.DeviceList.Items.Add(deviceFriendlyName);
              // Both sides are trimmed and upper-cased, so "dev1 " matches "DEV1". If several
              // items match, the last one wins, because each match overwrites Text.
              if (deviceFriendlyName.ToUpper().Trim() == savedDeviceName.ToUpper().Trim())
                this.DeviceList.Text = deviceFriendlyName;
            }
          }
        }
      }
      // With no saved match, the first listed device is selected. If nothing was listed, Text
      // stays empty.
      if (this.DeviceList.Items.Count > 0 && this.DeviceList.Text == "")
        this.DeviceList.Text = this.DeviceList.Items[0].ToString();
      // Re-enabled and passed to ChooseDevice even when the list is empty, so ChooseDevice always
      // runs at the end of a rebuild.
      this.DeviceList.Enabled = true;
      this.ChooseDevice();
    }
  }
}
