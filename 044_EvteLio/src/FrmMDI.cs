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
    private double scanProgress;
    private bool isAcquiring;
    private bool pendingMaximize;
    private readonly float screenScale;
    private readonly FrmMDI.RefreshCallback refreshCallback;
    private ulong elapsedTicks;
    private bool autoRestart;
    private Stopwatch elapsedTimer;
    private ulong lastSampleTicks;
    private bool isRecording;
    private List<FrmMDI.CaptureRecord> captureHistory;
    private readonly Dictionary<string, bool> autoScaleByChannel;
    private bool isTriggered;
    private bool autoScaleEnabled;
    private bool isCalibrated;
    private bool showGrid;
    private bool showLegend;
    private bool showMarkers;
    private int selectedChannelIndex;
    private int selectedTimebaseIndex;
    private Color chartBackColor;
    private bool isGridVisible;
    private bool isAutoRangeEnabled;
    private FrmMDI.AcquisitionMode acquisitionMode;
    private bool isAcquiring2;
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
    private DevComponents.DotNetBar.Bar settingsBar;
    private DevComponents.DotNetBar.LabelItem settingsLabel;
    private DevComponents.DotNetBar.ComboBoxItem configItem;
    private DevComponents.Editors.ComboItem deviceSelectItemA;
    private DevComponents.Editors.ComboItem deviceSelectItemB;
    private DevComponents.DotNetBar.LabelItem fileNameLabel;
    private DevComponents.DotNetBar.TextBoxItem filePrefixBox;
    private DevComponents.DotNetBar.LabelItem filePrefixLabel;
    private DevComponents.DotNetBar.ComboBoxItem basePeriodItem;
    private DevComponents.Editors.ComboItem channelOneItem;
    private DevComponents.Editors.ComboItem channelTwoItem;
    private DevComponents.Editors.ComboItem channelThreeItem;
    private DevComponents.Editors.ComboItem channelFourItem;
    private DevComponents.Editors.ComboItem sampleRateItemA;
    private DevComponents.Editors.ComboItem sampleRateItemB;
    private DevComponents.Editors.ComboItem sampleRateItemC;
    private DevComponents.Editors.ComboItem sampleRateItemD;
    private DevComponents.Editors.ComboItem sampleRateItemE;
    private DevComponents.Editors.ComboItem sampleRateItemF;
    private DevComponents.DotNetBar.LabelItem sampleRateLabel;
    private DevComponents.DotNetBar.ComboBoxItem dataPercentageItem;
    private DevComponents.DotNetBar.LabelItem DataPercentageAfterTriggerLabel;
    private DevComponents.DotNetBar.ComboBoxItem dataPercentageAfterTriggerItem;
    private DevComponents.DotNetBar.SuperGrid.SuperGridControl channelGrid;
    private DevComponents.DotNetBar.SuperGrid.GridColumn timeColumn;
    private DevComponents.DotNetBar.SuperGrid.GridColumn valueColumn;
    private DevComponents.DotNetBar.Bar toolBar;
    private DevComponents.DotNetBar.LabelItem TriggerTypeLabel;
    private DevComponents.DotNetBar.ComboBoxItem channelCountItem;
    private DevComponents.Editors.ComboItem unitItemA;
    private DevComponents.Editors.ComboItem unitItemB;
    private DevComponents.Editors.ComboItem unitItemC;
    private DevComponents.DotNetBar.LabelItem unitLabel;
    private DevComponents.DotNetBar.LabelItem zoomLabel;
    private DevComponents.DotNetBar.ButtonItem startStopButton;
    private DevComponents.DotNetBar.ComboBoxItem sideItem;
    private DevComponents.DotNetBar.TextBoxItem noteTextItem;
    private System.Windows.Forms.Panel gridPanel;
    private DevComponents.DotNetBar.ExpandableSplitter gridSplitter;
    private System.Windows.Forms.Panel chartPanel;
    private System.ComponentModel.BackgroundWorker acquisitionWorker;
    private System.Windows.Forms.Timer refreshTimer;
    private System.Windows.Forms.TableLayoutPanel mainLayout;
    private DevComponents.Editors.ComboItem modeItemA;
    private DevComponents.Editors.ComboItem modeItemB;
    private DevComponents.Editors.ComboItem modeItemC;
    private DevComponents.Editors.ComboItem modeItemD;
    private DevComponents.Editors.ComboItem comboItem22;
    private System.Windows.Forms.ToolStrip mainToolStrip;
    private System.Windows.Forms.ToolStripDropDownButton fileMenuButton;
    private System.Windows.Forms.ToolStripMenuItem openMenuItem;
    private System.Windows.Forms.ToolStripMenuItem saveMenuItem;
    private System.Windows.Forms.ToolStripMenuItem saveAsMenuItem;
    private System.Windows.Forms.ToolStripSeparator fileSeparatorA;
    private System.Windows.Forms.ToolStripMenuItem printMenuItem;
    private System.Windows.Forms.ToolStripMenuItem printPreviewMenuItem;
    private System.Windows.Forms.ToolStripMenuItem recentFilesMenuItem;
    private System.Windows.Forms.ToolStripMenuItem exportMenuItem;
    private System.Windows.Forms.ToolStripMenuItem importMenuItem;
    private System.Windows.Forms.ToolStripMenuItem copyMenuItem;
    private System.Windows.Forms.ToolStripMenuItem pasteMenuItem;
    private System.Windows.Forms.ToolStripSeparator editSeparatorA;
    private System.Windows.Forms.ToolStripMenuItem undoMenuItem;
    private System.Windows.Forms.ToolStripMenuItem redoMenuItem;
    private System.Windows.Forms.ToolStripMenuItem selectAllMenuItem;
    private System.Windows.Forms.ToolStripMenuItem clearMenuItem;
    private System.Windows.Forms.ToolStripMenuItem viewMenuItem;
    private System.Windows.Forms.ToolStripMenuItem zoomInMenuItem;
    private System.Windows.Forms.ToolStripMenuItem zoomOutMenuItem;
    private System.Windows.Forms.ToolStripMenuItem fitToWindowMenuItem;
    private System.Windows.Forms.ToolStripSeparator viewSeparatorA;
    private System.Windows.Forms.ToolStripMenuItem gridMenuItem;
    private System.Windows.Forms.ToolStripDropDownButton instrumentMenuButton;
    private System.Windows.Forms.ToolStripMenuItem connectMenuItem;
    private System.Windows.Forms.ToolStripMenuItem disconnectMenuItem;
    private System.Windows.Forms.ToolStripMenuItem autoSetupMenuItem;
    private System.Windows.Forms.ToolStripMenuItem runMenuItem;
    private System.Windows.Forms.ToolStripMenuItem stopMenuItem;
    private System.Windows.Forms.ToolStripMenuItem singleMenuItem;
    private System.Windows.Forms.ToolStripSeparator instrumentSeparatorA;
    private System.Windows.Forms.ToolStripDropDownButton helpMenuButton;
    private System.Windows.Forms.ToolStripMenuItem aboutMenuItem;
    private System.Windows.Forms.ToolStripSeparator helpSeparatorA;
    private System.Windows.Forms.ToolStripMenuItem helpTopicsMenuItem;
    private System.Windows.Forms.ToolStripMenuItem updateMenuItem;
    private System.Windows.Forms.ToolStripSeparator helpSeparatorB;
    private System.Windows.Forms.ToolStripMenuItem AutoSplitPositionMenu;
    private System.Windows.Forms.ToolStripSeparator helpSeparatorC;
    private System.Windows.Forms.ToolStripMenuItem licenseMenuItem;
    private System.Windows.Forms.ToolStripMenuItem supportMenuItem;
    private System.Windows.Forms.ToolStripSeparator toolsSeparatorA;
    private System.Windows.Forms.ToolStripMenuItem optionsMenuItem;
    private System.Windows.Forms.ToolStripMenuItem preferencesMenuItem;
    private System.Windows.Forms.ToolStripMenuItem CommonLayoutListMenu;
    private System.Windows.Forms.ToolStripSeparator toolsSeparatorB;
    private System.Windows.Forms.ToolStripMenuItem logMenuItem;
    private System.Windows.Forms.ToolStripComboBox languageComboBox;
    private System.Windows.Forms.ToolStripSeparator languageSeparator;
    private System.Windows.Forms.ToolStripMenuItem networkMenuItem;
    private System.Windows.Forms.ToolStripMenuItem BlackBackgroundMenu;
    private System.Windows.Forms.ToolStripMenuItem WhiteBackgroundMenu;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator16;
    private System.Windows.Forms.ToolStripMenuItem proxyMenuItem;
    private System.Windows.Forms.ToolStripMenuItem timeoutMenuItem;
    private System.Windows.Forms.ToolStripMenuItem retryMenuItem;
    private System.Windows.Forms.ToolStripMenuItem resetMenuItem;
    private System.Windows.Forms.ToolStripSeparator resetSeparator;
    private System.Windows.Forms.ToolStripMenuItem calibrationMenuItem;
    private System.Windows.Forms.ToolStripMenuItem probeCalMenuItem;
    private System.Windows.Forms.ToolStripMenuItem offsetMenuItem;
    private System.Windows.Forms.ToolStripMenuItem gainMenuItem;
    private System.Windows.Forms.ToolStripMenuItem skewMenuItem;
    private System.Windows.Forms.ToolStripMenuItem deskewMenuItem;
    private System.Windows.Forms.ToolStripMenuItem testMenuItem;
    private System.Windows.Forms.ToolStripMenuItem diagnosticsMenuItem;
    private System.Windows.Forms.ToolStripMenuItem selfTestMenuItem;
    private System.Windows.Forms.ToolStripMenuItem firmwareMenuItem;
    private System.Windows.Forms.ToolStripMenuItem upgradeMenuItem;
    private System.Windows.Forms.ToolStripMenuItem backupMenuItem;
    private System.Windows.Forms.ToolStripSeparator backupSeparator;
    private System.Windows.Forms.ToolStripMenuItem restoreMenuItem;
    private System.Windows.Forms.ToolStripMenuItem importSettingsMenuItem;
    private System.Windows.Forms.ToolStripSeparator exportSeparator;
    private System.Windows.Forms.ToolStripMenuItem exportSettingsMenuItem;
    private System.Windows.Forms.ToolStripSeparator windowSeparatorA;
    private System.Windows.Forms.ToolStripMenuItem windowMenuItem;
    private System.Windows.Forms.ToolStripMenuItem cascadeMenuItem;
    private System.Windows.Forms.ToolStripMenuItem tileMenuItem;
    private System.Windows.Forms.ToolStripSeparator windowSeparatorB;
    private System.Windows.Forms.ToolStripMenuItem closeAllMenuItem;
    private System.Windows.Forms.ToolStripButton runToolButton;
    private System.Windows.Forms.ToolStripButton stopToolButton;
    private DevComponents.DotNetBar.LabelItem countLabel2;
    private DevComponents.DotNetBar.LabelItem statusLabelB;
    private DevComponents.DotNetBar.SuperGrid.GridColumn nameColumn;
    private DevComponents.DotNetBar.ButtonItem addButton;
    private DevComponents.DotNetBar.LabelItem countLabel;
    private DevComponents.DotNetBar.ButtonItem removeButton;
    private System.Windows.Forms.SplitContainer resultsSplitter;
    private DevComponents.DotNetBar.SuperGrid.SuperGridControl fileGrid;
    private DevComponents.DotNetBar.SuperGrid.GridColumn firstColumn;
    private DevComponents.DotNetBar.SuperGrid.GridColumn dateColumn;
    private DevComponents.DotNetBar.SuperGrid.GridColumn thirdColumn;
    private DevComponents.DotNetBar.LabelItem progressLabel;
    private System.ComponentModel.BackgroundWorker bgW;
    private DevComponents.DotNetBar.ButtonItem connectButton;
    private DevComponents.DotNetBar.CircularProgressItem progressItem;
    private DevComponents.DotNetBar.CircularProgressItem spinnerB;
    private DevComponents.DotNetBar.ButtonItem cancelButton;
    private DevComponents.DotNetBar.Bar actionBar;
    private DevComponents.DotNetBar.ButtonItem clearHistoryItem;
    private DevComponents.DotNetBar.ButtonItem stopButton;
    private DevComponents.DotNetBar.ButtonItem clearButton;
    private DevComponents.DotNetBar.LabelItem deviceLabel;
    private DevComponents.DotNetBar.LabelItem timeLabel;
    private DevComponents.DotNetBar.TextBoxItem filePrefixItem;
    private DevComponents.DotNetBar.SuperGrid.GridColumn dateColumn2;
    private System.Windows.Forms.TableLayoutPanel footerLayout;
    private System.Windows.Forms.Timer messageTimer;
    private DevComponents.Editors.ComboItem bandwidthItemA;
    private DevComponents.Editors.ComboItem bandwidthItemB;
    private DevComponents.Editors.ComboItem bandwidthItemC;
    private System.Windows.Forms.ToolStripMenuItem contextMenuItem;

    /// <summary>
    /// Returns false through result when the ECT libraries fail to initialise. The constructor then
    /// stops early, leaving chart, communication, callback and combo lists unset, so the caller
    /// must check result before showing the form.
    /// </summary>
    public FrmMDI(out bool result)
    {
      // Neutral scale factor until the screen-based multiplier can be read after library
      // initialisation.
      this.screenScale = 1f;
      this.captureHistory = new List<FrmMDI.CaptureRecord>();
      this.autoScaleByChannel = new Dictionary<string, bool>();
      this.autoScaleEnabled = true;
      this.showLegend = true;
      this.showMarkers = true;
      // Index 1, not 0, is the starting selection for both channel and timebase.
      this.selectedChannelIndex = 1;
      this.selectedTimebaseIndex = 1;
      this.chartBackColor = Color.LightGray;
      this.isGridVisible = true;
      this.isAutoRangeEnabled = true;
      // Assumed success; only the library initialisation check below sets it back to false.
      result = true;
      this.InitializeComponent();
      // Language detection and the dictionary must be loaded before MacroCaricaLinguaForm
      // translates the form, and before ApplyMenuTexts.
      LanguageAndUIStaticClass.IndividuaLingua(-1);
      LanguageAndUIStaticClass.InizializzaDizionario(ProjectLibrary.MENU_SDB);
      // The screen multiplier, the language pass and communication all depend on these libraries,
      // so nothing after this runs if they fail.
      if (!ProjectLibrary.InitECTLibraries(base.GetType().Assembly))
      {
        result = false;
        return;
      }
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
      // Runs after the language pass so the menu texts use the loaded dictionary.
      this.ApplyMenuTexts();
      this.filePrefixItem.Text = Settings.Default.filePrefix;
      // Communication is opened and the oscilloscope object created before the chart and display
      // settings that may use them.
      ProjectLibrary.ApriComunicazione();
      ProjectLibrary.MyOscilloscope = new OscilloscopeClass();
      CreateChartControl(this.mainLayout, 0, 1);
      this.LoadDisplaySettings();
      this.UpdateChartStatus();
      // Moves the flag from 1 to 2 once the chart and display state are ready. A flag left at 0 is
      // not changed.
      if (ProjectLibrary.extern_pending_notify_flag == 1)
      {
        ProjectLibrary.extern_pending_notify_flag = 2;
      }
      // Delegate kept for marshalling progress updates to AdvanceProgress.
      this.refreshCallback = new RefreshCallback(this.AdvanceProgress);
      ((GridContainer)this.fileGrid.PrimaryGrid).Rows.Clear();
      // Starts disabled because the file history grid was just emptied.
      this.clearHistoryItem.Enabled = false;
      // Order matters. The lists are filled and the default state loaded before handlers are
      // attached, so filling them does not fire OnTriggerChanged, OnChannelGridReload and the
      // others.
      this.PopulateComboItems();
      this.LoadDefaultState();
      this.SubscribeControlEvents();
      // Enabled last, once every control it might touch exists.
      this.messageTimer.Enabled = true;
    }

    /// <summary>
    /// Each handler here must have a matching removal in UnsubscribeControlEvents. Otherwise a
    /// detach and reattach cycle leaves a handler attached twice and it fires twice.
    /// </summary>
    private void SubscribeControlEvents()
    {
      this.channelCountItem.SelectedIndexChanged += this.OnTriggerChanged;
      this.sideItem.SelectedIndexChanged += this.OnPeriodChanged;
      this.noteTextItem.TextChanged += this.OnDataValueChanged;
      this.basePeriodItem.SelectedIndexChanged += this.OnChannelGridRefresh;
      this.dataPercentageItem.SelectedIndexChanged += this.OnChannelGridReload;
      this.dataPercentageAfterTriggerItem.SelectedIndexChanged += this.OnChannelGridUpdate;
      this.channelGrid.CellValueChanged += this.OnChannelGridCellValueChanged;
    }

    /// <summary>
    /// Mirror of SubscribeControlEvents. Use it around code that changes these controls without
    /// triggering their handlers.
    /// </summary>
    private void UnsubscribeControlEvents()
    {
      this.channelCountItem.SelectedIndexChanged -= this.OnTriggerChanged;
      this.sideItem.SelectedIndexChanged -= this.OnPeriodChanged;
      this.noteTextItem.TextChanged -= this.OnDataValueChanged;
      this.basePeriodItem.SelectedIndexChanged -= this.OnChannelGridRefresh;
      this.dataPercentageItem.SelectedIndexChanged -= this.OnChannelGridReload;
      this.dataPercentageAfterTriggerItem.SelectedIndexChanged -= this.OnChannelGridUpdate;
      this.channelGrid.CellValueChanged -= this.OnChannelGridCellValueChanged;
    }

    private void LoadDefaultState()
    {
      this.LoadChartConfiguration();
      this.RefreshStartButton();
    }

    /// <summary>
    /// The data percentage list is not cleared first. It gets "1" followed by 10 to 100 in steps of
    /// 10, which is 11 entries. The after-trigger list is cleared and gets only the 10 entries from
    /// 10 to 100.
    /// </summary>
    private void PopulateComboItems()
    {
      this.dataPercentageItem.Items.Add("1");
      for (int percentage = 10; percentage <= 100; percentage += 10)
        this.dataPercentageItem.Items.Add(percentage.ToString());
      this.dataPercentageAfterTriggerItem.Items.Clear();
      for (int percentage = 10; percentage <= 100; percentage += 10)
        this.dataPercentageAfterTriggerItem.Items.Add(percentage.ToString());
      // Both flags are reset before the device list is rebuilt, because PopulateDeviceList ends by
      // calling ChooseDevice.
      ProjectLibrary.deviceIsSet = false;
      ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
      this.PopulateDeviceList();
    }

    /// <summary>
    /// Restores the panel width and the expanded state saved by OnFormClosing.
    /// </summary>
    private void RestoreGridLayout(object sender, EventArgs e)
    {
      Size size = this.gridPanel.Size;
      size.Width = Settings.Default.gridAndChartSliptter_SplitterDistance;
      this.gridPanel.Size = size;
      this.gridSplitter.Expanded = Settings.Default.gridPanelIsExpanded;
    }

    /// <summary>
    /// Closing is refused while refreshTimer is running. The user must stop acquisition first.
    /// </summary>
    private void OnFormClosing(object sender, FormClosingEventArgs e)
    {
      if (this.refreshTimer.Enabled)
      {
        e.Cancel = true;
        return;
      }
      // The chart is released before settings are saved and communication is closed.
      this.DisposeChartControl(this.mainLayout, 0, 1);
      this.SaveSettings();
      ProjectLibrary.ChiudiComunicazione();
      // The splitter state is read here, while the controls still exist, and is reloaded by
      // RestoreGridLayout.
      Settings.Default.gridPanelIsExpanded = this.gridSplitter.Expanded;
      Settings.Default.gridAndChartSliptter_SplitterDistance = this.gridPanel.Size.Width;
      Settings.Default.Save();
      // Only temporary files dated from this program's start time are removed.
      TorriRix.FileSystem.DeleteTemporaryFilesSinceDate(OscilloscopeLauncher.Program.StartTime);
      // Every teardown step for the remote objects has its own empty catch. One failing or null
      // object does not stop the rest, and the reference is cleared even if EndRemoting or Dispose
      // threw.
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
    /// The combo is disabled while it is rebuilt, so a half-filled list cannot be picked from.
    /// </summary>
    private void PopulateDeviceList()
    {
      this.configItem.Enabled = false;
      this.configItem.Text = "";
      this.configItem.Items.Clear();
      this.configItem.Text = "";
      string deviceBaseName = ProjectLibrary.ECTSharedDataClassObj.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper();
      // The registry device base name is the default when no device name was saved in
      // OscilloscopeConfiguration.
      string savedDeviceName = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", deviceBaseName).settingValue;
      DataTable deviceTable = ProjectLibrary.ECTSharedDataClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(ProjectLibrary.MyRemoteDeviceManagementInterfaceObj, ProjectLibrary.MyRemotable32AgentInterfaceObj, ProjectLibrary.MyAlterParameter, "ECT Oscilloscope", false, false, false);
      for (int i = 0; i <= deviceTable.Rows.Count - 1; i += 1)
      {
        // && binds tighter than ||. A row qualifies when ChildrenCount is 0, or when it is
        // negative and the row is marked Main. Rows with a positive count are skipped.
        if (Convert.ToInt32(deviceTable.Rows[i]["ChildrenCount"]) == 0 || Convert.ToInt32(deviceTable.Rows[i]["ChildrenCount"]) < 0 && Convert.ToBoolean(deviceTable.Rows[i]["Main"]))
        {
          string deviceFriendlyName = Convert.ToString(deviceTable.Rows[i]["DeviceName"]);
          // Rows with an empty name are skipped.
          if (deviceFriendlyName != "")
          {
            int originalDeviceIndex = Convert.ToInt32(deviceTable.Rows[i]["OriginalDeviceIndex"]);
            // Only devices for which DtbHaOscilloscopio returns true for the original index are
            // listed.
            if (ProjectLibrary.ECTSharedDataClassObj.DtbHaOscilloscopio(originalDeviceIndex))
            {
              this.configItem.Items.Add(deviceFriendlyName);
              // The saved device is matched trimmed and case-insensitively. If several names
              // match, the last one wins.
              if (deviceFriendlyName.ToUpper().Trim() == savedDeviceName.ToUpper().Trim())
                this.configItem.Text = deviceFriendlyName;
            }
          }
        }
      }
      // The first listed device is the fallback when the saved one is absent. With no devices,
      // Text stays empty.
      if (this.configItem.Items.Count > 0 && this.configItem.Text == "")
        this.configItem.Text = this.configItem.Items[0].ToString();
      this.configItem.Enabled = true;
      // Called even when the list is empty, so ChooseDevice has to cope with an empty Text.
      this.ChooseDevice();
    }
  }
}
