/*
 * Hosts a channel-chart view that pairs a main LightningChart with an overview chart, a channel
 * grid and toolbars, and starts a background value updater. The constructor runs in a fixed order:
 * it sets defaults, builds the designer controls, picks file extensions and layout from the
 * ChartMode, rescales fonts, creates the overview chart and then the main chart, applies saved
 * settings, and starts the update worker last. Other code reaches the grid only through the
 * delegate fields it assigns, which read, write, count and refresh cells by row index and column
 * name. Nested chart updates are counted so that only the outermost Begin/End pair reaches the
 * chart. Public events are stored in private backing delegates with different names and are
 * subscribed without locks.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using GallaNor;
using LandaVik;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using RemotableChartValueGetSetInterface;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// Created in the constructor before InitializeComponent, so it already exists when
        /// designer-created controls are built.
        /// </summary>
        private readonly Dictionary<string, PointIntXY> pointsByName;

        private ConstantLine activeConstantLine;

        /// <summary>
        /// Set once from the constructor argument and then read to choose extensions, layout and
        /// whether ApplyInitialState runs.
        /// </summary>
        public ChartMode chartControlMode;

        public bool backgroundValuesUpdater_is_active;

        public bool DoExitUpdateCurrentValuesWorkerNow;

        public int UpdateCurrentValuesWorkerStatus;

        public bool itIsForbiddenToStartNewUpdateCurrentValuesWorkerBecauseTheApplicationIsClosing;

        public WriteGridFieldDelegate myGridWriteDelegate;

        public ReadGridFieldDelegate myGridReadDelegate;

        public GridRowCountDelegate myGridRowCountDelegate;

        public GridRefreshDelegate myGridRefreshDelegate;

        public GetSeriesIndexFromGUIDDelegate myGetSeriesIndexFromGUIDDelegate;

        public SetCursorXDelegate mySetCursorXDelegate;

        /// <summary>
        /// This default and the others given as field initializers below are assigned again with
        /// the same values at the top of the constructor, so a new default must be changed in both
        /// places.
        /// </summary>
        public int eventLineWidth = 1;

        public bool EventOffsetOnAnnotation = true;

        public bool EventIndexOnAnnotation = true;

        private AxisX XAxis;

        public Color AxisGridLineColor = Color.LightGray;

        public bool ShowXAxisGridLines = true;

        public bool ShowYAxesGridLines = true;

        private bool isXAxisReady;

        /// <summary>
        /// The per-part arrays here hold three entries each, unlike the two-entry color and filter
        /// arrays further down, and the constructor allocates them again at the same size.
        /// </summary>
        public string[] ChartName = new string[3];

        public int[] SessionIndex = new int[3];

        public int[] PartIndex = new int[3];

        public string[] PartDescription = new string[3];

        public string[] PartPRBlockTextContent = new string[3];

        public DateTime[] PartStartDate = new DateTime[3];

        public bool[] PartMDFInfoParteIsFilled = new bool[3];

        public ElneTix.CommonStructures.fileInfo[] PartMDFInfoParte = new ElneTix.CommonStructures.fileInfo[3];

        public string[] SessionHeader = new string[3];

        public bool ChannelGridAndChartSplitAutoPosition;

        public bool ListaCanaliCompattata;

        public bool ListaDettagliCompattata;

        public int MainLogFilePartChanellCount;

        public int MainLogFilePartActiveChanellCount;

        public int ComparedLogFilePartChanellCount;

        public int ComparedLogFilePartActiveChanellCount;

        public SeriesDataClass SeriesData;

        /// <summary>
        /// Left null by its declaration; the constructor's Array.Resize on the null reference
        /// creates a fresh two-element array.
        /// </summary>
        public double[] Duration;

        public ZoomHandlerClass ZoomHandler;

        /// <summary>
        /// Backing delegate for the public ZoomEvent; the field name differs from the event name,
        /// so raising code must use this field.
        /// </summary>
        private EventHandler RangeChanged;

        /// <summary>
        /// Backing delegate for CompactExpandChannelsEvent.
        /// </summary>
        private EventHandler ChannelListToggled;

        /// <summary>
        /// Backing delegate for CompactExpandDetailsEvent.
        /// </summary>
        private EventHandler DetailsToggled;

        /// <summary>
        /// Backing delegate for SetMainFormMenu.
        /// </summary>
        private EventHandler DataRefreshed;

        /// <summary>
        /// Backing delegate for PlayStopped.
        /// </summary>
        private EventHandler DisplayUpdated;

        /// <summary>
        /// Backing delegate for CurrentFileChanged.
        /// </summary>
        private EventHandler SideSelected;

        /// <summary>
        /// Set to 75 in the constructor, then replaced by the saved "MainAndOverview_Ratio" setting
        /// and clamped to the range 50 to 90.
        /// </summary>
        private int mainOverviewRatio;

        private bool areEventsEnabled;

        private bool isUpdatingGrid;

        private LinePattern cursorLinePattern;

        private Color cursorLineColor;

        /// <summary>
        /// Set to an empty array right after InitializeComponent, so code reading its Length never
        /// meets null.
        /// </summary>
        private double[] XValuesBuffer;

        private int fontScalePercent;

        private int EventsSuspendCount;

        private string channelFileId;

        private int contextColumnIndex;

        private int contextRowIndex;

        private bool SplitterHandlersAttached;

        private List<object> snapshots;

        private float fontScale;

        private double lastCursorX;

        private int FirstMarkerIndex;

        private int SecondMarkerIndex;

        /// <summary>
        /// Nesting depth of BeginChartUpdate calls; mainChart.BeginUpdate runs only on the 0 to 1
        /// step and EndUpdate only on the return to 0.
        /// </summary>
        private int nativeUpdateDepth;

        /// <summary>
        /// Same counting scheme as nativeUpdateDepth, but for overviewChart and without clamping at
        /// zero.
        /// </summary>
        private int overviewUpdateDepth;

        private Thread updateValuesThread;

        private int lastUpdateTick;

        private bool isRefreshPending;

        private int activeSegmentRow;

        private int activeSegmentColumn;

        private bool isDragging;

        private int maxNameLength;

        private int maxUnitLength;

        private string defaultChannelPropertiesPath;

        private string ProjectExtension;

        private string TemplateExtension;

        private string CatalogExtension;

        private int lastSelectedIndex;

        private PartClass MainPart;

        private PartClass ComparedPart;

        private bool firstCursorClamped;

        private bool isComparedLogLoaded;

        private bool isChannelListCompacted;

        private bool isDetailsCompacted;

        private double cursorTimeOffset;

        private int cursorPixelX;

        private int comparedChannelIndex;

        private bool isFirstLoad;

        private bool isChannelGridBusy;

        private bool isAnnotationDirty;

        private bool areGridEventsHooked;

        /// <summary>
        /// Allocated with ten slots in the constructor.
        /// </summary>
        private int[] channelColumnWidths;

        private bool isChannelGridDirty;

        private int channelVisibleCount;

        private int channelSelectedCount;

        private Form OwnerForm;

        /// <summary>
        /// Two entries, both given alpha 150 out of 255 in the constructor, so series drawn with
        /// them are partly see-through.
        /// </summary>
        private Color[] SeriesColors;

        private Color[] backgroundColors;

        private double[] DataMinimums;

        private double[] DataMaximums;

        private bool[] filterEnabled;

        private double[] filterMinValues;

        private double[] filterMaxValues;

        /// <summary>
        /// Written by SetSideCount, which also shows the "SideC" grid column only when this value
        /// is exactly 2.
        /// </summary>
        private int LoadedFileCount;

        private int seriesCount;

        private SeriesDataClass ExportSeriesData;

        private int CursorsCount;

        /// <summary>
        /// Starts at -1 in the constructor and is the cursor index that MySetCursorXDelegateMethod
        /// moves.
        /// </summary>
        private int activeCursorIndex;

        private bool isChangingCursor;

        public int SegmentCount;

        private bool isLayoutSuspended;

        private LightningChart mainChart;

        private LightningChart overviewChart;

        private LineSeriesCursor primaryCursor;

        private LineSeriesCursor OverviewCursorA;

        private LineSeriesCursor secondaryCursor;

        private LineSeriesCursor OverviewCursorB;

        private int channelSortIndex;

        private LandaVik.VersionModule.BRISATIXVersion appVersion;

        private bool isValuesUpdatePaused;

        private long lastRefreshTicks;

        private double lastScrollPosition;

        private bool isScrolling;

        private double chartScaleMultiplier;

        private string currentStatusText;

        private ProgressBar loadProgressBar;

        private bool isLoading;

        private bool isSplitPanelCollapsed;

        private bool isOverviewVisible;

        private bool isPlaying;

        private bool isMouseOverChart;

        private bool isCursorFrozen;

        private bool isExpandedView;

        private bool isTextDirty;

        private bool isGridFocused;

        private bool isSeriesHighlighted;

        private bool cursorPositionHooked;

        private bool cursor0PositionHooked;

        private bool cursor0MouseUpHooked;

        private bool cursor1PositionHooked;

        private bool cursor1MouseDownHooked;

        private bool cursor1MouseUpHooked;

        private bool cursor0MouseDownHooked;

        private bool ChartPreviewKeyDownAttached;

        private bool ChartKeyDownAttached;

        private bool FirstCursorPositionAttached;

        private bool FirstCursorClickAttached;

        private bool SecondCursorPositionAttached;

        private bool SecondCursorClickAttached;

        private bool FirstBandValuesAttached;

        private bool FirstBandClickAttached;

        private bool SelectedMarkerPositionAttached;

        private bool SecondMarkerPositionAttached;

        private bool SelectedMarkerClickAttached;

        private bool SecondMarkerClickAttached;

        private bool beforeRenderingHooked;
        private bool titleClickHooked;

        private bool xRangeChangedHooked;

        private bool chartMouseDownHooked;

        private bool chartDoubleClickAttached;

        private bool chartResizeAttached;

        private long playingStartTime;

        private double playingStartX;

        private bool showMarkerBands;

        private bool MostraSolodicifra;

        private bool yValuesAreInterpolated;

        private bool applySavedChannelProperties;

        private bool isSplitterInitialized;

        private bool isGridReadOnly;

        private System.ComponentModel.IContainer components;

        private TableLayoutPanel ChannelListLayout;

        internal ToolStrip layoutToolStrip;

        internal ToolStripButton HideAll;

        internal ToolStripButton ShowAll;

        internal ToolStripButton manage;

        internal ToolStripSeparator FirstSeparator;

        internal ToolStripButton ChannelCompactButton;

        private ToolStripButton DetailsCompactButton;

        internal ToolStripSeparator SecondSeparator;

        internal ToolStripButton ConfigureToolStripButton;

        internal ToolStripSeparator ThirdSeparator;

        internal ToolStripButton EsportaInModello;

        internal ToolStripButton deviceInfoButton;

        internal ToolStripButton PropertiesButton;

        private DataGridViewX seriesDataGrid;

        internal TableLayoutPanel SearchLayout;

        internal TextBox SearchTextBox;

        private System.Windows.Forms.Timer updateTimer;

        private TableLayoutPanel headerLayoutPanel;

        internal TableLayoutPanel InfoLayoutPanel;

        internal Label SecondCursorLabel;

        internal Label dtime;

        internal Label firstCursorLabel;

        internal Button SplitOrientationButton;

        private SplitContainer chartSplitContainer;

        private SuperTooltip helpTooltip;

        private ContextMenuStrip channelContextMenuStrip;

        private PanelEx channelGridPanel;

        private ExpandableSplitter ChannelSplitter;

        private ToolStrip detailsToolStrip;

        private ToolStripSeparator layoutSeparator2;

        private ToolStripButton EliminaModello;

        private GroupBox LayoutGroup;

        private TableLayoutPanel layoutTablePanel;

        private ToolStripButton Test;

        private ToolStripSeparator layoutSeparator1;

        private ToolStripComboBox LayOutComboBox;

        private PanelEx GridAndCommonPropertiesPanel;

        private ExpandableSplitter commonPropertiesSplitter;

        private ChannelPropertiesControl2 channelProperties;

        private DataGridViewTextBoxColumn fileColumn;

        private DataGridViewCheckBoxColumn ManagedC;

        private DataGridViewTextBoxColumn ChannelDisplayNameC;

        private DataGridViewTextBoxColumn channelNameColumn;

        private DataGridViewButtonColumn ColorC;

        private DataGridViewCheckBoxColumn VisibleC;

        private DataGridViewCheckBoxColumn AxisIsVisibleC;

        private DataGridViewTextBoxColumn minColumn;

        private DataGridViewTextBoxColumn MinimumValueC;

        private DataGridViewTextBoxColumn Value1C;

        private DataGridViewTextBoxColumn MinimumBetweenCursorsC;

        private DataGridViewTextBoxColumn DifferenceC;

        private DataGridViewTextBoxColumn AverageBetweenCursorsC;

        private DataGridViewTextBoxColumn MaximumBetweenCursorsC;

        private DataGridViewTextBoxColumn Value2C;

        private DataGridViewTextBoxColumn maximumValueColumn;

        private DataGridViewTextBoxColumn MaximumC;

        private DataGridViewTextBoxColumn UnitC;

        private DataGridViewComboBoxColumn SegmentC;

        private DataGridViewComboBoxColumn thicknessColumn;

        private DataGridViewComboBoxColumn styleComboColumn;

        private DataGridViewTextBoxColumn FormatC;

        private DataGridViewTextBoxColumn formulaColumn;

        private DataGridViewTextBoxColumn SamplingRateC;

        private DataGridViewTextBoxColumn deviceNameColumn;

        private DataGridViewTextBoxColumn IDSymbolC;

        private DataGridViewTextBoxColumn GUIDC;

        private ToolStripButton searchIconButton;

        private ToolStrip footerToolStrip;

        private ToolStripButton importTemplateButton;

        public event EventHandler ZoomEvent
        {
            add
            {
                // Lock-free subscribe: read the current delegate, build the combined one, and
                // store it only if the field still holds what was read; if another thread changed
                // it meanwhile, CompareExchange returns the newer value and the loop retries with
                // it, so no concurrent subscription is lost.
                EventHandler eventHandler = RangeChanged;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref RangeChanged, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
            remove
            {
                // Unsubscribe uses the same compare-and-retry loop with Delegate.Remove, which
                // returns null once the last handler is gone.
                EventHandler eventHandler = RangeChanged;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref RangeChanged, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
        }

        public event EventHandler CompactExpandChannelsEvent
        {
            add
            {
                // Same compare-and-retry subscribe as ZoomEvent, acting on ChannelListToggled.
                EventHandler eventHandler = ChannelListToggled;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref ChannelListToggled, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler eventHandler = ChannelListToggled;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref ChannelListToggled, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
        }

        public event EventHandler CompactExpandDetailsEvent
        {
            add
            {
                // Same compare-and-retry subscribe, acting on DetailsToggled.
                EventHandler eventHandler = DetailsToggled;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref DetailsToggled, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler eventHandler = DetailsToggled;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref DetailsToggled, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
        }

        public event EventHandler SetMainFormMenu
        {
            add
            {
                // Same compare-and-retry subscribe, acting on DataRefreshed.
                EventHandler eventHandler = DataRefreshed;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref DataRefreshed, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler eventHandler = DataRefreshed;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref DataRefreshed, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
        }

        public event EventHandler PlayStopped
        {
            add
            {
                // Same compare-and-retry subscribe, acting on DisplayUpdated.
                EventHandler eventHandler = DisplayUpdated;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref DisplayUpdated, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler eventHandler = DisplayUpdated;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref DisplayUpdated, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
        }

        public event EventHandler CurrentFileChanged
        {
            add
            {
                // Same compare-and-retry subscribe, acting on SideSelected.
                EventHandler eventHandler = SideSelected;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref SideSelected, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler eventHandler = SideSelected;
                EventHandler eventHandler2;
                do
                {
                    eventHandler2 = eventHandler;
                    EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
                    eventHandler = Interlocked.CompareExchange(ref SideSelected, value2, eventHandler2);
                }
                while ((object)eventHandler != eventHandler2);
            }
        }

        public ELVENOChart(int currentoProcessPID_in, ChartMode ChartMode_in, Form ParentForm_in, IRemotableChartValueGetSetInterface MyGPServer_AC_in, ECTSharedChartingTooolChannelValueClass ECTSharedDataClassObj_in, ProgressBar myProgressBar_in)
        {
            pointsByName = new Dictionary<string, LightningChartLib.WinForms.Charting.PointIntXY>();
            eventLineWidth = 1;
            EventOffsetOnAnnotation = true;
            EventIndexOnAnnotation = true;
            AxisGridLineColor = Color.LightGray;
            ShowXAxisGridLines = true;
            ShowYAxesGridLines = true;
            ChartName = new string[3];
            SessionIndex = new int[3];
            PartIndex = new int[3];
            PartDescription = new string[3];
            PartPRBlockTextContent = new string[3];
            PartStartDate = new DateTime[3];
            PartMDFInfoParteIsFilled = new bool[3];
            PartMDFInfoParte = new ElneTix.CommonStructures.fileInfo[3];
            SessionHeader = new string[3];
            // Temporary value; it is overwritten from settings near the end of the constructor.
            mainOverviewRatio = 75;
            cursorLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Undefined;
            cursorLineColor = Color.Green;
            fontScalePercent = 100;
            snapshots = new List<object>();
            fontScale = 1f;
            // Starts at -1 rather than 0, a value outside any valid row index; lastSelectedIndex
            // and activeCursorIndex below start the same way.
            activeSegmentRow = -1;
            ProjectExtension = "";
            TemplateExtension = "";
            CatalogExtension = "";
            lastSelectedIndex = -1;
            isFirstLoad = true;
            channelColumnWidths = new int[10];
            SeriesColors = new Color[2];
            backgroundColors = new Color[2];
            // The data minimum and maximum arrays have three slots, while the filter arrays that
            // follow have two.
            DataMinimums = new double[3];
            DataMaximums = new double[3];
            filterEnabled = new bool[2];
            filterMinValues = new double[2];
            filterMaxValues = new double[2];
            activeCursorIndex = -1;
            SegmentCount = 1;
            appVersion = new LandaVik.VersionModule.BRISATIXVersion();
            chartScaleMultiplier = 1.3;
            currentStatusText = "";
            // All designer controls are created here, so every statement above touches only plain
            // fields, and every statement below may use seriesDataGrid, the splitters, labels and
            // layouts.
            InitializeComponent();
            XValuesBuffer = new double[0];
            ((Control)commonPropertiesSplitter).Enabled = true;
            commonPropertiesSplitter.Expandable = true;
            ((Control)commonPropertiesSplitter).Visible = true;
            chartControlMode = ChartMode_in;
            OwnerForm = ParentForm_in;
            ProjectLibrary.currentProcessPID = currentoProcessPID_in;
            ProjectLibrary.MyRemotableInterfaceAC = MyGPServer_AC_in;
            ProjectLibrary.ECTSharedDataClassObj = ECTSharedDataClassObj_in;
            loadProgressBar = myProgressBar_in;
            // DoubleBuffered is a protected property of DataGridView, so it is set by reflection
            // with NonPublic and SetProperty flags; this cuts flicker when the grid repaints, for
            // example during CellPainting.
            typeof(DataGridView).InvokeMember("DoubleBuffered", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.SetProperty, null, seriesDataGrid, new object[1]
            {
                true
            });
            ((DataGridView)seriesDataGrid).CellPainting += OnSeriesGridCellPainting;
            // Parses the version text into appVersion, using "." as the separator between parts.
            appVersion.AssegnaDaStringa("1.1.0.0", ".");
            // Seeds the snapshot list with one entry built from an empty DataSet and an empty
            // name, so the list is not empty after construction.
            snapshots.Add(new ChartLayout.DataSnapshot(new DataSet(), ""));
            // Oscilloscope mode gets its own set of extensions, collapses the second chart panel
            // and gives row 1 of layoutTablePanel zero height; every other mode shows that panel
            // and gives the row 45 pixels.
            if (chartControlMode == ChartMode.OSCILLOSCOPEMODE)
            {
                ProjectExtension = ".EOSCCTT";
                TemplateExtension = ".EOSCCTTX";
                CatalogExtension = ".EOSCCTTCATALOG";
                chartSplitContainer.Panel2Collapsed = true;
                layoutTablePanel.RowStyles[1].Height = 0f;
            }
            else
            {
                ProjectExtension = ".CTT";
                TemplateExtension = ".CTTX";
                CatalogExtension = ".CTTCATALOG";
                chartSplitContainer.Panel2Collapsed = false;
                layoutTablePanel.RowStyles[1].Height = 45f;
            }
            // Built after the branch above because it ends with TemplateExtension; outside
            // oscilloscope mode it ends in "\DefaultChannelProperties.CTTX", and in oscilloscope
            // mode in "\DefaultChannelProperties.EOSCCTTX".
            defaultChannelPropertiesPath = Folders.Directory_Common_ECT() + "\\DefaultChannelProperties" + TemplateExtension;
            SeriesColors[0] = Color.FromArgb(150, Color.Red);
            SeriesColors[1] = Color.FromArgb(150, Color.Yellow);
            backgroundColors[0] = Color.White;
            backgroundColors[1] = Color.White;
            // Array.Resize on a null array reference allocates a new array of the requested
            // length, here two doubles set to 0.
            Array.Resize(ref Duration, 2);
            ZoomHandler = new ZoomHandlerClass();
            NotifyRangeChanged();
            // Label sizes are divided by this scale: with a scale of 1.25 a 10 pt label becomes 8
            // pt. The layout combo box always starts from 10 pt instead of its current size.
            fontScale = FontModule.FontScale();
            firstCursorLabel.Font = new Font(firstCursorLabel.Font.FontFamily, firstCursorLabel.Font.Size / fontScale);
            SecondCursorLabel.Font = new Font(SecondCursorLabel.Font.FontFamily, SecondCursorLabel.Font.Size / fontScale);
            dtime.Font = new Font(dtime.Font.FontFamily, dtime.Font.Size / fontScale);
            LayoutGroup.Font = new Font(LayoutGroup.Font.FontFamily, LayoutGroup.Font.Size / fontScale);
            LayOutComboBox.Font = new Font(LayOutComboBox.Font.FontFamily, 10f / fontScale);
            LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, Name, DoNotStretch: false, ProjectLibrary.screenBasedMultiplier);
            ApplyLocalizedTexts();
            channelProperties.SetTexts();
            // Header height follows the grid font: an 8.25 pt font gives (int)16.5 = 16, plus 3,
            // so 19 pixels.
            seriesDataGrid.ColumnHeadersHeight = (int)(seriesDataGrid.Font.Size * 2f) + 3;
            // Hides the fifth row of ChannelListLayout by giving it zero height.
            ChannelListLayout.RowStyles[4].Height = 0f;
            // SegmentCount was already set to 1 above; it is set again here together with
            // CursorsCount before the charts are created.
            SeriesData = new SeriesDataClass();
            SegmentCount = 1;
            CursorsCount = 1;
            // The overview chart is created before the main chart. BeginChartUpdate checks
            // mainChart for null, but BeginOverviewUpdate and EndOverviewUpdate do not, so
            // overviewChart must exist before either of them runs.
            CreateOverviewChart();
            CreateMainChart();
            if (chartControlMode != ChartMode.OSCILLOSCOPEMODE)
            {
                // Skipped in oscilloscope mode, so that mode starts without this initial state.
                ApplyInitialState();
            }
            SetLastUsedCursorIndex(0);
            // When parsing fails, TryParse sets the value to 0, which the clamp below raises to
            // 50. A saved "95" becomes 90, and a missing setting uses "75" and stays 75.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MainAndOverview_Ratio", "75").settingValue, out mainOverviewRatio);
            if (mainOverviewRatio < 50)
            {
                mainOverviewRatio = 50;
            }
            else if (mainOverviewRatio > 90)
            {
                mainOverviewRatio = 90;
            }
            // Only a parsed value of 1 picks the downleft image; a failed parse leaves result at 0
            // and falls to the upright image, as any other number does.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").settingValue, out var result);
            if (result == 1)
            {
                SplitOrientationButton.Image = Properties.Resources.downleft_18;
            }
            else
            {
                SplitOrientationButton.Image = Properties.Resources.upright_18;
            }
            // The saved value must equal "True" exactly, since string equality is ordinal and
            // case-sensitive; any other text, such as "true", leads to EspandiCanali.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CompactChannels_Enabled", true).settingValue == bool.TrueString)
            {
                CompattaCanali();
            }
            else
            {
                EspandiCanali();
            }
            // Same exact "True" comparison, deciding between CompattaDettagli and EspandiDettagli.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CompactChannelDetails_Enabled", true).settingValue == bool.TrueString)
            {
                CompattaDettagli();
            }
            else
            {
                EspandiDettagli();
            }
            EnableQuickPropertiesEvents();
            SetBackgroundColor();
            // Grid access is handed out through these delegate fields, so holders of them reach
            // seriesDataGrid only through the four methods below.
            myGridReadDelegate = ReadGridFieldMethod;
            myGridWriteDelegate = WriteGridFieldMethod;
            myGridRowCountDelegate = GridRowCountMethod;
            myGridRefreshDelegate = GridRefresMethod;
            // The worker flags and the tick baseline are reset just before the worker starts, so
            // it begins un-paused, not asked to exit, and in the STILL state.
            isValuesUpdatePaused = false;
            DoExitUpdateCurrentValuesWorkerNow = false;
            UpdateCurrentValuesWorkerStatus = (int)WORKERSTATUS.STILL;
            lastUpdateTick = Environment.TickCount;
            // Runs last, after the charts, grid and shared ProjectLibrary references are all in
            // place.
            StartUpdateCurrentValuesWorker("START");
        }

        private void RunBackgroundUpdate()
        {
            // Builds the runner from this control and the interface and shared data that the
            // constructor stored in ProjectLibrary, so it depends on construction having finished;
            // Run is called synchronously on the calling thread.
            MyThreadClass myThreadClass = new MyThreadClass(this, ProjectLibrary.MyRemotableInterfaceAC, ProjectLibrary.ECTSharedDataClassObj);
            myThreadClass.Run();
        }

        private void BeginChartUpdate()
        {
            // Only the outermost call suspends chart redraw. For example, Begin, Begin, End, End
            // calls mainChart.BeginUpdate once at the first call and EndUpdate once at the last.
            // If mainChart is still null, only the counter changes.
            if (nativeUpdateDepth == 0 && mainChart != null)
            {
                mainChart.BeginUpdate();
            }
            nativeUpdateDepth++;
        }

        private void EndChartUpdate()
        {
            // The depth is clamped at zero, so an unmatched End leaves it at 0 and then still
            // calls mainChart.EndUpdate.
            nativeUpdateDepth--;
            if (nativeUpdateDepth < 0)
            {
                nativeUpdateDepth = 0;
            }
            if (nativeUpdateDepth == 0 && mainChart != null)
            {
                mainChart.EndUpdate();
            }
        }

        private void BeginOverviewUpdate()
        {
            // Same nesting as BeginChartUpdate but for the overview chart, with no null check.
            if (overviewUpdateDepth == 0)
            {
                overviewChart.BeginUpdate();
            }
            overviewUpdateDepth++;
        }

        private void EndOverviewUpdate()
        {
            // No clamp here: an unmatched End takes the depth to -1, after which the next Begin
            // does not call BeginUpdate until the count returns to 0, so calls must be strictly
            // paired.
            overviewUpdateDepth--;
            if (overviewUpdateDepth == 0)
            {
                overviewChart.EndUpdate();
            }
        }

        public void GridRefresMethod()
        {
            ((Control)seriesDataGrid).Refresh();
        }

        /// <summary>
        /// Looks up a cell by row index and column name. Any exception, such as an out-of-range row
        /// or an unknown column name, returns an empty string, while a cell that exists but holds
        /// null returns null.
        /// </summary>
        public object ReadGridFieldMethod(int RowIndex, string FieldName)
        {
            object result;
            try
            {
                result = seriesDataGrid.Rows[RowIndex].Cells[FieldName].Value;
            }
            catch
            {
                result = "";
            }
            return result;
        }

        public void WriteGridFieldMethod(int RowIndex, string FieldName, object Value)
        {
            // Exceptions, such as a bad row index, an unknown column name or a rejected value, are
            // swallowed, so the write simply does not happen and the caller is not told.
            try
            {
                seriesDataGrid.Rows[RowIndex].Cells[FieldName].Value = Value;
            }
            catch {}
        }

        public int GridRowCountMethod()
        {
            // DataGridView.Rows.Count includes the new-row placeholder when the grid allows users
            // to add rows.
            return ((DataGridView)seriesDataGrid).Rows.Count;
        }

        public void MySetCursorXDelegateMethod(double x)
        {
            // Moves the cursor currently held in activeCursorIndex to x, with boundary checking
            // turned on.
            AdjustCursorPositionOnActuallyUsedX(activeCursorIndex, x, checkBoundaries: true);
        }

        public int GetSeriesCount()
        {
            return seriesCount;
        }

        public void SetSideCount(int value)
        {
            // The side column is shown only for exactly two loaded files: a value of 1 or 3 hides
            // it, and 2 shows it.
            LoadedFileCount = value;
            ((DataGridViewBand)((DataGridView)seriesDataGrid).Columns["SideC"]).Visible = LoadedFileCount == 2;
        }

        public int GetSideCount()
        {
            return LoadedFileCount;
        }
    }
}
