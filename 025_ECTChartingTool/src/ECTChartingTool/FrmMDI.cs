/*
 * Hosts the charting tool's main window: it builds a ZentaRio.ELVENOChart inside chartcontainer,
 * loads a main file and an optional comparison file into it through
 * ElneTix.SessionAndPartStaticClass, and maps menu and option items to chart calls and persisted
 * general settings. Settings flow one way at load time, where ApplySettingsToChart reads each key,
 * checks the menu item and pushes the value to the chart. They flow the other way on clicks, where
 * each handler writes the key back and updates the chart. Messages from other processes arrive in
 * WndProc and are only recorded in static ProjectLibrary fields; pendingMessagesTimer then acts on
 * them on the UI thread, and also runs the deferred startup open and the window maximize. Opening
 * a main file disposes and recreates the chart, so chart event wiring and settings are reapplied
 * after each CreateChart, and it_is_forbidden_to_select_mainform_controls makes FormClosing cancel
 * while a file is loading.
 */
using Launcher;
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace ECTChartingTool
{
    public class FrmMDI : Form
    {
        /// <summary>
        /// Set once a startup file has been opened, either in the constructor or by the timer. The
        /// timer maximizes the window only after this flag and form_painted_flag are both true.
        /// </summary>
        private bool initialization_done_flag;
        /// <summary>
        /// Request to maximize the window. pendingMessagesTimer_Tick consumes it once painting and
        /// initialization are done. It is set on both constructor branches and again after the
        /// deferred startup open.
        /// </summary>
        private bool set_win_state_max_request;
        /// <summary>
        /// Set by the first Paint event. Maximizing waits for it, so it happens only on a window
        /// that has already been drawn.
        /// </summary>
        private bool form_painted_flag;
        /// <summary>
        /// True while OpenMainFile or OpenComparisonFile is loading. FrmMDI_FormClosing cancels any
        /// close request while it is set.
        /// </summary>
        private bool it_is_forbidden_to_select_mainform_controls;
        /// <summary>
        /// Pattern name used when the "EventLinePattern" setting cannot be read. "Solid" matches
        /// the default branch of the pattern switch in ApplySettingsToChart.
        /// </summary>
        private string _app_styke;
        /// <summary>
        /// Set when the constructor received no existing file. The timer then opens a file with an
        /// empty name once the form is visible and not minimized.
        /// </summary>
        private bool open_file_at_startup_pending;
        private bool chart_tooltip_enabled;
        private bool y_values_are_interpolated;
        private bool current_values_on_chart_background;
        private bool current_values_on_balloon;
        /// <summary>
        /// Holds the current-values font size percentage, normally 100, 90, 80 or 70 from the font
        /// size menu, and is sent to chart.SetCurrentValuesFontSizePercentage. Any other stored
        /// value checks the 100% item but is still passed to the chart as read.
        /// </summary>
        private int chart_height_percentage;
        /// <summary>
        /// TranslateMenus replaces the constructor value with the "MaximumPointCount" setting,
        /// whose default is 50000000. maxPointCountMenu_Click limits new values to
        /// 50000000..500000000 and shows the value in the menu caption.
        /// </summary>
        private int maximum_point_count;
        private bool auto_split_position;
        private bool apply_saved_channel_properties;
        private bool automatically_delete_duplicate_channels;
        private bool ask_user_to_show_duplicate_channels;
        private int new_cursor_count;
        private int new_cursor_width;
        private int new_event_width;
        private bool event_offset_on_annotation;
        private bool event_index_on_annotation;
        private Color _event_color;
        private Color _AxisGridlinesColor;
        private bool show_x_axis_grid_lines;
        private bool show_y_axes_grid_lines;
        private bool show_marker_bands;
        /// <summary>
        /// True means the "BalancedMDFParser" setting selects
        /// useTheFastestParserDependingOnMDFVersion; false selects the most compatible parser item.
        /// Every assignment in this class sets the two items to opposite check states.
        /// </summary>
        private bool _BalancedMdfParser;
        /// <summary>
        /// Mirrors the "CSVExtendedChannelProperties" setting, which
        /// addExtendedChannelProperiesToCSVMenu toggles.
        /// </summary>
        private bool ClearCSVheaderfiledname_enabled;
        /// <summary>
        /// Either "DisplayName" or "FactoryName", as written by the CSV header items and stored
        /// under "CSVHeaderFieldName". When reading settings, any stored value other than
        /// "DisplayName" checks the factory name item.
        /// </summary>
        private string extern_file_DisplayName;
        /// <summary>
        /// Started in the constructor with InitRemoting. EndRemoting and Dispose shut it down at
        /// the end of FrmMDI_FormClosing.
        /// </summary>
        private RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass remotingStartStop;
        /// <summary>
        /// InitRemoting fills this by reference, and it is then handed to every chart CreateChart
        /// builds. Remoting must therefore be started before the first CreateChart.
        /// </summary>
        private RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface remotableChartValueGetSet;
        /// <summary>
        /// Created once and passed to every chart instance, so it survives the chart recreation in
        /// ClearSide.
        /// </summary>
        private GallaNor.ECTSharedChartingTooolChannelValueClass sharedChannelValues;
        private ProjectLibrary projectLibrary;
        /// <summary>
        /// Replaced by a fresh instance each time the main side is cleared. Handlers wired in
        /// CreateChart are attached to each new instance, so references to the chart must not be
        /// kept across a main-file open.
        /// </summary>
        private ZentaRio.ELVENOChart chart;
        private IContainer components;
        private TableLayoutPanel mainLayoutPanel;
        private DevComponents.DotNetBar.Bar MainToolStripDev;
        private DevComponents.DotNetBar.ButtonItem FileToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem OpenMenu_Quick;
        private DevComponents.DotNetBar.ButtonItem ExitToolStripMenuItem;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator1;
        private Panel chartcontainer;
        private DevComponents.DotNetBar.ButtonItem SegmentCountToolStripMenuItem;
        private DevComponents.DotNetBar.ComboBoxItem SegmentCountCombo;
        private DevComponents.DotNetBar.ButtonItem BackgroundColorMenu;
        private DevComponents.DotNetBar.ButtonItem BlackBackgroundMenu;
        private DevComponents.DotNetBar.ButtonItem WhiteBackgroundMenu;
        private DevComponents.DotNetBar.ButtonItem AboutToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem OpenMenu;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator2;
        private DevComponents.DotNetBar.ButtonItem OpenFileForComparisonMenu_Quick;
        private DevComponents.DotNetBar.ButtonItem OpenFileForComparisonMenu;
        private DevComponents.DotNetBar.ButtonItem CloseComparisonFileMenu;
        private DevComponents.DotNetBar.ButtonItem PrintToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ExportToolStripMenuItem;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator3;
        private DevComponents.DotNetBar.ButtonItem ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ExportToCsvFileToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ExportToEBLfileToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ExportToMDFFileToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ExportTo2DFormatToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ChannelToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem HideAllToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ShowAllToolStripMenuItem;
        private DevComponents.DotNetBar.Separator toolStripSeparator4;
        private DevComponents.DotNetBar.ButtonItem ExpandChannelsToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem CompactChannelsToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ZoomOutToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem previousZoomMenuItem;
        private DevComponents.DotNetBar.ButtonItem OffsetMenuGroup;
        private DevComponents.DotNetBar.ButtonItem EditMenu;
        private DevComponents.DotNetBar.ButtonItem ToConstantSamplingRate;
        private DevComponents.DotNetBar.ButtonItem CursorsMenuItem;
        private DevComponents.DotNetBar.ButtonItem cursor1ToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem cursor2ToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem offsetValueToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem offsetBetween2XValuesToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem ExportImageMenuItem;
        /// <summary>
        /// A 250 ms timer, configured in InitializeComponent. It applies messages recorded by
        /// WndProc and performs the deferred startup open and maximize. File loads disable it while
        /// they run.
        /// </summary>
        private Timer pendingMessagesTimer;
        private DevComponents.DotNetBar.ButtonItem manageChannelsMenu;
        private DevComponents.DotNetBar.LabelItem editSeparator0;
        private DevComponents.DotNetBar.Separator toolStripSeparator5;
        private DevComponents.DotNetBar.ButtonItem ExpandDetailsToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem CompactDetailsToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem CursorWidthMenu;
        private DevComponents.DotNetBar.ButtonItem CursorWidth1;
        private DevComponents.DotNetBar.ButtonItem CursorWidth3;
        private DevComponents.DotNetBar.ButtonItem CursorWidth5;
        private DevComponents.DotNetBar.ButtonItem OptionsMenu;
        private DevComponents.DotNetBar.ButtonItem TTHelpMenu;
        private DevComponents.DotNetBar.ButtonItem OpenMenu_Quick_Select_Channels;
        private DevComponents.DotNetBar.ButtonItem OpenFileForComparisonMenu_Quick_Select_Channels;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator6;
        private DevComponents.DotNetBar.ButtonItem ValuesOnChartBackgroundMenu;
        private DevComponents.DotNetBar.ButtonItem ValuesOnBalloonMenu;
        private DevComponents.DotNetBar.ButtonItem eventToolStripMenuItem;
        private DevComponents.DotNetBar.ButtonItem eventLineWidthMenu;
        private DevComponents.DotNetBar.ButtonItem EventWidth1;
        private DevComponents.DotNetBar.ButtonItem EventWidth3;
        private DevComponents.DotNetBar.ButtonItem EventWidth5;
        private DevComponents.DotNetBar.ButtonItem eventLinePatternMenu;
        private DevComponents.DotNetBar.ButtonItem showEventOffset;
        private DevComponents.DotNetBar.ButtonItem eventSolidLine;
        private DevComponents.DotNetBar.ButtonItem eventDashLine;
        private DevComponents.DotNetBar.ButtonItem eventDashDotLine;
        private DevComponents.DotNetBar.ButtonItem eventDotLine;
        private DevComponents.DotNetBar.ButtonItem eventSmallDotLine;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator7;
        private DevComponents.DotNetBar.ButtonItem showEventIndex;
        private DevComponents.DotNetBar.ButtonItem eventLineColorMenu;
        private DevComponents.DotNetBar.ButtonItem PlayButton;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator8;
        private DevComponents.DotNetBar.ButtonItem AutoSplitPositionMenu;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator9;
        private DevComponents.DotNetBar.ButtonItem ApplySavedChannelPropertiesMenu;
        private DevComponents.DotNetBar.ButtonItem ClearHistoryMenu;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator10;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator11;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator12;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator13;
        private DevComponents.DotNetBar.ButtonItem UserInteractionWhileOpeningFilesMenuItem;
        private DevComponents.DotNetBar.ButtonItem AutomaticallyDeleteDuplicateChannelsMenuItem;
        private DevComponents.DotNetBar.ButtonItem AskTheUserWhetherToShowDuplicateChannelsMenuItem;
        private DevComponents.DotNetBar.ButtonItem LayoutListManagementMenu;
        private DevComponents.DotNetBar.ButtonItem FileBasedLayoutListMenu;
        private DevComponents.DotNetBar.ButtonItem CommonLayoutListMenu;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator14;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator15;
        private DevComponents.DotNetBar.ButtonItem bandsVisibilityMenu;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator16;
        private DevComponents.DotNetBar.ButtonItem AxesGridManagementMenu;
        private DevComponents.DotNetBar.ButtonItem showXAxisGridLinesMenu;
        private DevComponents.DotNetBar.ButtonItem showYAxesGridLinesMenu;
        private DevComponents.DotNetBar.ButtonItem axesGridLinesColorMenu;
        /// <summary>
        /// Passed to the file loader and to each chart to show progress. It is docked at the top of
        /// chartcontainer and starts hidden.
        /// </summary>
        private ProgressBar progressBarX1;
        private DevComponents.DotNetBar.ButtonItem ToMaximumSamplingRate;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator17;
        private DevComponents.DotNetBar.ButtonItem dateAxisToolStripMenuItem;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator20;
        private DevComponents.DotNetBar.ButtonItem mdfParserMenu;
        private DevComponents.DotNetBar.ButtonItem useTheFastestParserDependingOnMDFVersion;
        private DevComponents.DotNetBar.ButtonItem alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions;
        private DevComponents.DotNetBar.LabelItem toolStripSeparator21;
        private DevComponents.DotNetBar.ButtonItem CSVHeaderMenu;
        private DevComponents.DotNetBar.ButtonItem CSVHeaderIsDisplaynameMenu;
        private DevComponents.DotNetBar.ButtonItem CSVHeaderIsFactorynameMenu;
        private DevComponents.DotNetBar.ButtonItem addExtendedChannelProperiesToCSVMenu;
        private DevComponents.DotNetBar.ButtonItem fontSizeMenu;
        private DevComponents.DotNetBar.ButtonItem fontSize100x100;
        private DevComponents.DotNetBar.ButtonItem fontSize90x100;
        private DevComponents.DotNetBar.ButtonItem fontSize80x100;
        private DevComponents.DotNetBar.ButtonItem fontSize70x100;
        private DevComponents.DotNetBar.ButtonItem maxPointCountMenu;
        private DevComponents.DotNetBar.Separator toolStripSeparator18;
        private DevComponents.DotNetBar.Separator toolStripSeparator19;
        private DevComponents.DotNetBar.ButtonItem YValuesAreInterpolatedMenu;

        /// <summary>
        /// Builds the form in a fixed order: field defaults, designer controls, DPI multiplier,
        /// message registration, remoting, settings object, menus, chart, then settings on the
        /// chart. FileDaAprire names a file to open at once. If it does not exist, opening is
        /// deferred to pendingMessagesTimer_Tick.
        /// </summary>
        public FrmMDI(string FileDaAprire)
        {
            initialization_done_flag = false;
            set_win_state_max_request = false;
            form_painted_flag = false;
            _app_styke = "Solid";
            open_file_at_startup_pending = false;
            chart_tooltip_enabled = false;
            y_values_are_interpolated = true;
            current_values_on_chart_background = false;
            current_values_on_balloon = false;
            chart_height_percentage = 100;
            maximum_point_count = 100000000;
            auto_split_position = true;
            apply_saved_channel_properties = true;
            automatically_delete_duplicate_channels = true;
            ask_user_to_show_duplicate_channels = false;
            new_cursor_count = 1;
            new_cursor_width = 1;
            new_event_width = 1;
            event_offset_on_annotation = true;
            event_index_on_annotation = true;
            _event_color = Color.Green;
            _AxisGridlinesColor = Color.LightGray;
            show_x_axis_grid_lines = true;
            show_y_axes_grid_lines = true;
            show_marker_bands = false;
            _BalancedMdfParser = false;
            ClearCSVheaderfiledname_enabled = false;
            extern_file_DisplayName = "DisplayName";
            InitializeComponent();
            Icon = Properties.Resources.chart3b;
            it_is_forbidden_to_select_mainform_controls = false;
            // The multiplier must be computed before MacroCaricaLinguaForm, which receives it as
            // an argument.
            ProjectLibrary.screenBasedMultiplier = TorriRix.ScreenInfo.GetScreenBasedMultiplier(this);
            // Registration happens here, before any message can reach WndProc, whose comparisons
            // use the registered WM_ECTDN ids.
            GallaNor.CommonModuleAC.Register_WM_ECTDN_x();
            remotingStartStop = new RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass();
            // Fills remotableChartValueGetSet, which CreateChart passes to the chart further down.
            remotingStartStop.InitRemoting(ref remotableChartValueGetSet);
            sharedChannelValues = new GallaNor.ECTSharedChartingTooolChannelValueClass();
            projectLibrary = new ProjectLibrary();
            ElneTix.LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, Name, DoNotStretch: false, ProjectLibrary.screenBasedMultiplier);
            // The settings object must exist before TranslateMenus and ApplySettingsToChart,
            // because both read from it.
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj = new LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, Assembly.GetExecutingAssembly().GetName().Name);
            // When MainManuModuleIsNOTRunning returns false, the notify flag becomes 1. Once the
            // chart exists it is raised to 2, and the next timer tick sends NotifyMainMenu(1) and
            // moves it to 3. Both branches request maximization.
            if (!GallaNor.ProcessAndWindowModule.MainManuModuleIsNOTRunning())
            {
                ProjectLibrary.extern_pending_notify_flag = 1;
                set_win_state_max_request = true;
            }
            else
            {
                set_win_state_max_request = true;
            }
            TranslateMenus();
            ResizeToolbarImages();
            // The zoom buttons stay hidden until the chart reports more than one zoom entry,
            // either through Chart_ZoomEvent or UpdateMenuState.
            previousZoomMenuItem.Visible = false;
            ZoomOutToolStripMenuItem.Visible = false;
            // RecalcLayout followed by Refresh makes the bar re-measure after item visibility
            // changes. The same pair follows every visibility change on the bar in this class.
            MainToolStripDev.RecalcLayout();
            MainToolStripDev.Refresh();
            // CreateChart must precede ApplySettingsToChart, which reads chart.ChartName and
            // writes many chart properties.
            CreateChart();
            ApplySettingsToChart();
            // Only a 1 set above is promoted to 2, so the main menu notification happens only when
            // the check above set the flag.
            if (ProjectLibrary.extern_pending_notify_flag == 1)
            {
                ProjectLibrary.extern_pending_notify_flag = 2;
            }
            // The selection handler is attached only after the initial text is set, so setting
            // that text cannot reach SegmentCountCombo_SelectedIndexChanged.
            SegmentCountCombo.Text = "1";
            SegmentCountCombo.SelectedIndexChanged += new EventHandler(SegmentCountCombo_SelectedIndexChanged);
            Text = ElneTix.LanguageAndUIStaticClass.Tr("MainFormTitle");
            // Both session lists start empty, so FrmMDI_FormClosing can clear them even if nothing
            // was opened.
            ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main = new List<ElneTix.SessionClass>();
            ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare = new List<ElneTix.SessionClass>();
            // File.Exists is false both for "" and for a missing path, so either case defers
            // opening to the timer.
            if (File.Exists(FileDaAprire))
            {
                // This path uses fromstartup: true, so OpenMainFile passes fileorfolder false to
                // the loader.
                OpenMainFile(FileDaAprire, fromstartup: true, out var _, out var _);
                chart.SetSplitter();
                initialization_done_flag = true;
            }
            else
            {
                open_file_at_startup_pending = true;
            }
            // Attached only after ApplySettingsToChart has set dateAxisToolStripMenuItem.Checked
            // from the "DateAxis" setting, so that initial check mark does not run the
            // seconds/date conversion.
            dateAxisToolStripMenuItem.Click += new EventHandler(dateAxisToolStripMenuItem_Click);
            // OpenMainFile re-enables the timer itself. This line covers the deferred path, where
            // nothing has been opened yet.
            pendingMessagesTimer.Enabled = true;
            // A non-empty name that produced no series, whether it failed to load or did not
            // exist, hides the form and sets extern_pending_quit. The timer then closes the form
            // once it is the only open form, and the deferred open never runs because the form is
            // not Visible.
            if (FileDaAprire != "" && chart.GetSeriesCount() == 0)
            {
                Visible = false;
                ProjectLibrary.extern_pending_quit = true;
            }
        }

        /// <summary>
        /// Builds a file-mode chart bound to this process id, the remoting interface, the shared
        /// channel values and the progress bar. It subscribes the form's handlers and docks the
        /// chart, hidden, in chartcontainer. Called by the constructor and by ClearSide for the
        /// main side.
        /// </summary>
        private void CreateChart()
        {
            chart = new ZentaRio.ELVENOChart(Process.GetCurrentProcess().Id, ZentaRio.ELVENOChart.ChartMode.FILEMODE, this, remotableChartValueGetSet, sharedChannelValues, progressBarX1);
            chart.Resize += new EventHandler(Chart_Resize);
            chart.CompactExpandChannelsEvent += new EventHandler(Chart_CompactExpandEvent);
            chart.CompactExpandDetailsEvent += new EventHandler(Chart_CompactExpandEvent);
            chart.ZoomEvent += new EventHandler(Chart_ZoomEvent);
            chart.SetMainFormMenu += new EventHandler(Chart_SetMainFormMenu);
            chart.PlayStopped += new EventHandler(Chart_PlayStopped);
            chart.CurrentFileChanged += new EventHandler(Chart_CurrentFileChanged);
            // Starts hidden. OpenMainFile, OpenComparisonFile and ApplySettingsToChart show it
            // only when GetSeriesCount() is above zero.
            chart.Visible = false;
            chart.Dock = DockStyle.Fill;
            chart.SnapToNearestDataPoint(value: true);
            chartcontainer.Controls.Add(chart);
        }

        /// <summary>
        /// Keeps the two details menu items mutually exclusive, driven by the chart's
        /// ListaDettagliCompattata state. Both the channel and the details compact/expand events of
        /// the chart land here, but only the details items are updated.
        /// </summary>
        private void Chart_CompactExpandEvent(object sender, EventArgs e)
        {
            if (chart.ListaDettagliCompattata)
            {
                ExpandDetailsToolStripMenuItem.Checked = true;
                CompactDetailsToolStripMenuItem.Checked = false;
            }
            else
            {
                ExpandDetailsToolStripMenuItem.Checked = false;
                CompactDetailsToolStripMenuItem.Checked = true;
            }
        }

        /// <summary>
        /// Lets the chart request a full recomputation of the menu enabled states after its own
        /// changes.
        /// </summary>
        private void Chart_SetMainFormMenu(object sender, EventArgs e)
        {
            UpdateMenuState();
        }

        /// <summary>
        /// Resets the play button when the chart stops playing on its own, mirroring the else
        /// branch of PlayButton_Click.
        /// </summary>
        private void Chart_PlayStopped(object sender, EventArgs e)
        {
            PlayButton.Image = Properties.Resources.play_16;
            PlayButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Play");
        }

        /// <summary>
        /// Worked example: with 3 entries in ZoomHandler, the previous-zoom button is shown with
        /// "(2)" appended and zoom out appears. With 1 entry, both are hidden.
        /// </summary>
        private void Chart_ZoomEvent(object sender, EventArgs e)
        {
            previousZoomMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
            previousZoomMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom") + "(" + (chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            ZoomOutToolStripMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
            MainToolStripDev.RecalcLayout();
            MainToolStripDev.Refresh();
        }

        /// <summary>
        /// Re-applies the chart's layout whenever the chart control is resized.
        /// </summary>
        private void Chart_Resize(object sender, EventArgs e)
        {
            chart.Apply_CurrentFormLayout();
        }

        /// <summary>
        /// Close goes through FrmMDI_FormClosing, which refuses while a file is loading.
        /// </summary>
        private void ExitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Recreates the main chart, then opens a file with fromstartup false, which makes the
        /// loader's fileorfolder flag true. Any comparison side is dropped as well, because the
        /// whole chart instance is replaced.
        /// </summary>
        private void OpenMenu_Quick_Click(object sender, EventArgs e)
        {
            ClearSide(ElneTix.CommonEnums.SIDE.MAIN);
            OpenMainFile("", fromstartup: false, out var _, out var _);
            // SetSplitter runs after each main open, whether or not the load succeeded.
            chart.SetSplitter();
        }

        /// <summary>
        /// Empties one side of the chart. For MAIN it first saves changed layouts and stops
        /// playback and the current-values worker, then disposes the chart and builds a new one
        /// with settings reapplied. For COMPARED only that side's series group is cleared.
        /// GC.Collect runs in both cases.
        /// </summary>
        private void ClearSide(ElneTix.CommonEnums.SIDE side)
        {
            // Hidden while clearing. OpenMainFile or OpenComparisonFile set visibility again
            // afterwards.
            chart.Visible = false;
            if (side == ElneTix.CommonEnums.SIDE.MAIN)
            {
                chart.SaveAllLayoutIfChanged();
                chart.PlayTask = false;
                chart.StopUpdateCurrentValuesWorker("OPEN");
                // Pumps pending messages and waits 500 ms after the worker stop request, before
                // any series is removed. FrmMDI_FormClosing uses the same sequence.
                Application.DoEvents();
                System.Threading.Thread.Sleep(500);
            }
            // Series grid events are locked only around ClearSeriesGroup and unlocked right after,
            // so the grid does not react while its rows are removed.
            chart.LockSeriesDataGridEvents(lockFlag: true);
            chart.ClearSeriesGroup(side, "");
            chart.LockSeriesDataGridEvents(lockFlag: false);
            if (side == ElneTix.CommonEnums.SIDE.MAIN)
            {
                // The old chart is taken out of the container and its main and zoom chart events
                // are unsubscribed before disposal. chart is null only briefly, until CreateChart
                // assigns the new instance.
                chartcontainer.Controls.Remove(chart);
                chart.UnsubscribeMainChartEvents();
                chart.UnsubscribeZoomChartEvents();
                chart.Dispose();
                chart = null;
                CreateChart();
                ApplySettingsToChart();
            }
            // Forces a collection after series have been dropped, before a new file is loaded.
            GC.Collect();
        }

        /// <summary>
        /// Opens a main file in stages. LoadSessionsAndParts finds sessions, with fileName passed
        /// by reference so the loader may change it. SelectSessionAndPart then picks one session
        /// and part, and LoadPartData loads that part into the MAIN side. loadResult and
        /// loadMessage come straight from the loader, and every caller in this class discards them.
        /// Whatever the outcome, the method ends by setting visibility, clicking the default
        /// channel button, resetting the view and re-enabling the timer and closing.
        /// </summary>
        private void OpenMainFile(string fileName, bool fromstartup, out int loadResult, out string loadMessage)
        {
            // 0 is passed here, where OpenComparisonFile passes 1 to the same loader.
            int num = 0;
            loadResult = 0;
            loadMessage = null;
            // Blocks form closing and pauses the timer for the whole load. Both are restored at
            // the end, whatever the outcome.
            it_is_forbidden_to_select_mainform_controls = true;
            pendingMessagesTimer.Enabled = false;
            bool SingleSelectSession = true;
            List<ElneTix.SessionClass> sessions_found = new List<ElneTix.SessionClass>();
            // Startup callers produce fileorfolder false and OpenMenu_Quick_Click produces true.
            // OpenMenu_Quick_Select_Channels_Click also passes fromstartup true.
            bool fileorfolder = !fromstartup;
            List<int> ExporterType = new List<int>();
            if (ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts(this, progressBarX1, SingleSelectSession, num, fileorfolder, ExporterType, ref fileName, ref sessions_found, out loadResult, out loadMessage))
            {
                int iSessionIndex = 0;
                int iPartIndex = 0;
                if (ElneTix.SessionAndPartStaticClass.SelectSessionAndPart(this, SingleSelectSession, sessions_found, ref iSessionIndex, ref iPartIndex))
                {
                    // The static main session list is replaced only after a session and part have
                    // been chosen. A cancelled or failed step leaves the previous list in place.
                    ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main = sessions_found;
                    ElneTix.SessionAndPartStaticClass.Parte_Main = sessions_found[iSessionIndex].parti[iPartIndex];
                    Cursor.Current = Cursors.WaitCursor;
                    // fromstartup is forwarded as LoadPartData's last argument, the position where
                    // OpenComparisonFile passes SecondYfile_Select_Channels.
                    if (chart.LoadPartData(this, ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main[iSessionIndex], iSessionIndex, ElneTix.SessionAndPartStaticClass.Parte_Main, iPartIndex, ElneTix.CommonEnums.SIDE.MAIN, fromstartup))
                    {
                        // A freshly recreated chart may report zero sides, and the first
                        // successful main load raises the count to one.
                        if (chart.GetSideCount() < 1)
                        {
                            chart.SetSideCount(1);
                        }
                        // ApplySettingsToChart runs after layouts start. It also refreshes the
                        // title with the new ChartName[0] and recomputes menu states from the
                        // loaded series.
                        chart.StartLayouts(hideGridDuringUpdate: true);
                        ApplySettingsToChart();
                        // Whether the date axis item is enabled depends on the loaded durations,
                        // so it is refreshed only after a successful load.
                        UpdateDateAxisMenu();
                    }
                }
                Cursor.Current = Cursors.Default;
            }
            // Runs even if loading failed or was cancelled. An empty chart stays hidden, and the
            // view reset is told whether two sides are present.
            chart.Visible = chart.GetSeriesCount() > 0;
            chart.ClickDefaultChannelButton();
            chart.ResetFullView(chart.GetSideCount() == 2);
            pendingMessagesTimer.Enabled = true;
            it_is_forbidden_to_select_mainform_controls = false;
        }

        /// <summary>
        /// Reads each general setting with its default, checks the matching menu items and pushes
        /// the value into the chart, ending with UpdateMenuState. Some branches also write settings
        /// back: the background and layout list helpers save their choice, and invalid cursor or
        /// event widths are rewritten as "1". Called after chart creation, after each successful
        /// load and after the comparison file closes.
        /// </summary>
        private void ApplySettingsToChart()
        {
            string text = ElneTix.LanguageAndUIStaticClass.Tr("MainFormTitle");
            // The title shows the main side's name here. Chart_CurrentFileChanged switches it to
            // the other side's name when that side becomes current.
            Text = text + " [" + chart.ChartName[0] + "]";
            bool hasSeries = chart.GetSeriesCount() > 0;
            chart.Visible = hasSeries;
            // A missing "WhiteBackground" setting defaults to true, so a first run uses the white
            // background. Any value other than bool.TrueString chooses black.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString)
            {
                SetWhiteBackground();
            }
            else
            {
                SetBlackBackground();
            }
            // The "CommonLayout" setting defaults to false, which selects the file based layout
            // list.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonLayout", bool.FalseString).settingValue == bool.TrueString)
            {
                UseCommonLayoutList();
            }
            else
            {
                UseFileBasedLayoutList();
            }
            int cursorWidth;
            // Worked example: a stored "7" parses to 7, and "abc" fails to parse and leaves 0.
            // Both hit the default branch, which rewrites "Cursorwidth" as "1" and checks width 1.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out cursorWidth);
            switch (cursorWidth)
            {
                case 1:
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth1.Checked = true;
                    break;
                case 3:
                    CursorWidth1.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth3.Checked = true;
                    break;
                case 5:
                    CursorWidth1.Checked = false;
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = true;
                    break;
                default:
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting("1"));
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth1.Checked = true;
                    break;
            }
            // Read again after the switch, so a value repaired to "1" above is what the chart
            // receives.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out new_cursor_width);
            chart.RigeneraCursori(new_cursor_width);
            // Any stored count other than 2, including unparsable text, gives one cursor. Unlike
            // the width, this setting is not rewritten.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorcount", "1").settingValue, out new_cursor_count);
            if (new_cursor_count == 2)
            {
                cursor1ToolStripMenuItem.Checked = false;
                cursor2ToolStripMenuItem.Checked = true;
                chart.SetCursorsCount(2);
            }
            else
            {
                cursor1ToolStripMenuItem.Checked = true;
                cursor2ToolStripMenuItem.Checked = false;
                chart.SetCursorsCount(1);
            }
            // bool.TryParse sets the field to false when the stored text is not a boolean, so a
            // corrupt value turns the option off rather than keeping the field's earlier default.
            // The same holds for every bool.TryParse below.
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ChartToolTip", bool.TrueString).settingValue, out chart_tooltip_enabled);
            TTHelpMenu.Checked = chart_tooltip_enabled;
            chart.SetToolTips(chart_tooltip_enabled);
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("YValuesAreInterpolated", bool.TrueString).settingValue, out y_values_are_interpolated);
            YValuesAreInterpolatedMenu.Checked = y_values_are_interpolated;
            chart.SetYValuesAreInterpolated(y_values_are_interpolated);
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnChartBackground", bool.FalseString).settingValue, out current_values_on_chart_background);
            ValuesOnChartBackgroundMenu.Checked = current_values_on_chart_background;
            chart.SetCurrentValuesOnChartBackground(current_values_on_chart_background);
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnBalloon", bool.FalseString).settingValue, out current_values_on_balloon);
            ValuesOnBalloonMenu.Checked = current_values_on_balloon;
            chart.SetCurrentValuesOnBalloon(current_values_on_balloon);
            // Unlike the other keys, the default here is passed as the number 100 instead of a
            // string.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesFontSizePercentage", 100).settingValue, out chart_height_percentage);
            // 90, 80 and 70 check their own items. Any other value checks 100%, while the chart
            // below still receives the value as read.
            switch (chart_height_percentage)
            {
                case 90:
                    fontSize100x100.Checked = false;
                    fontSize90x100.Checked = true;
                    fontSize80x100.Checked = false;
                    fontSize70x100.Checked = false;
                    break;
                case 80:
                    fontSize100x100.Checked = false;
                    fontSize90x100.Checked = false;
                    fontSize80x100.Checked = true;
                    fontSize70x100.Checked = false;
                    break;
                case 70:
                    fontSize100x100.Checked = false;
                    fontSize90x100.Checked = false;
                    fontSize80x100.Checked = false;
                    fontSize70x100.Checked = true;
                    break;
                default:
                    fontSize100x100.Checked = true;
                    fontSize90x100.Checked = false;
                    fontSize80x100.Checked = false;
                    fontSize70x100.Checked = false;
                    break;
            }
            chart.SetCurrentValuesFontSizePercentage(chart_height_percentage);
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutoSplitPosition", bool.TrueString).settingValue, out auto_split_position);
            AutoSplitPositionMenu.Checked = auto_split_position;
            chart.SetAutoSplitPosition(auto_split_position);
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ApplySavedChannelProperties", bool.TrueString).settingValue, out apply_saved_channel_properties);
            ApplySavedChannelPropertiesMenu.Checked = apply_saved_channel_properties;
            chart.SetApplySavedChannelProperties(apply_saved_channel_properties);
            // These two duplicate-channel options only update their menu items here. Nothing in
            // this class passes them to the chart.
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutomaticallyDeleteDuplicateChannels", bool.TrueString).settingValue, out automatically_delete_duplicate_channels);
            AutomaticallyDeleteDuplicateChannelsMenuItem.Checked = automatically_delete_duplicate_channels;
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels", bool.FalseString).settingValue, out ask_user_to_show_duplicate_channels);
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Checked = ask_user_to_show_duplicate_channels;
            string pattern;
            // If reading the setting throws, the pattern falls back to _app_styke.
            try
            {
                pattern = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventLinePattern", _app_styke).settingValue;
            }
            catch
            {
                pattern = _app_styke;
            }
            // Patterns are matched by exact name, and unknown text becomes Solid. Only the
            // matching item is checked here; the other pattern items keep their previous state.
            switch (pattern)
            {
                case "Solid":
                    chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Solid;
                    eventSolidLine.Checked = true;
                    break;
                case "Dash":
                    chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Dash;
                    eventDashLine.Checked = true;
                    break;
                case "DashDot":
                    chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.DashDot;
                    eventDashDotLine.Checked = true;
                    break;
                case "Dot":
                    chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Dot;
                    eventDotLine.Checked = true;
                    break;
                case "SmallDot":
                    chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.SmallDot;
                    eventSmallDotLine.Checked = true;
                    break;
                default:
                    chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Solid;
                    eventSolidLine.Checked = true;
                    break;
            }
            // Width values follow the same repair rule as the cursor width: anything other than 1,
            // 3 or 5 rewrites "EventLineWidth" as "1" and checks width 1. At that point
            // chart.eventLineWidth has already been given the parsed value.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventLineWidth", "1").settingValue, out new_event_width);
            chart.eventLineWidth = new_event_width;
            switch (new_event_width)
            {
                case 1:
                    EventWidth3.Checked = false;
                    EventWidth5.Checked = false;
                    EventWidth1.Checked = true;
                    break;
                case 3:
                    EventWidth1.Checked = false;
                    EventWidth5.Checked = false;
                    EventWidth3.Checked = true;
                    break;
                case 5:
                    EventWidth1.Checked = false;
                    EventWidth3.Checked = false;
                    EventWidth5.Checked = true;
                    break;
                default:
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new LandaVik.AppLevelECTSetting("1"));
                    EventWidth3.Checked = false;
                    EventWidth5.Checked = false;
                    EventWidth1.Checked = true;
                    break;
            }
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventOffsetOnAnnotation", bool.TrueString).settingValue, out event_offset_on_annotation);
            showEventOffset.Checked = event_offset_on_annotation;
            chart.EventOffsetOnAnnotation = event_offset_on_annotation;
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventIndexOnAnnotation", bool.TrueString).settingValue, out event_index_on_annotation);
            showEventIndex.Checked = event_index_on_annotation;
            chart.EventIndexOnAnnotation = event_index_on_annotation;
            // Colors are stored as the decimal text of their OLE value, so Color.Green's default
            // is "32768". Text that fails to convert falls back to green.
            string s = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventLineColor", ColorTranslator.ToOle(Color.Green).ToString()).settingValue;
            try
            {
                _event_color = ColorTranslator.FromOle(Convert.ToInt32(s));
            }
            catch
            {
                _event_color = Color.Green;
            }
            chart.EventLineColor = _event_color;
            chart.RegenEvents();
            // If the conversion fails, the previous _AxisGridlinesColor is kept, which is
            // LightGray from the constructor on first use.
            string s2 = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AxisGridLineColor", ColorTranslator.ToOle(Color.LightGray).ToString()).settingValue;
            try
            {
                _AxisGridlinesColor = ColorTranslator.FromOle(Convert.ToInt32(s2));
            }
            catch
            {
            }
            chart.AxisGridLineColor = _AxisGridlinesColor;
            // The default here is TrueString, while the field itself starts false in the
            // constructor.
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowMarkerBands", bool.TrueString).settingValue, out show_marker_bands);
            bandsVisibilityMenu.Checked = show_marker_bands;
            chart.ShowMarkerBands = show_marker_bands;
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowXAxisGridLines", bool.TrueString).settingValue, out show_x_axis_grid_lines);
            showXAxisGridLinesMenu.Checked = show_x_axis_grid_lines;
            chart.ShowXAxisGridLines = show_x_axis_grid_lines;
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowYAxesGridLines", bool.TrueString).settingValue, out show_y_axes_grid_lines);
            showYAxesGridLinesMenu.Checked = show_y_axes_grid_lines;
            chart.ShowYAxesGridLines = show_y_axes_grid_lines;
            // Grid lines on both axes are regenerated once their visibility and color have all
            // been set.
            chart.RegenXAxisGridLines();
            chart.RegenYAxesGridLines();
            chart.SetSeriesSegment();
            PlayButton.Image = Properties.Resources.play_16;
            // Play is available only when ChartControlTimeFlag returns true for the loaded data.
            PlayButton.Enabled = chart.ChartControlTimeFlag();
            // The "DateAxis" default is passed as false, and only exact bool.TrueString text
            // checks the item. On the constructor call, the Click handler is not attached yet.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString)
            {
                dateAxisToolStripMenuItem.Checked = true;
            }
            else
            {
                dateAxisToolStripMenuItem.Checked = false;
            }
            // The TrueString default selects the fastest parser on a first run.
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("BalancedMDFParser", bool.TrueString).settingValue, out _BalancedMdfParser);
            useTheFastestParserDependingOnMDFVersion.Checked = _BalancedMdfParser;
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Checked = !_BalancedMdfParser;
            extern_file_DisplayName = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVHeaderFieldName", "DisplayName").settingValue;
            if (extern_file_DisplayName == "DisplayName")
            {
                CSVHeaderIsFactorynameMenu.Checked = false;
                CSVHeaderIsDisplaynameMenu.Checked = true;
            }
            else
            {
                CSVHeaderIsDisplaynameMenu.Checked = false;
                CSVHeaderIsFactorynameMenu.Checked = true;
            }
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVExtendedChannelProperties", bool.FalseString).settingValue, out ClearCSVheaderfiledname_enabled);
            addExtendedChannelProperiesToCSVMenu.Checked = ClearCSVheaderfiledname_enabled;
            // Refreshes the chart's quick grid for the current selection before menu states are
            // recomputed.
            chart.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            UpdateMenuState();
        }

        /// <summary>
        /// Picks the window title from the chart's current file. With two sides, a ChannelFileId
        /// equal to the MAIN side name shows ChartName[0] and anything else shows ChartName[1].
        /// With one side it shows ChartName[0]; with none it shows the bare title and calls Show().
        /// Text is assigned only when it differs from the current title.
        /// </summary>
        private void Chart_CurrentFileChanged(object sender, EventArgs e)
        {
            string text = ElneTix.LanguageAndUIStaticClass.Tr("MainFormTitle");
            string channelFileId = chart.ChannelFileId;
            if (chart.GetSideCount() == 2)
            {
                if (channelFileId == ElneTix.CommonEnums.SideName(ElneTix.CommonEnums.SIDE.MAIN))
                {
                    if (Text != text + " [" + chart.ChartName[0] + "]")
                    {
                        Text = text + " [" + chart.ChartName[0] + "]";
                    }
                }
                else if (Text != text + " [" + chart.ChartName[1] + "]")
                {
                    Text = text + " [" + chart.ChartName[1] + "]";
                }
            }
            else if (chart.GetSideCount() == 1)
            {
                if (Text != text + " [" + chart.ChartName[0] + "]")
                {
                    Text = text + " [" + chart.ChartName[0] + "]";
                }
            }
            else if (Text != text)
            {
                Text = text;
                Show();
            }
        }

        /// <summary>
        /// Recomputes enabled and visible states from the chart. Comparison opening needs at least
        /// one series, and the offset items need two sides. Exports and sampling-rate conversions
        /// need a single side plus conditions reported by the chart, and their tooltips list each
        /// condition marked V or X by CheckMark.
        /// </summary>
        private void UpdateMenuState()
        {
            bool enabled = chart.GetSeriesCount() > 0;
            CursorsMenuItem.Visible = enabled;
            OpenFileForComparisonMenu.Enabled = enabled;
            OpenFileForComparisonMenu_Quick.Enabled = enabled;
            OpenFileForComparisonMenu_Quick_Select_Channels.Enabled = enabled;
            OffsetMenuGroup.Enabled = chart.GetSideCount() == 2;
            offsetBetween2XValuesToolStripMenuItem.Enabled = chart.GetCursorsCount() == 2;
            CloseComparisonFileMenu.Enabled = chart.GetSideCount() == 2;
            PrintToolStripMenuItem.Enabled = enabled;
            ExportToolStripMenuItem.Enabled = enabled && chart.GetSideCount() == 1;
            EditMenu.Enabled = enabled;
            ChannelToolStripMenuItem.Enabled = enabled;
            // The four chart queries are evaluated once, then reused by every enable rule and
            // tooltip below.
            bool sameRate = chart.AllChannelsHaveTheSameSamplingRate();
            bool aligned = chart.SamplignTimesAreAlignedCode();
            bool variableRate = chart.IsSamplingRateVariable();
            bool noFloat = chart.NoFloatChannel();
            // Worked example: Duration[0] of 12.5 with the same rate, aligned times and one float
            // channel enables CSV, EBL and MDF export. The 2D format stays disabled, and its
            // tooltip's fourth line ends with ": X".
            ExportToCsvFileToolStripMenuItem.Enabled = chart.Duration[0] > 0.0 & sameRate & aligned;
            ExportToEBLfileToolStripMenuItem.Enabled = chart.Duration[0] > 0.0 & sameRate & aligned;
            ExportTo2DFormatToolStripMenuItem.Enabled = chart.Duration[0] > 0.0 & sameRate & aligned & noFloat;
            ExportToMDFFileToolStripMenuItem.Enabled = chart.Duration[0] > 0.0 & sameRate & aligned;
            if (chart != null)
            {
                ExportToCsvFileToolStripMenuItem.Tooltip = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0.0) + Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(sameRate) + Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(aligned);
            }
            if (chart != null)
            {
                ExportToEBLfileToolStripMenuItem.Tooltip = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0.0) + Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(sameRate) + Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(aligned);
            }
            if (chart != null)
            {
                ExportToMDFFileToolStripMenuItem.Tooltip = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0.0) + Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(sameRate) + Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(aligned);
            }
            if (chart != null)
            {
                ExportTo2DFormatToolStripMenuItem.Tooltip = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0.0) + Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(sameRate) + Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(aligned) + Environment.NewLine + "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("nofloatchannel") + " : " + CheckMark(noFloat);
            }
            editSeparator0.Visible = chart.Duration[0] > 0.0;
            // The two conversions exclude each other on rate. Constant needs all channels at the
            // same, variable rate; maximum needs differing rates that are not variable. Both also
            // need defined and aligned sampling times and exactly one side.
            ToConstantSamplingRate.Enabled = chart.Duration[0] > 0.0 & sameRate & variableRate & aligned && chart.GetSideCount() == 1;
            ToConstantSamplingRate.Tooltip = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0.0) + Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(sameRate) + Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingrateisvariable") + " : " + CheckMark(variableRate) + Environment.NewLine + "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(aligned) + Environment.NewLine + "5) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("only1fileloaded") + " : " + CheckMark(chart.GetSideCount() == 1);
            ToMaximumSamplingRate.Enabled = chart.Duration[0] > 0.0 & !sameRate & !variableRate & aligned && chart.GetSideCount() == 1;
            ToMaximumSamplingRate.Tooltip = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0.0) + Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("notallchannelshavethesamesamplingrate") + " : " + CheckMark(!sameRate) + Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingrateisnotvariable") + " : " + CheckMark(!variableRate) + Environment.NewLine + "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(aligned) + Environment.NewLine + "5) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("only1fileloaded") + " : " + CheckMark(chart.GetSideCount() == 1);
            // Same zoom button refresh as Chart_ZoomEvent.
            previousZoomMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
            previousZoomMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom") + "(" + (chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            ZoomOutToolStripMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
            MainToolStripDev.RecalcLayout();
            MainToolStripDev.Refresh();
        }

        /// <summary>
        /// Enables the date axis item according to chart.DateAxisAllowed for the two durations, and
        /// aligns its check mark with the "DateAxis" setting. The Click handler is detached around
        /// each assignment, so correcting the check mark cannot run dateAxisToolStripMenuItem_Click
        /// and its time offset conversion.
        /// </summary>
        private void UpdateDateAxisMenu()
        {
            dateAxisToolStripMenuItem.Enabled = chart.DateAxisAllowed(chart.Duration[0], chart.Duration[1]);
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString && !dateAxisToolStripMenuItem.Checked)
            {
                dateAxisToolStripMenuItem.Click -= new EventHandler(dateAxisToolStripMenuItem_Click);
                dateAxisToolStripMenuItem.Checked = true;
                dateAxisToolStripMenuItem.Click += new EventHandler(dateAxisToolStripMenuItem_Click);
            }
            // At most one of the two conditions can hold. A stored value that is neither boolean
            // string leaves the item unchanged.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.FalseString && dateAxisToolStripMenuItem.Checked)
            {
                dateAxisToolStripMenuItem.Click -= new EventHandler(dateAxisToolStripMenuItem_Click);
                dateAxisToolStripMenuItem.Checked = false;
                dateAxisToolStripMenuItem.Click += new EventHandler(dateAxisToolStripMenuItem_Click);
            }
        }

        /// <summary>
        /// Worked example: choosing "3" sets SegmentCount to 3, applies it without a full update
        /// and then recomputes sizes. The items are the strings "1" to "5", and Convert.ToInt32
        /// succeeds for each of them.
        /// </summary>
        private void SegmentCountCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            string text = SegmentCountCombo.Items[SegmentCountCombo.SelectedIndex].ToString();
            int num = Convert.ToInt32(text);
            chart.SegmentCount = num;
            chart.SetSegmentCount_WithoutUpdate(force: true);
            chart.SizeChanged_Code();
        }

        /// <summary>
        /// Refuses to close while a file is loading. Otherwise it detaches the date axis handler,
        /// closes the other open forms and saves changed layouts. It then stops playback and the
        /// current-values worker, marking it as not restartable, and waits. Finally it clears both
        /// session lists, deletes temporary files created since ApplicationStarter.StartTime and
        /// ends remoting.
        /// </summary>
        private void FrmMDI_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (it_is_forbidden_to_select_mainform_controls)
            {
                e.Cancel = true;
                return;
            }
            dateAxisToolStripMenuItem.Click -= new EventHandler(dateAxisToolStripMenuItem_Click);
            if (Application.OpenForms.Count > 1)
            {
                // The open forms are copied to an array first, because closing a form removes it
                // from Application.OpenForms, which would break enumeration of the live
                // collection.
                Form[] openForms = new Form[Application.OpenForms.Count];
                ((ICollection)Application.OpenForms).CopyTo(openForms, 0);
                foreach (Form openForm in openForms)
                {
                    if (openForm.Name != Name)
                    {
                        openForm.Close();
                    }
                }
            }
            chart.SaveAllLayoutIfChanged();
            chart.PlayTask = false;
            // Set before the stop request, so the worker cannot be started again while the
            // application shuts down.
            chart.itIsForbiddenToStartNewUpdateCurrentValuesWorkerBecauseTheApplicationIsClosing = true;
            chart.StopUpdateCurrentValuesWorker("FORMCLOSING");
            Application.DoEvents();
            System.Threading.Thread.Sleep(500);
            ElneTix.SessionAndPartStaticClass.ClearSessions(ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main);
            ElneTix.SessionAndPartStaticClass.ClearSessions(ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare);
            TorriRix.FileSystem.DeleteTemporaryFilesSinceDate(ApplicationStarter.StartTime);
            remotingStartStop.EndRemoting();
            remotingStartStop.Dispose();
        }

        private void FrmMDI_Load(object sender, EventArgs e)
        {
        }

        private void BlackBackgroundMenu_Click(object sender, EventArgs e)
        {
            SetBlackBackground();
        }

        /// <summary>
        /// Checks the black item, saves "WhiteBackground" as false and recolors the chart. An
        /// exception from the chart is only logged through SuperDebugPrint, and the
        /// null-conditional call skips recoloring when no chart exists.
        /// </summary>
        private void SetBlackBackground()
        {
            BlackBackgroundMenu.Checked = true;
            WhiteBackgroundMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new LandaVik.AppLevelECTSetting(bool.FalseString));
            try
            {
                chart?.SetBackgroundColor();
            }
            catch (Exception ex)
            {
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
            }
        }

        private void WhiteBackgroundMenu_Click(object sender, EventArgs e)
        {
            SetWhiteBackground();
        }

        /// <summary>
        /// Checks the white item, saves "WhiteBackground" as true and recolors the chart.
        /// </summary>
        private void SetWhiteBackground()
        {
            WhiteBackgroundMenu.Checked = true;
            BlackBackgroundMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new LandaVik.AppLevelECTSetting(bool.TrueString));
            chart.SetBackgroundColor();
        }

        private void AboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string text = "";
            string s = "";
            string text2 = "";
            string text3 = "";
            string text4 = "";
            string result = projectLibrary.GetAppTitle();
            Assembly assembly = GetType().Assembly;
            string result2 = assembly.GetName().Version.ToString();
            object[] customAttributes = assembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), inherit: false);
            if (customAttributes.Length == 1)
            {
                s = ((AssemblyCompanyAttribute)customAttributes[0]).Company;
            }
            customAttributes = assembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), inherit: false);
            if (customAttributes.Length == 1)
            {
                text2 = ((AssemblyCopyrightAttribute)customAttributes[0]).Copyright;
            }
            customAttributes = assembly.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), inherit: false);
            if (customAttributes.Length == 1)
            {
                text3 = ((AssemblyDescriptionAttribute)customAttributes[0]).Description;
            }
            customAttributes = assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), inherit: false);
            if (customAttributes.Length == 1)
            {
                text4 = ((AssemblyProductAttribute)customAttributes[0]).Product;
            }
            new IxneLor.AboutBox(text, result, result2, s, text2, text3, text4, ShowDisclaimer: true).ShowDialog(ApplicationStarter.MainWindow);
        }

        /// <summary>
        /// Replaces each menu caption with its Tr translation. It also loads "MaximumPointCount"
        /// (default "50000000") into maximum_point_count for the max point caption. It is called
        /// from the constructor, before ApplySettingsToChart.
        /// </summary>
        private void TranslateMenus()
        {
            FileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("File");
            OpenMenu_Quick.Text = ElneTix.LanguageAndUIStaticClass.Tr("Open_Q");
            OpenMenu_Quick_Select_Channels.Text = ElneTix.LanguageAndUIStaticClass.Tr("Open_Q_ChannelSelection");
            OpenMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Open");
            manageChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ManageSeries");
            ToConstantSamplingRate.Text = ElneTix.LanguageAndUIStaticClass.Tr("To_Constant_SR");
            ToMaximumSamplingRate.Text = ElneTix.LanguageAndUIStaticClass.Tr("To_Maximum_SR");
            OpenFileForComparisonMenu_Quick.Text = ElneTix.LanguageAndUIStaticClass.Tr("OpenCompare_Q");
            OpenFileForComparisonMenu_Quick_Select_Channels.Text = ElneTix.LanguageAndUIStaticClass.Tr("OpenCompare_Q_ChannelSelection");
            OpenFileForComparisonMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("OpenCompare");
            CloseComparisonFileMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CloseCompare");
            PrintToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Print");
            ExportToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Export");
            ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportTC");
            ExportImageMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportImage");
            ExportToCsvFileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportCSV");
            ExportToEBLfileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportEBL");
            ExportToMDFFileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportMDF");
            ExportTo2DFormatToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Export2D");
            ExitToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Exit");
            ChannelToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Channels");
            HideAllToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Hide_all");
            ShowAllToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Show_all");
            previousZoomMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom");
            ZoomOutToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ZoomOut");
            CursorWidthMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CursorWidth");
            EditMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Edit");
            OffsetMenuGroup.Text = ElneTix.LanguageAndUIStaticClass.Tr("Offset");
            offsetValueToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("OffsetValue");
            offsetBetween2XValuesToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("OffsetBetween2XValues");
            CompactChannelsToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Compact");
            ExpandChannelsToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Expand");
            CompactDetailsToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("CompactDetails");
            ExpandDetailsToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExpandDetails");
            BackgroundColorMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("BackgroundColor");
            BlackBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("BlackBackground");
            WhiteBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("WhiteBackground");
            AxesGridManagementMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AxesGridManagement");
            showXAxisGridLinesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowTheXAxisGrid");
            showYAxesGridLinesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowTheYAxesGrid");
            axesGridLinesColorMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("SetAxisGridColour");
            LayoutListManagementMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutCatalogManagement");
            FileBasedLayoutListMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutCatalog_File");
            CommonLayoutListMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutCatalog_Common");
            SegmentCountToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("SegmentCount");
            CursorsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Cursors");
            eventToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("Events");
            eventLineWidthMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLineWidth");
            eventLinePatternMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern");
            eventLineColorMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLineColor");
            showEventOffset.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowEventOffset");
            showEventIndex.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowEventIndex");
            eventSolidLine.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_Solid");
            eventDashLine.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_Dash");
            eventDashDotLine.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_DashDot");
            eventDotLine.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_Dot");
            eventSmallDotLine.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_SmallDot");
            bandsVisibilityMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("BandVisibility");
            PlayButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Play");
            TTHelpMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ChartToolTip");
            ValuesOnBalloonMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CurrentValuesOnBalloon");
            fontSizeMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("FontSizeInPercentage");
            AutoSplitPositionMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AutoSplitPosition");
            YValuesAreInterpolatedMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("YValuesAreInterpolated");
            ValuesOnChartBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CurrentValuesOnChartBackground");
            ApplySavedChannelPropertiesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ApplySavedChannelProperties");
            ClearHistoryMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ClearChannelPropertiesHistory");
            UserInteractionWhileOpeningFilesMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("UserInteractionWhileOpeningFiles");
            AutomaticallyDeleteDuplicateChannelsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("AutomaticallyDeleteDuplicateChannels");
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("AskTheUserWhetherToShowDuplicateChannels");
            dateAxisToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("DateAxis");
            useTheFastestParserDependingOnMDFVersion.Text = ElneTix.LanguageAndUIStaticClass.Tr("UseTheFastestParserDependingOnMDFVersion");
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Text = ElneTix.LanguageAndUIStaticClass.Tr("AlwaysUseTheParserCompatibleWithTheLargestSeOfMDFVersions");
            CSVHeaderMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVHeaderField");
            CSVHeaderIsDisplaynameMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVHeaderFieldIsDisplayName");
            CSVHeaderIsFactorynameMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVHeaderFieldIsFactoryName");
            addExtendedChannelProperiesToCSVMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVExtendedChannelProperties");
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MaximumPointCount", "50000000").settingValue, out maximum_point_count);
            maxPointCountMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("MaximumPointCountTitle") + ": " + maximum_point_count.ToString();
        }

        /// <summary>
        /// Asks a Yes/No question (message 9) first. Because of &amp;&amp;, the conversion is not
        /// attempted on No, and menu states are recomputed only when the chart reports success.
        /// </summary>
        private void ToConstantSamplingRate_Click(object sender, EventArgs e)
        {
            string[] misc_replacements = null;
            MsgBoxResult msgBoxResult = ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ApplicationStarter.MainWindow, MsgBoxStyle.YesNo, 9, misc_replacements);
            if (msgBoxResult == MsgBoxResult.Yes && chart.ConvertToConstantSamplingRate())
            {
                UpdateMenuState();
            }
        }

        /// <summary>
        /// Returns "V" for true and "X" for false, the marks used in the export and conversion
        /// tooltips.
        /// </summary>
        private string CheckMark(bool condition)
        {
            if (!condition)
            {
                return "X";
            }
            return "V";
        }

        private void ExpandChannelsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ExpandChannels();
        }

        private void CompactChannelsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CompactChannels();
        }

        /// <summary>
        /// The check marks are updated before the chart compacts its channel list. ExpandChannels
        /// is the mirror image.
        /// </summary>
        private void CompactChannels()
        {
            ExpandChannelsToolStripMenuItem.Checked = false;
            CompactChannelsToolStripMenuItem.Checked = true;
            chart.CompattaCanali();
        }

        private void ExpandChannels()
        {
            ExpandChannelsToolStripMenuItem.Checked = true;
            CompactChannelsToolStripMenuItem.Checked = false;
            chart.EspandiCanali();
        }

        /// <summary>
        /// Drops the comparison side, then reapplies settings, which recompute menu states and the
        /// title, and refreshes the date axis item.
        /// </summary>
        private void CloseComparisonFileMenu_Click(object sender, EventArgs e)
        {
            chart.CloseComparisonFile();
            ApplySettingsToChart();
            UpdateDateAxisMenu();
        }

        /// <summary>
        /// Resets to the full view. The argument tells the chart whether two sides are loaded.
        /// </summary>
        private void ZoomOutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.ResetFullView(chart.GetSideCount() == 2);
        }

        private void previousZoomMenuItem_Click(object sender, EventArgs e)
        {
            GoToPreviousZoom();
        }

        /// <summary>
        /// Pops the last zoom entry. RemoveLastZoom returns its range through min and max, and that
        /// range becomes the main chart's X range. With one entry or fewer nothing happens, so this
        /// method never removes the last remaining entry. Worked example: 3 entries become 2, and
        /// the button then reads "(1)".
        /// </summary>
        private void GoToPreviousZoom()
        {
            if (chart.ZoomHandler.GetZoomCount() > 1)
            {
                double min = 0.0;
                double max = 0.0;
                chart.ZoomHandler.RemoveLastZoom(ref min, ref max);
                chart.PerformProgrammaticMainChartXRange(min, max);
                previousZoomMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
                previousZoomMenuItem.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom") + "(" + (chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
                ZoomOutToolStripMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
                MainToolStripDev.RecalcLayout();
                MainToolStripDev.Refresh();
            }
        }

        /// <summary>
        /// Keyboard shortcuts, seen before child controls because KeyPreview is set. F3 alone calls
        /// CercaTesto. Ctrl with a top-row or keypad digit 1 to 5 moves the selected channels to
        /// that segment. Ctrl+O resets the view, Ctrl+P goes to the previous zoom, Ctrl+R switches
        /// between one and two cursors, and Ctrl+V changes the visibility of the selected channels.
        /// </summary>
        private void FrmMDI_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.F3:
                    chart.CercaTesto();
                    break;
                case Keys.D1:
                case Keys.NumPad1:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(1);
                    }
                    break;
                case Keys.D2:
                case Keys.NumPad2:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(2);
                    }
                    break;
                case Keys.D3:
                case Keys.NumPad3:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(3);
                    }
                    break;
                case Keys.D4:
                case Keys.NumPad4:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(4);
                    }
                    break;
                case Keys.D5:
                case Keys.NumPad5:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(5);
                    }
                    break;
                case Keys.O:
                    if (e.Control)
                    {
                        chart.ResetFullView(chart.GetSideCount() == 2);
                    }
                    break;
                case Keys.P:
                    if (e.Control)
                    {
                        GoToPreviousZoom();
                    }
                    break;
                case Keys.R:
                    if (e.Control)
                    {
                        // With any cursor count other than 1 or 2, Ctrl+R does nothing.
                        if (chart.GetCursorsCount() == 1)
                        {
                            SetTwoCursors();
                        }
                        else if (chart.GetCursorsCount() == 2)
                        {
                            SetOneCursor();
                        }
                    }
                    break;
                case Keys.V:
                    if (e.Control)
                    {
                        chart.ChangeVisibilityOfSelectedChannels();
                    }
                    break;
            }
        }

        private void cursor1ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SetOneCursor();
        }

        /// <summary>
        /// Switches to one cursor and saves "Cursorcount" as 1. It also disables the offset between
        /// two X values, which UpdateMenuState likewise ties to two cursors.
        /// </summary>
        private void SetOneCursor()
        {
            cursor2ToolStripMenuItem.Checked = false;
            cursor1ToolStripMenuItem.Checked = true;
            chart.SetCursorsCount(1);
            offsetBetween2XValuesToolStripMenuItem.Enabled = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new LandaVik.AppLevelECTSetting(1));
        }

        private void cursor2ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SetTwoCursors();
        }

        /// <summary>
        /// Mirror of SetOneCursor for two cursors, which makes the two-value offset available and
        /// saves "Cursorcount" as 2.
        /// </summary>
        private void SetTwoCursors()
        {
            cursor1ToolStripMenuItem.Checked = false;
            cursor2ToolStripMenuItem.Checked = true;
            chart.SetCursorsCount(2);
            offsetBetween2XValuesToolStripMenuItem.Enabled = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new LandaVik.AppLevelECTSetting(2));
        }

        /// <summary>
        /// PrintToolStripMenuItem is enabled by UpdateMenuState only when the chart has series.
        /// </summary>
        private void PrintToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.PrintChart();
        }

        /// <summary>
        /// Like the other export items, this one is enabled by UpdateMenuState only when its
        /// sampling conditions hold and a single side is loaded.
        /// </summary>
        private void ExportToEBLfileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportToEBLfile();
        }

        private void ExportToMDFFileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportToMDFFile("", false);
        }

        /// <summary>
        /// The CSV export is told whether the date axis item is currently checked.
        /// </summary>
        private void ExportToCsvFileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportToCSVFile(dateAxisToolStripMenuItem.Checked, "", false);
        }

        private void ExportTo2DFormatToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportTo2DFormat();
        }

        /// <summary>
        /// This item sits under OffsetMenuGroup, which UpdateMenuState enables only with two sides
        /// loaded.
        /// </summary>
        private void offsetValueToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.OffsetComparedData();
        }

        private void offsetBetween2XValuesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            chart.OffsetBetween2XValue();
        }

        private void ExportImageMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportImage();
        }

        /// <summary>
        /// The first paint unblocks the deferred maximize in pendingMessagesTimer_Tick.
        /// </summary>
        private void FrmMDI_Paint(object sender, PaintEventArgs e)
        {
            form_painted_flag = true;
        }

        /// <summary>
        /// Runs every 250 ms on the UI thread and carries out work that WndProc or the constructor
        /// only recorded. A notify flag of 2 sends NotifyMainMenu(1) once and moves the flag to 3.
        /// A pending quit closes the form when it is the only open form and skips the rest.
        /// Otherwise, either a recorded window state is applied, or on ticks without one the
        /// deferred startup open and the maximize run.
        /// </summary>
        private void pendingMessagesTimer_Tick(object sender, EventArgs e)
        {
            int num = ProjectLibrary.extern_pending_notify_flag;
            if (num == 2)
            {
                NotifyMainMenu(1);
                ProjectLibrary.extern_pending_notify_flag = 3;
            }
            if (ProjectLibrary.extern_pending_quit && 1 == Application.OpenForms.Count)
            {
                // The timer is stopped before Close so that no further tick runs during closing.
                // It is restarted only if Close throws.
                pendingMessagesTimer.Enabled = false;
                try
                {
                    Close();
                }
                catch
                {
                    pendingMessagesTimer.Enabled = true;
                }
                return;
            }
            // The language flag is only cleared here; no other action is taken on it.
            if (ProjectLibrary.extern_pending_lang)
            {
                ProjectLibrary.extern_pending_lang = false;
            }
            if (ProjectLibrary.extern_pending_windowstate_received)
            {
                ProjectLibrary.extern_pending_windowstate_received = false;
                // Window state requests are applied only when no other form is open, but they are
                // consumed either way.
                if (Application.OpenForms.Count == 1)
                {
                    try
                    {
                        // Applies the requested state only when exactly one of the current and
                        // requested states is Minimized. Worked example: current Maximized with
                        // Normal requested leaves the window unchanged. Current Minimized with
                        // Maximized requested restores it, and current Normal with Minimized
                        // requested minimizes it.
                        if ((WindowState != FormWindowState.Minimized || GallaNor.ProcessAndWindowModule.NumeroInWindowState((short)ProjectLibrary.extern_pending_windowstate_val) != FormWindowState.Minimized) && (WindowState == FormWindowState.Minimized || GallaNor.ProcessAndWindowModule.NumeroInWindowState((short)ProjectLibrary.extern_pending_windowstate_val) == FormWindowState.Minimized))
                        {
                            WindowState = GallaNor.ProcessAndWindowModule.NumeroInWindowState((short)ProjectLibrary.extern_pending_windowstate_val);
                        }
                    }
                    catch
                    {
                    }
                }
            }
            else
            {
                // The deferred open waits until the form is visible, not minimized and has a
                // chart. The flag is cleared first so the open runs only once, with an empty file
                // name and fromstartup true.
                if (open_file_at_startup_pending && Visible && WindowState != FormWindowState.Minimized && chart != null)
                {
                    open_file_at_startup_pending = false;
                    OpenMainFile("", fromstartup: true, out var _, out var _);
                    chart.SetSplitter();
                    initialization_done_flag = true;
                    if (GallaNor.ProcessAndWindowModule.MainManuModuleIsNOTRunning())
                    {
                        set_win_state_max_request = true;
                    }
                    else
                    {
                        set_win_state_max_request = true;
                    }
                }
                // Maximizes once, after the first paint and after a startup file was opened. The
                // request flag is cleared before the attempt, and failures are ignored.
                if (set_win_state_max_request && form_painted_flag && initialization_done_flag)
                {
                    set_win_state_max_request = false;
                    try
                    {
                        Screen screen = Screen.FromControl(this);
                        IxneLor.FormAndControlModule.MaximizeForm(screen, this);
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Looks up the window named "TELLARODN_MAINMENU_MSG_MANAGER". If the handle is non-zero,
        /// it sends that window WM_ECTDN_NOTIFY with 8 and notifyValue. Any failure is swallowed,
        /// so a missing receiver goes unnoticed.
        /// </summary>
        private void NotifyMainMenu(int notifyValue)
        {
            try
            {
                IntPtr windowHandleFromWindowName = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(null, "TELLARODN_MAINMENU_MSG_MANAGER");
                if (windowHandleFromWindowName.ToInt32() != 0)
                {
                    GallaNor.MessageModule.SuperSendMessage(windowHandleFromWindowName, LandaVik.LorneNex.WM_ECTDN_NOTIFY, 8, notifyValue);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Opens the chart's channel management for the loaded file.
        /// </summary>
        private void manageChannelsMenu_Click(object sender, EventArgs e)
        {
            chart.ManageFileChannels();
        }

        private void ExpandDetailsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ExpandDetails();
        }

        private void CompactDetailsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CompactDetails();
        }

        /// <summary>
        /// The check marks are updated before the chart compacts its details list. ExpandDetails is
        /// the mirror image.
        /// </summary>
        private void CompactDetails()
        {
            ExpandDetailsToolStripMenuItem.Checked = false;
            CompactDetailsToolStripMenuItem.Checked = true;
            chart.CompattaDettagli();
        }

        private void ExpandDetails()
        {
            ExpandDetailsToolStripMenuItem.Checked = true;
            CompactDetailsToolStripMenuItem.Checked = false;
            chart.EspandiDettagli();
        }

        /// <summary>
        /// Each width item unchecks the other two, stores its width in "Cursorwidth" and rebuilds
        /// the cursors at that width. The 3 and 5 handlers differ only in the value.
        /// </summary>
        private void CursorWidth1_Click(object sender, EventArgs e)
        {
            CursorWidth3.Checked = false;
            CursorWidth5.Checked = false;
            CursorWidth1.Checked = true;
            new_cursor_width = 1;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting(new_cursor_width));
            chart.RigeneraCursori(new_cursor_width);
        }

        private void CursorWidth3_Click(object sender, EventArgs e)
        {
            CursorWidth5.Checked = false;
            CursorWidth1.Checked = false;
            CursorWidth3.Checked = true;
            new_cursor_width = 3;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting(new_cursor_width));
            chart.RigeneraCursori(new_cursor_width);
        }

        private void CursorWidth5_Click(object sender, EventArgs e)
        {
            CursorWidth1.Checked = false;
            CursorWidth3.Checked = false;
            CursorWidth5.Checked = true;
            new_cursor_width = 5;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting(new_cursor_width));
            chart.RigeneraCursori(new_cursor_width);
        }

        /// <summary>
        /// TTHelpMenu has AutoCheckOnClick, so Checked already holds the new state when Click runs.
        /// The handler reads it instead of flipping the field.
        /// </summary>
        private void TTHelpMenu_Click(object sender, EventArgs e)
        {
            if (TTHelpMenu.Checked)
            {
                chart_tooltip_enabled = true;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                chart_tooltip_enabled = false;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.SetToolTips(chart_tooltip_enabled);
        }

        /// <summary>
        /// Same as OpenMenu_Quick_Click, but passes fromstartup true, so the loader receives
        /// fileorfolder false, as on the startup path.
        /// </summary>
        private void OpenMenu_Quick_Select_Channels_Click(object sender, EventArgs e)
        {
            ClearSide(ElneTix.CommonEnums.SIDE.MAIN);
            OpenMainFile("", fromstartup: true, out var _, out var _);
            chart.SetSplitter();
        }

        private void OpenFileForComparisonMenu_Quick_Select_Channels_Click(object sender, EventArgs e)
        {
            OpenComparisonFile(SecondYfile_Select_Channels: true);
        }

        private void OpenFileForComparisonMenu_Quick_Click(object sender, EventArgs e)
        {
            OpenComparisonFile(SecondYfile_Select_Channels: false);
        }

        /// <summary>
        /// Loads a file into the COMPARED side. The existing comparison series are cleared first,
        /// then the same load, select and LoadPartData sequence as OpenMainFile runs, with 1 as the
        /// loader's flag. SecondYfile_Select_Channels sets fileorfolder to its negation and is also
        /// passed to LoadPartData. On success the series grid is rebuilt, the side count is raised
        /// to 2 and settings are reapplied.
        /// </summary>
        private void OpenComparisonFile(bool SecondYfile_Select_Channels)
        {
            int misc_flag = 1;
            // Closing is blocked and the timer paused before ClearSide runs. Both are restored at
            // the end, whatever the load outcome.
            it_is_forbidden_to_select_mainform_controls = true;
            pendingMessagesTimer.Enabled = false;
            ClearSide(ElneTix.CommonEnums.SIDE.COMPARED);
            bool SingleSelectSession = true;
            string fileName = "";
            List<ElneTix.SessionClass> sessions_found = new List<ElneTix.SessionClass>();
            bool fileorfolder = !SecondYfile_Select_Channels;
            List<int> ExporterType = new List<int>();
            int loadResult = 0;
            string loadMessage = null;
            if (ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts(this, progressBarX1, SingleSelectSession, misc_flag, fileorfolder, ExporterType, ref fileName, ref sessions_found, out loadResult, out loadMessage))
            {
                int iSessionIndex = 0;
                int iPartIndex = 0;
                if (ElneTix.SessionAndPartStaticClass.SelectSessionAndPart(this, SingleSelectSession, sessions_found, ref iSessionIndex, ref iPartIndex))
                {
                    // As on the main side, the static comparison lists change only after a session
                    // and part have been chosen.
                    ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare = sessions_found;
                    ElneTix.SessionAndPartStaticClass.Parte_Compare = sessions_found[iSessionIndex].parti[iPartIndex];
                    Cursor.Current = Cursors.WaitCursor;
                    if (chart.LoadPartData(this, ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare[iSessionIndex], iSessionIndex, ElneTix.SessionAndPartStaticClass.Parte_Compare, iPartIndex, ElneTix.CommonEnums.SIDE.COMPARED, SecondYfile_Select_Channels))
                    {
                        chart.UpdateSeriesDataGrid(hideGridDuringGridUpdate: true);
                        if (chart.GetSideCount() < 2)
                        {
                            chart.SetSideCount(2);
                        }
                        ApplySettingsToChart();
                        UpdateDateAxisMenu();
                    }
                    Cursor.Current = Cursors.Default;
                }
            }
            // Runs after any outcome. The view reset covers both sides when a comparison is
            // loaded.
            chart.Visible = chart.GetSeriesCount() > 0;
            chart.ResetFullView(chart.GetSideCount() == 2);
            pendingMessagesTimer.Enabled = true;
            it_is_forbidden_to_select_mainform_controls = false;
        }

        /// <summary>
        /// Flips the field rather than reading Checked, so it relies on ApplySettingsToChart having
        /// set both to the same value. The item's AutoCheckOnClick keeps the check mark in step.
        /// </summary>
        private void YValuesAreInterpolatedMenu_Click(object sender, EventArgs e)
        {
            y_values_are_interpolated = !y_values_are_interpolated;
            if (y_values_are_interpolated)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("YValuesAreInterpolated", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("YValuesAreInterpolated", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.SetYValuesAreInterpolated(y_values_are_interpolated);
        }

        /// <summary>
        /// Same flip, save and push pattern as YValuesAreInterpolatedMenu_Click, for current values
        /// drawn on the chart background.
        /// </summary>
        private void ValuesOnChartBackgroundMenu_Click(object sender, EventArgs e)
        {
            current_values_on_chart_background = !current_values_on_chart_background;
            if (current_values_on_chart_background)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.SetCurrentValuesOnChartBackground(current_values_on_chart_background);
        }

        /// <summary>
        /// Same flip, save and push pattern, for current values shown in a balloon.
        /// </summary>
        private void ValuesOnBalloonMenu_Click(object sender, EventArgs e)
        {
            current_values_on_balloon = !current_values_on_balloon;
            if (current_values_on_balloon)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.SetCurrentValuesOnBalloon(current_values_on_balloon);
        }

        /// <summary>
        /// AutoCheckOnClick checks the clicked item, and the handler unchecks the other four
        /// patterns, saves "Solid" and regenerates the event lines. The four following handlers
        /// differ only in the pattern they save.
        /// </summary>
        private void eventSolidLine_Click(object sender, EventArgs e)
        {
            eventDashLine.Checked = false;
            eventDashDotLine.Checked = false;
            eventDotLine.Checked = false;
            eventSmallDotLine.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new LandaVik.AppLevelECTSetting("Solid"));
            chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Solid;
            chart.RegenEvents();
        }

        private void eventDashLine_Click(object sender, EventArgs e)
        {
            eventSolidLine.Checked = false;
            eventDashDotLine.Checked = false;
            eventDotLine.Checked = false;
            eventSmallDotLine.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new LandaVik.AppLevelECTSetting("Dash"));
            chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Dash;
            chart.RegenEvents();
        }

        private void eventDashDotLine_Click(object sender, EventArgs e)
        {
            eventSolidLine.Checked = false;
            eventDashLine.Checked = false;
            eventDotLine.Checked = false;
            eventSmallDotLine.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new LandaVik.AppLevelECTSetting("DashDot"));
            chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.DashDot;
            chart.RegenEvents();
        }

        private void eventDotLine_Click(object sender, EventArgs e)
        {
            eventSolidLine.Checked = false;
            eventDashLine.Checked = false;
            eventDashDotLine.Checked = false;
            eventSmallDotLine.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new LandaVik.AppLevelECTSetting("Dot"));
            chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.Dot;
            chart.RegenEvents();
        }

        private void eventSmallDotLine_Click(object sender, EventArgs e)
        {
            eventSolidLine.Checked = false;
            eventDashLine.Checked = false;
            eventDashDotLine.Checked = false;
            eventDotLine.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new LandaVik.AppLevelECTSetting("SmallDot"));
            chart.EventLinePattern = LightningChartLib.WinForms.Charting.LinePattern.SmallDot;
            chart.RegenEvents();
        }

        /// <summary>
        /// AutoCheckOnClick checks the clicked width. The handler unchecks the others, saves the
        /// width as text, pushes it to the chart and regenerates events. The 3 and 5 handlers
        /// follow the same steps.
        /// </summary>
        private void EventWidth1_Click(object sender, EventArgs e)
        {
            new_event_width = 1;
            EventWidth3.Checked = false;
            EventWidth5.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new LandaVik.AppLevelECTSetting(new_event_width.ToString()));
            chart.eventLineWidth = new_event_width;
            chart.RegenEvents();
        }

        private void EventWidth3_Click(object sender, EventArgs e)
        {
            EventWidth1.Checked = false;
            new_event_width = 3;
            EventWidth5.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new LandaVik.AppLevelECTSetting(new_event_width.ToString()));
            chart.eventLineWidth = new_event_width;
            chart.RegenEvents();
        }

        private void EventWidth5_Click(object sender, EventArgs e)
        {
            EventWidth1.Checked = false;
            EventWidth3.Checked = false;
            new_event_width = 5;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new LandaVik.AppLevelECTSetting(new_event_width.ToString()));
            chart.eventLineWidth = new_event_width;
            chart.RegenEvents();
        }

        /// <summary>
        /// Flips the flag, saves it as boolean text and regenerates event annotations with or
        /// without the offset. showEventIndex_Click does the same for the index.
        /// </summary>
        private void showEventOffset_Click(object sender, EventArgs e)
        {
            event_offset_on_annotation = !event_offset_on_annotation;
            string s;
            if (event_offset_on_annotation)
            {
                s = bool.TrueString;
            }
            else
            {
                s = bool.FalseString;
            }
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventOffsetOnAnnotation", new LandaVik.AppLevelECTSetting(s));
            chart.EventOffsetOnAnnotation = event_offset_on_annotation;
            chart.RegenEvents();
        }

        private void showEventIndex_Click(object sender, EventArgs e)
        {
            event_index_on_annotation = !event_index_on_annotation;
            string s;
            if (event_index_on_annotation)
            {
                s = bool.TrueString;
            }
            else
            {
                s = bool.FalseString;
            }
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventIndexOnAnnotation", new LandaVik.AppLevelECTSetting(s));
            chart.EventIndexOnAnnotation = event_index_on_annotation;
            chart.RegenEvents();
        }

        /// <summary>
        /// The dialog result is not inspected. On cancel the dialog keeps the preset color, so the
        /// same color is saved again. The color is stored as decimal OLE text, the form
        /// ApplySettingsToChart reads back.
        /// </summary>
        private void eventLineColorMenu_Click(object sender, EventArgs e)
        {
            ColorDialog colorDialog = new ColorDialog();
            colorDialog.Color = _event_color;
            colorDialog.ShowDialog(ApplicationStarter.MainWindow);
            _event_color = colorDialog.Color;
            string s = ColorTranslator.ToOle(_event_color).ToString();
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineColor", new LandaVik.AppLevelECTSetting(s));
            chart.EventLineColor = _event_color;
            chart.RegenEvents();
        }

        /// <summary>
        /// Toggles chart.PlayTask and swaps the icon and caption between play and pause.
        /// Chart_PlayStopped restores the play state when the chart stops by itself, and ClearSide
        /// and FrmMDI_FormClosing also clear PlayTask directly.
        /// </summary>
        private void PlayButton_Click(object sender, EventArgs e)
        {
            if (!chart.PlayTask)
            {
                PlayButton.Image = Properties.Resources.pause_16;
                PlayButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Pause");
                chart.PlayTask = true;
            }
            else
            {
                chart.PlayTask = false;
                PlayButton.Image = Properties.Resources.play_16;
                PlayButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Play");
            }
        }

        /// <summary>
        /// Same flip, save and push pattern, for the automatic split position.
        /// </summary>
        private void AutoSplitPositionMenu_Click(object sender, EventArgs e)
        {
            auto_split_position = !auto_split_position;
            if (auto_split_position)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.SetAutoSplitPosition(auto_split_position);
        }

        /// <summary>
        /// Same flip, save and push pattern. The chart is told whether saved channel properties are
        /// applied on load.
        /// </summary>
        private void ApplySavedChannelPropertiesMenu_Click(object sender, EventArgs e)
        {
            apply_saved_channel_properties = !apply_saved_channel_properties;
            if (apply_saved_channel_properties)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.SetApplySavedChannelProperties(apply_saved_channel_properties);
        }

        /// <summary>
        /// Calls the chart's ClearChannelHistoy; no setting is touched.
        /// </summary>
        private void ClearHistoryMenu_Click(object sender, EventArgs e)
        {
            chart.ClearChannelHistoy();
        }

        /// <summary>
        /// This item and the next lack AutoCheckOnClick, so their handlers set Checked themselves
        /// after saving the flipped value.
        /// </summary>
        private void AutomaticallyDeleteDuplicateChannelsMenuItem_Click(object sender, EventArgs e)
        {
            automatically_delete_duplicate_channels = !automatically_delete_duplicate_channels;
            if (automatically_delete_duplicate_channels)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutomaticallyDeleteDuplicateChannels", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutomaticallyDeleteDuplicateChannels", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            AutomaticallyDeleteDuplicateChannelsMenuItem.Checked = automatically_delete_duplicate_channels;
        }

        private void AskTheUserWhetherToShowDuplicateChannelsMenuItem_Click(object sender, EventArgs e)
        {
            ask_user_to_show_duplicate_channels = !ask_user_to_show_duplicate_channels;
            if (ask_user_to_show_duplicate_channels)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Checked = ask_user_to_show_duplicate_channels;
        }

        private void FileBasedLayoutListMenu_Click(object sender, EventArgs e)
        {
            UseFileBasedLayoutList();
        }

        /// <summary>
        /// Saves "CommonLayout" as false and swaps the check marks. Nothing is passed to the chart
        /// here, and UseCommonLayoutList is the mirror image.
        /// </summary>
        private void UseFileBasedLayoutList()
        {
            FileBasedLayoutListMenu.Checked = true;
            CommonLayoutListMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonLayout", new LandaVik.AppLevelECTSetting(bool.FalseString));
        }

        private void CommonLayoutListMenu_Click(object sender, EventArgs e)
        {
            UseCommonLayoutList();
        }

        private void UseCommonLayoutList()
        {
            FileBasedLayoutListMenu.Checked = false;
            CommonLayoutListMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonLayout", new LandaVik.AppLevelECTSetting(bool.TrueString));
        }

        /// <summary>
        /// Flips the flag, saves it and regenerates only the X axis grid lines.
        /// showYAxesGridLinesMenu_Click mirrors it for the Y axes.
        /// </summary>
        private void showXAxisGridLinesMenu_Click(object sender, EventArgs e)
        {
            show_x_axis_grid_lines = !show_x_axis_grid_lines;
            string s;
            if (show_x_axis_grid_lines)
            {
                s = bool.TrueString;
            }
            else
            {
                s = bool.FalseString;
            }
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowXAxisGridLines", new LandaVik.AppLevelECTSetting(s));
            chart.ShowXAxisGridLines = show_x_axis_grid_lines;
            chart.RegenXAxisGridLines();
        }

        private void showYAxesGridLinesMenu_Click(object sender, EventArgs e)
        {
            show_y_axes_grid_lines = !show_y_axes_grid_lines;
            string s;
            if (show_y_axes_grid_lines)
            {
                s = bool.TrueString;
            }
            else
            {
                s = bool.FalseString;
            }
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowYAxesGridLines", new LandaVik.AppLevelECTSetting(s));
            chart.ShowYAxesGridLines = show_y_axes_grid_lines;
            chart.RegenYAxesGridLines();
        }

        /// <summary>
        /// Uses the same dialog pattern as eventLineColorMenu_Click, then regenerates the grid
        /// lines of both axes in the new color.
        /// </summary>
        private void axesGridLinesColorMenu_Click(object sender, EventArgs e)
        {
            ColorDialog colorDialog = new ColorDialog();
            colorDialog.Color = _AxisGridlinesColor;
            colorDialog.ShowDialog(ApplicationStarter.MainWindow);
            _AxisGridlinesColor = colorDialog.Color;
            string s = ColorTranslator.ToOle(_AxisGridlinesColor).ToString();
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AxisGridLineColor", new LandaVik.AppLevelECTSetting(s));
            chart.AxisGridLineColor = _AxisGridlinesColor;
            chart.RegenXAxisGridLines();
            chart.RegenYAxesGridLines();
        }

        /// <summary>
        /// Works like ToConstantSamplingRate_Click, but asks with message 70 and calls
        /// ConvertToMaximumFrequency.
        /// </summary>
        private void ToMaximumSamplingRate_Click(object sender, EventArgs e)
        {
            string[] misc_replacements = null;
            MsgBoxResult msgBoxResult = ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ApplicationStarter.MainWindow, MsgBoxStyle.YesNo, 70, misc_replacements);
            if (msgBoxResult == MsgBoxResult.Yes && chart.ConvertToMaximumFrequency())
            {
                UpdateMenuState();
            }
        }

        /// <summary>
        /// Attached in the constructor rather than in InitializeComponent, and detached in
        /// UpdateDateAxisMenu and during closing. With AutoCheckOnClick the check mark has already
        /// flipped. Checked saves true and converts offsets from seconds to dates for all parts;
        /// unchecked saves false and converts back.
        /// </summary>
        private void dateAxisToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (dateAxisToolStripMenuItem.Checked)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("DateAxis", new LandaVik.AppLevelECTSetting(bool.TrueString));
                chart.OffsetTimeFromSecondsToDateForAllParts();
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("DateAxis", new LandaVik.AppLevelECTSetting(bool.FalseString));
                chart.OffsetTimeFromDateToSecondsForAllParts();
            }
        }

        /// <summary>
        /// Wired to CheckedChanged rather than Click, so a programmatic change of Checked, such as
        /// the one in ApplySettingsToChart, reaches it too and saves the same value back.
        /// </summary>
        private void bandsVisibilityMenu_CheckedChanged(object sender, EventArgs e)
        {
            show_marker_bands = bandsVisibilityMenu.Checked;
            if (show_marker_bands)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowMarkerBands", new LandaVik.AppLevelECTSetting(bool.TrueString));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowMarkerBands", new LandaVik.AppLevelECTSetting(bool.FalseString));
            }
            chart.ShowMarkerBands = show_marker_bands;
        }

        private void useTheFastestParserDependingOnMDFVersion_Click(object sender, EventArgs e)
        {
            UseFastestMdfParser();
        }

        /// <summary>
        /// A true "BalancedMDFParser" setting corresponds to the fastest-parser item. Only the
        /// field, the setting and the check marks change here; UseMostCompatibleMdfParser is the
        /// mirror image.
        /// </summary>
        private void UseFastestMdfParser()
        {
            _BalancedMdfParser = true;
            useTheFastestParserDependingOnMDFVersion.Checked = true;
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("BalancedMDFParser", new LandaVik.AppLevelECTSetting(bool.TrueString));
        }

        private void alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions_Click(object sender, EventArgs e)
        {
            UseMostCompatibleMdfParser();
        }

        private void UseMostCompatibleMdfParser()
        {
            _BalancedMdfParser = false;
            useTheFastestParserDependingOnMDFVersion.Checked = false;
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("BalancedMDFParser", new LandaVik.AppLevelECTSetting(bool.FalseString));
        }

        /// <summary>
        /// Runs for every window message. The WM_ECTDN ids come from StaticWindowsMessageClass and
        /// were registered in the constructor. A match only records a flag and, where present, the
        /// WParam value in static ProjectLibrary fields, and pendingMessagesTimer_Tick acts on the
        /// notify, close and window state ones. base.WndProc runs for every message, matched or
        /// not.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST())
            {
                ProjectLibrary.extern_pending_notify_flag = 1;
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CLOSE())
            {
                ProjectLibrary.extern_pending_quit = true;
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE())
            {
                ProjectLibrary.extern_pending_windowstate_received = true;
                try
                {
                    // IntPtr.ToInt32 throws OverflowException in a 64-bit process when WParam does
                    // not fit in an int. The error is sent as a debug message, the previous value
                    // stays, and the received flag is already set.
                    ProjectLibrary.extern_pending_windowstate_val = m.WParam.ToInt32();
                }
                catch (Exception ex)
                {
                    GallaNor.MessageModule.SendDebugMessage(8, "Error while trying to get window state value : " + ex.Message + " " + m.WParam.ToString());
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CEILING())
            {
                // The ceiling message and the four alignment messages below follow the same
                // record-only pattern.
                ProjectLibrary.extern_pending_Ceiling_received = true;
                try
                {
                    ProjectLibrary.extern_Pending_Ceiling_value = m.WParam.ToInt32();
                }
                catch (Exception ex2)
                {
                    GallaNor.MessageModule.SendDebugMessage(8, "Error while trying to get ceiling value : " + ex2.Message + " " + m.WParam.ToString());
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP())
            {
                ProjectLibrary.extern_Pending_Top_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Top_value = m.WParam.ToInt32();
                }
                catch (Exception ex3)
                {
                    GallaNor.MessageModule.SendDebugMessage(8, "Error while trying to get top value : " + ex3.Message + " " + m.WParam.ToString());
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT())
            {
                ProjectLibrary.extern_Pending_Left_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Left_value = m.WParam.ToInt32();
                }
                catch (Exception ex4)
                {
                    GallaNor.MessageModule.SendDebugMessage(8, "Error while trying to get left value : " + ex4.Message + " " + m.WParam.ToString());
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT())
            {
                ProjectLibrary.extern_Pending_Height_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Height_value = m.WParam.ToInt32();
                }
                catch (Exception ex5)
                {
                    GallaNor.MessageModule.SendDebugMessage(8, "Error while trying to get height value : " + ex5.Message + " " + m.WParam.ToString());
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH())
            {
                ProjectLibrary.extern_Pending_Width_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Width_value = m.WParam.ToInt32();
                }
                catch (Exception ex6)
                {
                    GallaNor.MessageModule.SendDebugMessage(8, "Error while trying to get width value : " + ex6.Message + " " + m.WParam.ToString());
                }
            }
            base.WndProc(ref m);
        }

        /// <summary>
        /// The two CSV header items are mutually exclusive. The chosen name is saved under
        /// "CSVHeaderFieldName".
        /// </summary>
        private void CSVHeaderIsDisplaynameMenu_Click(object sender, EventArgs e)
        {
            extern_file_DisplayName = "DisplayName";
            CSVHeaderIsFactorynameMenu.Checked = false;
            CSVHeaderIsDisplaynameMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVHeaderFieldName", new LandaVik.AppLevelECTSetting(extern_file_DisplayName));
        }

        private void CSVHeaderIsFactorynameMenu_Click(object sender, EventArgs e)
        {
            extern_file_DisplayName = "FactoryName";
            CSVHeaderIsDisplaynameMenu.Checked = false;
            CSVHeaderIsFactorynameMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVHeaderFieldName", new LandaVik.AppLevelECTSetting(extern_file_DisplayName));
        }

        /// <summary>
        /// Flips the flag, saves the boolean and updates the check mark by hand, since the item has
        /// no AutoCheckOnClick.
        /// </summary>
        private void addExtendedChannelProperiesToCSVMenu_Click(object sender, EventArgs e)
        {
            ClearCSVheaderfiledname_enabled = !ClearCSVheaderfiledname_enabled;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVExtendedChannelProperties", new LandaVik.AppLevelECTSetting(ClearCSVheaderfiledname_enabled));
            addExtendedChannelProperiesToCSVMenu.Checked = ClearCSVheaderfiledname_enabled;
        }

        /// <summary>
        /// The font size items use CheckedChanged. Unchecking the others raises their handlers too,
        /// but each acts only when its own item is checked, so only the newly checked size is saved
        /// and sent. Example: checking 80% unchecks 100%, 90% and 70%, then saves 80.
        /// </summary>
        private void fontSize100x100_CheckedChanged(object sender, EventArgs e)
        {
            if (fontSize100x100.Checked)
            {
                fontSize90x100.Checked = false;
                fontSize80x100.Checked = false;
                fontSize70x100.Checked = false;
                chart_height_percentage = 100;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new LandaVik.AppLevelECTSetting(chart_height_percentage));
                chart.SetCurrentValuesFontSizePercentage(chart_height_percentage);
            }
        }

        private void fontSize90x100_CheckedChanged(object sender, EventArgs e)
        {
            if (fontSize90x100.Checked)
            {
                fontSize100x100.Checked = false;
                fontSize80x100.Checked = false;
                fontSize70x100.Checked = false;
                chart_height_percentage = 90;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new LandaVik.AppLevelECTSetting(chart_height_percentage));
                chart.SetCurrentValuesFontSizePercentage(chart_height_percentage);
            }
        }

        private void fontSize80x100_CheckedChanged(object sender, EventArgs e)
        {
            if (fontSize80x100.Checked)
            {
                fontSize90x100.Checked = false;
                fontSize100x100.Checked = false;
                fontSize70x100.Checked = false;
                chart_height_percentage = 80;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new LandaVik.AppLevelECTSetting(chart_height_percentage));
                chart.SetCurrentValuesFontSizePercentage(chart_height_percentage);
            }
        }

        private void fontSize70x100_CheckedChanged(object sender, EventArgs e)
        {
            if (fontSize70x100.Checked)
            {
                fontSize90x100.Checked = false;
                fontSize80x100.Checked = false;
                fontSize100x100.Checked = false;
                chart_height_percentage = 70;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new LandaVik.AppLevelECTSetting(chart_height_percentage));
                chart.SetCurrentValuesFontSizePercentage(chart_height_percentage);
            }
        }

        /// <summary>
        /// Asks for an integer between 50000000 and 500000000, seeded with the current value. Only
        /// when the input is not cancelled is the value saved and shown in the caption.
        /// </summary>
        private void maxPointCountMenu_Click(object sender, EventArgs e)
        {
            bool cancelled = false;
            maximum_point_count = IxneLor.IntegerInputBoxModule.IntegerInputBox(ElneTix.LanguageAndUIStaticClass.Tr("MaximumPointCountTitle"), ElneTix.LanguageAndUIStaticClass.Tr("MaximumPointCountPrompt"), maximum_point_count, 50000000, 500000000, ref cancelled);
            if (!cancelled)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MaximumPointCount", new LandaVik.AppLevelECTSetting(maximum_point_count));
                maxPointCountMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("MaximumPointCountTitle") + ": " + maximum_point_count.ToString();
            }
        }

        /// <summary>
        /// Scales toolbar icons by the vertical DPI factor, capped at 1.3. Worked example:
        /// DpiScaleY 1.5 is capped to 1.3, giving 16 × 1.3 = 20.8, which truncates to 20 pixels; at
        /// 1.0 the icons stay 16. Only top-level items whose exact type is ButtonItem are resized.
        /// </summary>
        private void ResizeToolbarImages()
        {
            float num = ApplicationStarter.DpiScaleY;
            if (num > 1.3f)
            {
                num = 1.3f;
            }
            foreach (DevComponents.DotNetBar.BaseItem item in MainToolStripDev.Items)
            {
                if (item.GetType() == typeof(DevComponents.DotNetBar.ButtonItem))
                {
                    ((DevComponents.DotNetBar.ButtonItem)item).ImageFixedSize = new Size((int)(16f * num), (int)(16f * num));
                }
            }
        }

        /// <summary>
        /// Reapplies the capped icon size on each size change of the form.
        /// </summary>
        private void FrmMDI_SizeChanged(object sender, EventArgs e)
        {
            ResizeToolbarImages();
        }

        /// <summary>
        /// Disposes the designer container, which owns pendingMessagesTimer, then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// A one-column TableLayoutPanel holds the DotNetBar menu bar in a 44 px row and
        /// chartcontainer, with its hidden progress bar, in the percent row. Many items start
        /// hidden or disabled and are changed later by UpdateMenuState, and the captions set here
        /// are replaced by TranslateMenus. The date axis item gets no Click handler here, and
        /// KeyPreview is enabled so FrmMDI_KeyDown sees keys first.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FrmMDI));
            mainLayoutPanel = new TableLayoutPanel();
            MainToolStripDev = new DevComponents.DotNetBar.Bar();
            FileToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            OpenMenu_Quick = new DevComponents.DotNetBar.ButtonItem();
            OpenMenu_Quick_Select_Channels = new DevComponents.DotNetBar.ButtonItem();
            OpenMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator2 = new DevComponents.DotNetBar.LabelItem();
            OpenFileForComparisonMenu_Quick = new DevComponents.DotNetBar.ButtonItem();
            OpenFileForComparisonMenu_Quick_Select_Channels = new DevComponents.DotNetBar.ButtonItem();
            OpenFileForComparisonMenu = new DevComponents.DotNetBar.ButtonItem();
            OffsetMenuGroup = new DevComponents.DotNetBar.ButtonItem();
            offsetValueToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            offsetBetween2XValuesToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            CloseComparisonFileMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator1 = new DevComponents.DotNetBar.LabelItem();
            PrintToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportImageMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportToCsvFileToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportToEBLfileToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportToMDFFileToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ExportTo2DFormatToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator3 = new DevComponents.DotNetBar.LabelItem();
            ExitToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            EditMenu = new DevComponents.DotNetBar.ButtonItem();
            manageChannelsMenu = new DevComponents.DotNetBar.ButtonItem();
            editSeparator0 = new DevComponents.DotNetBar.LabelItem();
            ToConstantSamplingRate = new DevComponents.DotNetBar.ButtonItem();
            ToMaximumSamplingRate = new DevComponents.DotNetBar.ButtonItem();
            ChannelToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            HideAllToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            ShowAllToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator4 = new DevComponents.DotNetBar.Separator();
            ExpandChannelsToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            CompactChannelsToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator5 = new DevComponents.DotNetBar.Separator();
            ExpandDetailsToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            CompactDetailsToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            CursorsMenuItem = new DevComponents.DotNetBar.ButtonItem();
            cursor1ToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            cursor2ToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            CursorWidthMenu = new DevComponents.DotNetBar.ButtonItem();
            CursorWidth1 = new DevComponents.DotNetBar.ButtonItem();
            CursorWidth3 = new DevComponents.DotNetBar.ButtonItem();
            CursorWidth5 = new DevComponents.DotNetBar.ButtonItem();
            PlayButton = new DevComponents.DotNetBar.ButtonItem();
            ZoomOutToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            previousZoomMenuItem = new DevComponents.DotNetBar.ButtonItem();
            OptionsMenu = new DevComponents.DotNetBar.ButtonItem();
            TTHelpMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator6 = new DevComponents.DotNetBar.LabelItem();
            YValuesAreInterpolatedMenu = new DevComponents.DotNetBar.ButtonItem();
            ValuesOnChartBackgroundMenu = new DevComponents.DotNetBar.ButtonItem();
            ValuesOnBalloonMenu = new DevComponents.DotNetBar.ButtonItem();
            fontSizeMenu = new DevComponents.DotNetBar.ButtonItem();
            fontSize100x100 = new DevComponents.DotNetBar.ButtonItem();
            fontSize90x100 = new DevComponents.DotNetBar.ButtonItem();
            fontSize80x100 = new DevComponents.DotNetBar.ButtonItem();
            fontSize70x100 = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator8 = new DevComponents.DotNetBar.LabelItem();
            AutoSplitPositionMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator9 = new DevComponents.DotNetBar.LabelItem();
            ApplySavedChannelPropertiesMenu = new DevComponents.DotNetBar.ButtonItem();
            ClearHistoryMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator10 = new DevComponents.DotNetBar.LabelItem();
            LayoutListManagementMenu = new DevComponents.DotNetBar.ButtonItem();
            FileBasedLayoutListMenu = new DevComponents.DotNetBar.ButtonItem();
            CommonLayoutListMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator14 = new DevComponents.DotNetBar.LabelItem();
            SegmentCountToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            SegmentCountCombo = new DevComponents.DotNetBar.ComboBoxItem();
            toolStripSeparator11 = new DevComponents.DotNetBar.LabelItem();
            BackgroundColorMenu = new DevComponents.DotNetBar.ButtonItem();
            BlackBackgroundMenu = new DevComponents.DotNetBar.ButtonItem();
            WhiteBackgroundMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator16 = new DevComponents.DotNetBar.LabelItem();
            AxesGridManagementMenu = new DevComponents.DotNetBar.ButtonItem();
            showXAxisGridLinesMenu = new DevComponents.DotNetBar.ButtonItem();
            showYAxesGridLinesMenu = new DevComponents.DotNetBar.ButtonItem();
            axesGridLinesColorMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator12 = new DevComponents.DotNetBar.LabelItem();
            eventToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            eventLineWidthMenu = new DevComponents.DotNetBar.ButtonItem();
            EventWidth1 = new DevComponents.DotNetBar.ButtonItem();
            EventWidth3 = new DevComponents.DotNetBar.ButtonItem();
            EventWidth5 = new DevComponents.DotNetBar.ButtonItem();
            eventLinePatternMenu = new DevComponents.DotNetBar.ButtonItem();
            eventSolidLine = new DevComponents.DotNetBar.ButtonItem();
            eventDashLine = new DevComponents.DotNetBar.ButtonItem();
            eventDashDotLine = new DevComponents.DotNetBar.ButtonItem();
            eventDotLine = new DevComponents.DotNetBar.ButtonItem();
            eventSmallDotLine = new DevComponents.DotNetBar.ButtonItem();
            eventLineColorMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator7 = new DevComponents.DotNetBar.LabelItem();
            showEventOffset = new DevComponents.DotNetBar.ButtonItem();
            showEventIndex = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator15 = new DevComponents.DotNetBar.LabelItem();
            bandsVisibilityMenu = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator13 = new DevComponents.DotNetBar.LabelItem();
            maxPointCountMenu = new DevComponents.DotNetBar.ButtonItem();
            UserInteractionWhileOpeningFilesMenuItem = new DevComponents.DotNetBar.ButtonItem();
            AutomaticallyDeleteDuplicateChannelsMenuItem = new DevComponents.DotNetBar.ButtonItem();
            AskTheUserWhetherToShowDuplicateChannelsMenuItem = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator17 = new DevComponents.DotNetBar.LabelItem();
            dateAxisToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator20 = new DevComponents.DotNetBar.LabelItem();
            mdfParserMenu = new DevComponents.DotNetBar.ButtonItem();
            useTheFastestParserDependingOnMDFVersion = new DevComponents.DotNetBar.ButtonItem();
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions = new DevComponents.DotNetBar.ButtonItem();
            toolStripSeparator21 = new DevComponents.DotNetBar.LabelItem();
            CSVHeaderMenu = new DevComponents.DotNetBar.ButtonItem();
            CSVHeaderIsDisplaynameMenu = new DevComponents.DotNetBar.ButtonItem();
            CSVHeaderIsFactorynameMenu = new DevComponents.DotNetBar.ButtonItem();
            addExtendedChannelProperiesToCSVMenu = new DevComponents.DotNetBar.ButtonItem();
            AboutToolStripMenuItem = new DevComponents.DotNetBar.ButtonItem();
            chartcontainer = new Panel();
            progressBarX1 = new ProgressBar();
            toolStripSeparator18 = new DevComponents.DotNetBar.Separator();
            toolStripSeparator19 = new DevComponents.DotNetBar.Separator();
            pendingMessagesTimer = new Timer(components);
            mainLayoutPanel.SuspendLayout();
            ((ISupportInitialize)MainToolStripDev).BeginInit();
            chartcontainer.SuspendLayout();
            SuspendLayout();
            mainLayoutPanel.ColumnCount = 1;
            mainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            mainLayoutPanel.Controls.Add(MainToolStripDev, 0, 0);
            mainLayoutPanel.Controls.Add(chartcontainer, 0, 1);
            mainLayoutPanel.Dock = DockStyle.Fill;
            mainLayoutPanel.Location = new Point(0, 0);
            mainLayoutPanel.Margin = new Padding(5);
            mainLayoutPanel.Name = "mainLayoutPanel";
            mainLayoutPanel.RowCount = 2;
            mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 44f));
            mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 35f));
            mainLayoutPanel.Size = new Size(984, 561);
            mainLayoutPanel.TabIndex = 0;
            MainToolStripDev.CanAutoHide = false;
            MainToolStripDev.CanCustomize = false;
            MainToolStripDev.CanDockBottom = false;
            MainToolStripDev.CanDockLeft = false;
            MainToolStripDev.CanDockRight = false;
            MainToolStripDev.CanDockTab = false;
            MainToolStripDev.CanDockTop = false;
            MainToolStripDev.CanMaximizeFloating = false;
            MainToolStripDev.CanMove = false;
            MainToolStripDev.CanReorderTabs = false;
            MainToolStripDev.CanUndock = false;
            MainToolStripDev.ColorScheme.BarBackground = Color.White;
            MainToolStripDev.ColorScheme.ItemExpandedBackground = Color.White;
            MainToolStripDev.ColorScheme.MenuSide = Color.White;
            MainToolStripDev.ColorScheme.MenuUnusedSide = Color.White;
            MainToolStripDev.Dock = DockStyle.Fill;
            MainToolStripDev.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            MainToolStripDev.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.Default;
            MainToolStripDev.Font = new Font("Segoe UI", 9f);
            MainToolStripDev.IsMaximized = false;
            MainToolStripDev.Items.AddRange(new DevComponents.DotNetBar.BaseItem[9] { FileToolStripMenuItem, EditMenu, ChannelToolStripMenuItem, CursorsMenuItem, PlayButton, ZoomOutToolStripMenuItem, previousZoomMenuItem, OptionsMenu, AboutToolStripMenuItem });
            MainToolStripDev.ItemSpacing = 5;
            MainToolStripDev.Location = new Point(3, 3);
            MainToolStripDev.Name = "MainToolStripDev";
            MainToolStripDev.Size = new Size(978, 32);
            MainToolStripDev.Stretch = true;
            MainToolStripDev.TabIndex = 9;
            MainToolStripDev.TabStop = false;
            FileToolStripMenuItem.AutoExpandOnClick = true;
            FileToolStripMenuItem.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.TextOnlyAlways;
            FileToolStripMenuItem.Image = (Image)resources.GetObject("FileToolStripMenuItem.Image");
            FileToolStripMenuItem.Name = "FileToolStripMenuItem";
            FileToolStripMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[14] { OpenMenu_Quick, OpenMenu_Quick_Select_Channels, OpenMenu, toolStripSeparator2, OpenFileForComparisonMenu_Quick, OpenFileForComparisonMenu_Quick_Select_Channels, OpenFileForComparisonMenu, OffsetMenuGroup, CloseComparisonFileMenu, toolStripSeparator1, PrintToolStripMenuItem, ExportToolStripMenuItem, toolStripSeparator3, ExitToolStripMenuItem });
            FileToolStripMenuItem.Text = "File";
            OpenMenu_Quick.Name = "OpenMenu_Quick";
            OpenMenu_Quick.Text = "Open - q";
            OpenMenu_Quick.Visible = false;
            OpenMenu_Quick.Click += new EventHandler(OpenMenu_Quick_Click);
            OpenMenu_Quick_Select_Channels.Name = "OpenMenu_Quick_Select_Channels";
            OpenMenu_Quick_Select_Channels.Text = "Open - q - select - channels";
            OpenMenu_Quick_Select_Channels.Click += new EventHandler(OpenMenu_Quick_Select_Channels_Click);
            OpenMenu.Name = "OpenMenu";
            OpenMenu.Text = "Open";
            OpenMenu.Visible = false;
            toolStripSeparator2.BackColor = SystemColors.Control;
            toolStripSeparator2.Name = "toolStripSeparator2";
            OpenFileForComparisonMenu_Quick.Enabled = false;
            OpenFileForComparisonMenu_Quick.Name = "OpenFileForComparisonMenu_Quick";
            OpenFileForComparisonMenu_Quick.Text = "Open For Comparison - q";
            OpenFileForComparisonMenu_Quick.Visible = false;
            OpenFileForComparisonMenu_Quick.Click += new EventHandler(OpenFileForComparisonMenu_Quick_Click);
            OpenFileForComparisonMenu_Quick_Select_Channels.Name = "OpenFileForComparisonMenu_Quick_Select_Channels";
            OpenFileForComparisonMenu_Quick_Select_Channels.Text = "Open For Comparison - q - select - channels";
            OpenFileForComparisonMenu_Quick_Select_Channels.Click += new EventHandler(OpenFileForComparisonMenu_Quick_Select_Channels_Click);
            OpenFileForComparisonMenu.Enabled = false;
            OpenFileForComparisonMenu.Name = "OpenFileForComparisonMenu";
            OpenFileForComparisonMenu.Text = "Open For Comparison";
            OpenFileForComparisonMenu.Visible = false;
            OffsetMenuGroup.Enabled = false;
            OffsetMenuGroup.Name = "OffsetMenuGroup";
            OffsetMenuGroup.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[2] { offsetValueToolStripMenuItem, offsetBetween2XValuesToolStripMenuItem });
            OffsetMenuGroup.Text = "offset";
            offsetValueToolStripMenuItem.Name = "offsetValueToolStripMenuItem";
            offsetValueToolStripMenuItem.Text = "OffsetValue";
            offsetValueToolStripMenuItem.Click += new EventHandler(offsetValueToolStripMenuItem_Click);
            offsetBetween2XValuesToolStripMenuItem.Enabled = false;
            offsetBetween2XValuesToolStripMenuItem.Name = "offsetBetween2XValuesToolStripMenuItem";
            offsetBetween2XValuesToolStripMenuItem.Text = "OffsetBetween2XValues";
            offsetBetween2XValuesToolStripMenuItem.Click += new EventHandler(offsetBetween2XValuesToolStripMenuItem_Click);
            CloseComparisonFileMenu.Enabled = false;
            CloseComparisonFileMenu.Name = "CloseComparisonFileMenu";
            CloseComparisonFileMenu.Text = "Close Comparison File";
            CloseComparisonFileMenu.Click += new EventHandler(CloseComparisonFileMenu_Click);
            toolStripSeparator1.BackColor = SystemColors.Control;
            toolStripSeparator1.Name = "toolStripSeparator1";
            PrintToolStripMenuItem.Enabled = false;
            PrintToolStripMenuItem.Name = "PrintToolStripMenuItem";
            PrintToolStripMenuItem.Text = "Print";
            PrintToolStripMenuItem.Click += new EventHandler(PrintToolStripMenuItem_Click);
            ExportToolStripMenuItem.Enabled = false;
            ExportToolStripMenuItem.Name = "ExportToolStripMenuItem";
            ExportToolStripMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[6] { ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem, ExportImageMenuItem, ExportToCsvFileToolStripMenuItem, ExportToEBLfileToolStripMenuItem, ExportToMDFFileToolStripMenuItem, ExportTo2DFormatToolStripMenuItem });
            ExportToolStripMenuItem.Text = "Export";
            ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Name = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Text = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Visible = false;
            ExportImageMenuItem.Name = "ExportImage";
            ExportImageMenuItem.Text = "Image";
            ExportImageMenuItem.Click += new EventHandler(ExportImageMenuItem_Click);
            ExportToCsvFileToolStripMenuItem.Name = "ExportToCsvFileToolStripMenuItem";
            ExportToCsvFileToolStripMenuItem.Text = "ExportToCsvFileToolStripMenuItem";
            ExportToCsvFileToolStripMenuItem.Click += new EventHandler(ExportToCsvFileToolStripMenuItem_Click);
            ExportToEBLfileToolStripMenuItem.Name = "ExportToEBLfileToolStripMenuItem";
            ExportToEBLfileToolStripMenuItem.Text = "ExportToEBLfileToolStripMenuItem";
            ExportToEBLfileToolStripMenuItem.Click += new EventHandler(ExportToEBLfileToolStripMenuItem_Click);
            ExportToMDFFileToolStripMenuItem.Name = "ExportToMDFFileToolStripMenuItem";
            ExportToMDFFileToolStripMenuItem.Text = "ExportToMDFFileToolStripMenuItem";
            ExportToMDFFileToolStripMenuItem.Click += new EventHandler(ExportToMDFFileToolStripMenuItem_Click);
            ExportTo2DFormatToolStripMenuItem.Name = "ExportTo2DFormatToolStripMenuItem";
            ExportTo2DFormatToolStripMenuItem.Text = "ExportTo2DFormatToolStripMenuItem";
            ExportTo2DFormatToolStripMenuItem.Click += new EventHandler(ExportTo2DFormatToolStripMenuItem_Click);
            toolStripSeparator3.BackColor = SystemColors.Control;
            toolStripSeparator3.Name = "toolStripSeparator3";
            ExitToolStripMenuItem.Name = "ExitToolStripMenuItem";
            ExitToolStripMenuItem.Text = "Exit";
            ExitToolStripMenuItem.Click += new EventHandler(ExitToolStripMenuItem_Click);
            EditMenu.AutoExpandOnClick = true;
            EditMenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.TextOnlyAlways;
            EditMenu.Image = (Image)resources.GetObject("EditMenu.Image");
            EditMenu.Name = "EditMenu";
            EditMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[4] { manageChannelsMenu, editSeparator0, ToConstantSamplingRate, ToMaximumSamplingRate });
            EditMenu.Text = "Edit";
            manageChannelsMenu.Name = "manageChannelsMenu";
            manageChannelsMenu.Text = "manage channels";
            manageChannelsMenu.Click += new EventHandler(manageChannelsMenu_Click);
            editSeparator0.BackColor = SystemColors.Control;
            editSeparator0.Name = "editSeparator0";
            ToConstantSamplingRate.Enabled = false;
            ToConstantSamplingRate.Name = "ToConstantSamplingRate";
            ToConstantSamplingRate.Text = "ToConstantSamplingRate";
            ToConstantSamplingRate.Click += new EventHandler(ToConstantSamplingRate_Click);
            ToMaximumSamplingRate.Enabled = false;
            ToMaximumSamplingRate.Name = "ToMaximumSamplingRate";
            ToMaximumSamplingRate.Text = "ToMaximumSampligRate";
            ToMaximumSamplingRate.Click += new EventHandler(ToMaximumSamplingRate_Click);
            ChannelToolStripMenuItem.Name = "ChannelToolStripMenuItem";
            ChannelToolStripMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[8] { HideAllToolStripMenuItem, ShowAllToolStripMenuItem, toolStripSeparator4, ExpandChannelsToolStripMenuItem, CompactChannelsToolStripMenuItem, toolStripSeparator5, ExpandDetailsToolStripMenuItem, CompactDetailsToolStripMenuItem });
            ChannelToolStripMenuItem.Text = "Channel";
            ChannelToolStripMenuItem.Visible = false;
            HideAllToolStripMenuItem.Name = "HideAllToolStripMenuItem";
            HideAllToolStripMenuItem.Text = "HideAll";
            ShowAllToolStripMenuItem.Name = "ShowAllToolStripMenuItem";
            ShowAllToolStripMenuItem.Text = "ShowAll";
            toolStripSeparator4.FixedSize = new Size(3, 16);
            toolStripSeparator4.Name = "toolStripSeparator4";
            toolStripSeparator4.Visible = false;
            ExpandChannelsToolStripMenuItem.Checked = true;
            ExpandChannelsToolStripMenuItem.Name = "ExpandChannelsToolStripMenuItem";
            ExpandChannelsToolStripMenuItem.Text = "Expand channels";
            ExpandChannelsToolStripMenuItem.Visible = false;
            ExpandChannelsToolStripMenuItem.Click += new EventHandler(ExpandChannelsToolStripMenuItem_Click);
            CompactChannelsToolStripMenuItem.Name = "CompactChannelsToolStripMenuItem";
            CompactChannelsToolStripMenuItem.Text = "Compact channels";
            CompactChannelsToolStripMenuItem.Visible = false;
            CompactChannelsToolStripMenuItem.Click += new EventHandler(CompactChannelsToolStripMenuItem_Click);
            toolStripSeparator5.FixedSize = new Size(3, 16);
            toolStripSeparator5.Name = "toolStripSeparator5";
            toolStripSeparator5.Visible = false;
            ExpandDetailsToolStripMenuItem.Checked = true;
            ExpandDetailsToolStripMenuItem.Name = "ExpandDetailsToolStripMenuItem";
            ExpandDetailsToolStripMenuItem.Text = "Expand details";
            ExpandDetailsToolStripMenuItem.Visible = false;
            ExpandDetailsToolStripMenuItem.Click += new EventHandler(ExpandDetailsToolStripMenuItem_Click);
            CompactDetailsToolStripMenuItem.Name = "CompactDetailsToolStripMenuItem";
            CompactDetailsToolStripMenuItem.Text = "Compact details";
            CompactDetailsToolStripMenuItem.Visible = false;
            CompactDetailsToolStripMenuItem.Click += new EventHandler(CompactDetailsToolStripMenuItem_Click);
            CursorsMenuItem.AutoExpandOnClick = true;
            CursorsMenuItem.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.TextOnlyAlways;
            CursorsMenuItem.Name = "CursorsMenuItem";
            CursorsMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[3] { cursor1ToolStripMenuItem, cursor2ToolStripMenuItem, CursorWidthMenu });
            CursorsMenuItem.Text = "Cursors";
            CursorsMenuItem.Visible = false;
            cursor1ToolStripMenuItem.Checked = true;
            cursor1ToolStripMenuItem.Name = "cursor1ToolStripMenuItem";
            cursor1ToolStripMenuItem.Text = "1";
            cursor1ToolStripMenuItem.Click += new EventHandler(cursor1ToolStripMenuItem_Click);
            cursor2ToolStripMenuItem.Name = "cursor2ToolStripMenuItem";
            cursor2ToolStripMenuItem.Text = "2";
            cursor2ToolStripMenuItem.Click += new EventHandler(cursor2ToolStripMenuItem_Click);
            CursorWidthMenu.Name = "CursorWidthMenu";
            CursorWidthMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[3] { CursorWidth1, CursorWidth3, CursorWidth5 });
            CursorWidthMenu.Text = "cursor width";
            CursorWidth1.Name = "CursorWidth1";
            CursorWidth1.Text = "1";
            CursorWidth1.Click += new EventHandler(CursorWidth1_Click);
            CursorWidth3.Name = "CursorWidth3";
            CursorWidth3.Text = "3";
            CursorWidth3.Click += new EventHandler(CursorWidth3_Click);
            CursorWidth5.Name = "CursorWidth5";
            CursorWidth5.Text = "5";
            CursorWidth5.Click += new EventHandler(CursorWidth5_Click);
            PlayButton.Enabled = false;
            PlayButton.Image = Properties.Resources.play_16;
            PlayButton.Name = "PlayButton";
            PlayButton.Text = "Play";
            PlayButton.Click += new EventHandler(PlayButton_Click);
            ZoomOutToolStripMenuItem.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.TextOnlyAlways;
            ZoomOutToolStripMenuItem.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            ZoomOutToolStripMenuItem.Name = "ZoomOutToolStripMenuItem";
            ZoomOutToolStripMenuItem.Text = "zo";
            ZoomOutToolStripMenuItem.Click += new EventHandler(ZoomOutToolStripMenuItem_Click);
            previousZoomMenuItem.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.TextOnlyAlways;
            previousZoomMenuItem.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            previousZoomMenuItem.Name = "previousZoomMenuItem";
            previousZoomMenuItem.Text = "pz";
            previousZoomMenuItem.Click += new EventHandler(previousZoomMenuItem_Click);
            OptionsMenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            OptionsMenu.Image = Properties.Resources.gear_16;
            OptionsMenu.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            OptionsMenu.Name = "OptionsMenu";
            OptionsMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[33]
            {
                TTHelpMenu, toolStripSeparator6,
                YValuesAreInterpolatedMenu, ValuesOnChartBackgroundMenu,
                ValuesOnBalloonMenu, fontSizeMenu,
                toolStripSeparator8, AutoSplitPositionMenu,
                toolStripSeparator9, ApplySavedChannelPropertiesMenu,
                ClearHistoryMenu, toolStripSeparator10,
                LayoutListManagementMenu, toolStripSeparator14,
                SegmentCountToolStripMenuItem, toolStripSeparator11,
                BackgroundColorMenu, toolStripSeparator16,
                AxesGridManagementMenu, toolStripSeparator12,
                eventToolStripMenuItem, toolStripSeparator15,
                bandsVisibilityMenu, toolStripSeparator13,
                maxPointCountMenu, UserInteractionWhileOpeningFilesMenuItem,
                toolStripSeparator17, dateAxisToolStripMenuItem,
                toolStripSeparator20, mdfParserMenu,
                toolStripSeparator21, CSVHeaderMenu,
                addExtendedChannelProperiesToCSVMenu
            });
            TTHelpMenu.AutoCheckOnClick = true;
            TTHelpMenu.Checked = true;
            TTHelpMenu.Name = "TTHelpMenu";
            TTHelpMenu.Text = "TThelp";
            TTHelpMenu.Click += new EventHandler(TTHelpMenu_Click);
            toolStripSeparator6.BackColor = SystemColors.Control;
            toolStripSeparator6.Name = "toolStripSeparator6";
            YValuesAreInterpolatedMenu.AutoCheckOnClick = true;
            YValuesAreInterpolatedMenu.Name = "YValuesAreInterpolated";
            YValuesAreInterpolatedMenu.Text = "YValuesAreInterpolated";
            YValuesAreInterpolatedMenu.Click += new EventHandler(YValuesAreInterpolatedMenu_Click);
            ValuesOnChartBackgroundMenu.AutoCheckOnClick = true;
            ValuesOnChartBackgroundMenu.Name = "ValuesOnChartBackgroundMenu";
            ValuesOnChartBackgroundMenu.Text = "ValuesOnChartBackground";
            ValuesOnChartBackgroundMenu.Click += new EventHandler(ValuesOnChartBackgroundMenu_Click);
            ValuesOnBalloonMenu.AutoCheckOnClick = true;
            ValuesOnBalloonMenu.Name = "ValuesOnBalloonMenu";
            ValuesOnBalloonMenu.Text = "ValuesOnBalloon";
            ValuesOnBalloonMenu.Click += new EventHandler(ValuesOnBalloonMenu_Click);
            fontSizeMenu.Name = "fontSizeMenu";
            fontSizeMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[4] { fontSize100x100, fontSize90x100, fontSize80x100, fontSize70x100 });
            fontSizeMenu.Text = "font size";
            fontSize100x100.AutoCheckOnClick = true;
            fontSize100x100.Checked = true;
            fontSize100x100.Name = "fontSize100x100";
            fontSize100x100.Text = "100%";
            fontSize100x100.CheckedChanged += new EventHandler(fontSize100x100_CheckedChanged);
            fontSize90x100.AutoCheckOnClick = true;
            fontSize90x100.Name = "fontSize90x100";
            fontSize90x100.Text = "90%";
            fontSize90x100.CheckedChanged += new EventHandler(fontSize90x100_CheckedChanged);
            fontSize80x100.AutoCheckOnClick = true;
            fontSize80x100.Name = "fontSize80x100";
            fontSize80x100.Text = "80%";
            fontSize80x100.CheckedChanged += new EventHandler(fontSize80x100_CheckedChanged);
            fontSize70x100.AutoCheckOnClick = true;
            fontSize70x100.Name = "fontSize70x100";
            fontSize70x100.Text = "70%";
            fontSize70x100.CheckedChanged += new EventHandler(fontSize70x100_CheckedChanged);
            toolStripSeparator8.BackColor = SystemColors.Control;
            toolStripSeparator8.Name = "toolStripSeparator8";
            AutoSplitPositionMenu.AutoCheckOnClick = true;
            AutoSplitPositionMenu.Name = "AutoSplitPositionMenu";
            AutoSplitPositionMenu.Text = "AutoSplitPosition";
            AutoSplitPositionMenu.Click += new EventHandler(AutoSplitPositionMenu_Click);
            toolStripSeparator9.BackColor = SystemColors.Control;
            toolStripSeparator9.Name = "toolStripSeparator9";
            ApplySavedChannelPropertiesMenu.AutoCheckOnClick = true;
            ApplySavedChannelPropertiesMenu.Name = "ApplySavedChannelPropertiesMenu";
            ApplySavedChannelPropertiesMenu.Text = "ApplySavedProperties";
            ApplySavedChannelPropertiesMenu.Click += new EventHandler(ApplySavedChannelPropertiesMenu_Click);
            ClearHistoryMenu.Name = "ClearHistoryMenu";
            ClearHistoryMenu.Text = "ClearHistory";
            ClearHistoryMenu.Click += new EventHandler(ClearHistoryMenu_Click);
            toolStripSeparator10.BackColor = SystemColors.Control;
            toolStripSeparator10.Name = "toolStripSeparator10";
            LayoutListManagementMenu.Name = "LayoutListManagementMenu";
            LayoutListManagementMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[2] { FileBasedLayoutListMenu, CommonLayoutListMenu });
            LayoutListManagementMenu.Text = "Layout List Management";
            FileBasedLayoutListMenu.Checked = true;
            FileBasedLayoutListMenu.Name = "FileBasedLayoutListMenu";
            FileBasedLayoutListMenu.Text = "File Based Layout List";
            FileBasedLayoutListMenu.Click += new EventHandler(FileBasedLayoutListMenu_Click);
            CommonLayoutListMenu.Name = "CommonLayoutListMenu";
            CommonLayoutListMenu.Text = "Common Layout List";
            CommonLayoutListMenu.Click += new EventHandler(CommonLayoutListMenu_Click);
            toolStripSeparator14.BackColor = SystemColors.Control;
            toolStripSeparator14.Name = "toolStripSeparator14";
            toolStripSeparator14.Visible = false;
            SegmentCountToolStripMenuItem.Name = "SegmentCountToolStripMenuItem";
            SegmentCountToolStripMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[1] { SegmentCountCombo });
            SegmentCountToolStripMenuItem.Text = "Segment count";
            SegmentCountToolStripMenuItem.Visible = false;
            SegmentCountCombo.DropDownHeight = 106;
            SegmentCountCombo.ItemHeight = 21;
            SegmentCountCombo.Items.AddRange(new object[5] { "1", "2", "3", "4", "5" });
            SegmentCountCombo.Name = "SegmentCountCombo";
            toolStripSeparator11.BackColor = SystemColors.Control;
            toolStripSeparator11.Name = "toolStripSeparator11";
            BackgroundColorMenu.Name = "BackgroundColorMenu";
            BackgroundColorMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[2] { BlackBackgroundMenu, WhiteBackgroundMenu });
            BackgroundColorMenu.Text = "Background";
            BlackBackgroundMenu.Checked = true;
            BlackBackgroundMenu.Name = "BlackBackgroundMenu";
            BlackBackgroundMenu.Text = "Black background";
            BlackBackgroundMenu.Click += new EventHandler(BlackBackgroundMenu_Click);
            WhiteBackgroundMenu.Name = "WhiteBackgroundMenu";
            WhiteBackgroundMenu.Text = "White background";
            WhiteBackgroundMenu.Click += new EventHandler(WhiteBackgroundMenu_Click);
            toolStripSeparator16.BackColor = SystemColors.Control;
            toolStripSeparator16.Name = "toolStripSeparator16";
            AxesGridManagementMenu.Name = "AxesGridManagementMenu";
            AxesGridManagementMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[3] { showXAxisGridLinesMenu, showYAxesGridLinesMenu, axesGridLinesColorMenu });
            AxesGridManagementMenu.Text = "Axes grid";
            showXAxisGridLinesMenu.AutoCheckOnClick = true;
            showXAxisGridLinesMenu.Checked = true;
            showXAxisGridLinesMenu.Name = "showXAxisGridLinesMenu";
            showXAxisGridLinesMenu.Text = "ShowXAxisGridLines";
            showXAxisGridLinesMenu.Click += new EventHandler(showXAxisGridLinesMenu_Click);
            showYAxesGridLinesMenu.AutoCheckOnClick = true;
            showYAxesGridLinesMenu.Checked = true;
            showYAxesGridLinesMenu.Name = "showYAxesGridLinesMenu";
            showYAxesGridLinesMenu.Text = "ShowYAxesGridLines";
            showYAxesGridLinesMenu.Click += new EventHandler(showYAxesGridLinesMenu_Click);
            axesGridLinesColorMenu.Name = "axesGridLinesColorMenu";
            axesGridLinesColorMenu.Text = "AxesGridLinesColor";
            axesGridLinesColorMenu.Click += new EventHandler(axesGridLinesColorMenu_Click);
            toolStripSeparator12.BackColor = SystemColors.Control;
            toolStripSeparator12.Name = "toolStripSeparator12";
            eventToolStripMenuItem.Name = "eventToolStripMenuItem";
            eventToolStripMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[6] { eventLineWidthMenu, eventLinePatternMenu, eventLineColorMenu, toolStripSeparator7, showEventOffset, showEventIndex });
            eventToolStripMenuItem.Text = "Event";
            eventLineWidthMenu.Name = "eventLineWidth";
            eventLineWidthMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[3] { EventWidth1, EventWidth3, EventWidth5 });
            eventLineWidthMenu.Text = "Line width";
            EventWidth1.AutoCheckOnClick = true;
            EventWidth1.Name = "EventWidth1";
            EventWidth1.Text = "1";
            EventWidth1.Click += new EventHandler(EventWidth1_Click);
            EventWidth3.AutoCheckOnClick = true;
            EventWidth3.Name = "EventWidth3";
            EventWidth3.Text = "3";
            EventWidth3.Click += new EventHandler(EventWidth3_Click);
            EventWidth5.AutoCheckOnClick = true;
            EventWidth5.Name = "EventWidth5";
            EventWidth5.Text = "5";
            EventWidth5.Click += new EventHandler(EventWidth5_Click);
            eventLinePatternMenu.Name = "eventLinePattern";
            eventLinePatternMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[5] { eventSolidLine, eventDashLine, eventDashDotLine, eventDotLine, eventSmallDotLine });
            eventLinePatternMenu.Text = "Line Type";
            eventSolidLine.AutoCheckOnClick = true;
            eventSolidLine.Name = "eventSolidLine";
            eventSolidLine.Text = "Solid line";
            eventSolidLine.Click += new EventHandler(eventSolidLine_Click);
            eventDashLine.AutoCheckOnClick = true;
            eventDashLine.Name = "eventDashLine";
            eventDashLine.Text = "Dash line";
            eventDashLine.Click += new EventHandler(eventDashLine_Click);
            eventDashDotLine.AutoCheckOnClick = true;
            eventDashDotLine.Name = "eventDashDotLine";
            eventDashDotLine.Text = "Dash-dot line";
            eventDashDotLine.Click += new EventHandler(eventDashDotLine_Click);
            eventDotLine.AutoCheckOnClick = true;
            eventDotLine.Name = "eventDotLine";
            eventDotLine.Text = "Dot line";
            eventDotLine.Click += new EventHandler(eventDotLine_Click);
            eventSmallDotLine.AutoCheckOnClick = true;
            eventSmallDotLine.Name = "eventSmallDotLine";
            eventSmallDotLine.Text = "Small dot line";
            eventSmallDotLine.Click += new EventHandler(eventSmallDotLine_Click);
            eventLineColorMenu.Name = "eventLineColor";
            eventLineColorMenu.Text = "Line color";
            eventLineColorMenu.Click += new EventHandler(eventLineColorMenu_Click);
            toolStripSeparator7.BackColor = SystemColors.Control;
            toolStripSeparator7.Name = "toolStripSeparator7";
            showEventOffset.AutoCheckOnClick = true;
            showEventOffset.Checked = true;
            showEventOffset.Name = "showEventOffset";
            showEventOffset.Text = "Show offset";
            showEventOffset.Click += new EventHandler(showEventOffset_Click);
            showEventIndex.AutoCheckOnClick = true;
            showEventIndex.Name = "showEventIndex";
            showEventIndex.Text = "Show index";
            showEventIndex.Click += new EventHandler(showEventIndex_Click);
            toolStripSeparator15.BackColor = SystemColors.Control;
            toolStripSeparator15.Name = "toolStripSeparator15";
            bandsVisibilityMenu.AutoCheckOnClick = true;
            bandsVisibilityMenu.Name = "bandsVisibilityMenu";
            bandsVisibilityMenu.Text = "BandVisivility";
            bandsVisibilityMenu.CheckedChanged += new EventHandler(bandsVisibilityMenu_CheckedChanged);
            toolStripSeparator13.BackColor = SystemColors.Control;
            toolStripSeparator13.Name = "toolStripSeparator13";
            maxPointCountMenu.Name = "maxPointCountMenu";
            maxPointCountMenu.Text = "MaxPointCount";
            maxPointCountMenu.Click += new EventHandler(maxPointCountMenu_Click);
            UserInteractionWhileOpeningFilesMenuItem.Name = "UserInteractionWhileOpeningFilesMenuItem";
            UserInteractionWhileOpeningFilesMenuItem.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[2] { AutomaticallyDeleteDuplicateChannelsMenuItem, AskTheUserWhetherToShowDuplicateChannelsMenuItem });
            UserInteractionWhileOpeningFilesMenuItem.Text = "User interaction while opening files";
            AutomaticallyDeleteDuplicateChannelsMenuItem.Name = "AutomaticallyDeleteDuplicateChannelsMenuItem";
            AutomaticallyDeleteDuplicateChannelsMenuItem.Text = "Automatically delete duplicate channels";
            AutomaticallyDeleteDuplicateChannelsMenuItem.Click += new EventHandler(AutomaticallyDeleteDuplicateChannelsMenuItem_Click);
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Name = "AskTheUserWhetherToShowDuplicateChannelsMenuItem";
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Text = "Ask the user whether ECT has to show duplicate channles";
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Click += new EventHandler(AskTheUserWhetherToShowDuplicateChannelsMenuItem_Click);
            toolStripSeparator17.BackColor = SystemColors.Control;
            toolStripSeparator17.Name = "toolStripSeparator17";
            dateAxisToolStripMenuItem.AutoCheckOnClick = true;
            dateAxisToolStripMenuItem.Name = "dateAxisToolStripMenuItem";
            dateAxisToolStripMenuItem.Text = "Date axis";
            toolStripSeparator20.BackColor = SystemColors.Control;
            toolStripSeparator20.Name = "toolStripSeparator20";
            mdfParserMenu.Name = "mdfParserMenu";
            mdfParserMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[2] { useTheFastestParserDependingOnMDFVersion, alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions });
            mdfParserMenu.Text = "MDF parser";
            useTheFastestParserDependingOnMDFVersion.Name = "useTheFastestParserDependingOnMDFVersion";
            useTheFastestParserDependingOnMDFVersion.Text = "Use the fastest parser depending on MDF version";
            useTheFastestParserDependingOnMDFVersion.Click += new EventHandler(useTheFastestParserDependingOnMDFVersion_Click);
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Name = "alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions";
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Text = "Always use the parser compatible with the largest set of MDF version";
            alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions.Click += new EventHandler(alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions_Click);
            toolStripSeparator21.BackColor = SystemColors.Control;
            toolStripSeparator21.Name = "toolStripSeparator21";
            CSVHeaderMenu.Name = "CSVHeaderMenu";
            CSVHeaderMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[2] { CSVHeaderIsDisplaynameMenu, CSVHeaderIsFactorynameMenu });
            CSVHeaderMenu.Text = "CSVheader";
            CSVHeaderIsDisplaynameMenu.Checked = true;
            CSVHeaderIsDisplaynameMenu.Name = "CSVHeaderIsDisplaynameMenu";
            CSVHeaderIsDisplaynameMenu.Text = "CSVheaderisdisplayname";
            CSVHeaderIsDisplaynameMenu.Click += new EventHandler(CSVHeaderIsDisplaynameMenu_Click);
            CSVHeaderIsFactorynameMenu.Name = "CSVHeaderIsFactorynameMenu";
            CSVHeaderIsFactorynameMenu.Text = "CSVheaderisfactoryname";
            CSVHeaderIsFactorynameMenu.Click += new EventHandler(CSVHeaderIsFactorynameMenu_Click);
            addExtendedChannelProperiesToCSVMenu.Name = "addExtendedChannelProperiesToCSVMenu";
            addExtendedChannelProperiesToCSVMenu.Text = "AddExtendedChannelPropertiesToCSV";
            addExtendedChannelProperiesToCSVMenu.Click += new EventHandler(addExtendedChannelProperiesToCSVMenu_Click);
            AboutToolStripMenuItem.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            AboutToolStripMenuItem.Image = Properties.Resources.info;
            AboutToolStripMenuItem.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            AboutToolStripMenuItem.Name = "AboutToolStripMenuItem";
            AboutToolStripMenuItem.Click += new EventHandler(AboutToolStripMenuItem_Click);
            chartcontainer.Controls.Add(progressBarX1);
            chartcontainer.Dock = DockStyle.Fill;
            chartcontainer.Location = new Point(0, 44);
            chartcontainer.Margin = new Padding(0);
            chartcontainer.Name = "chartcontainer";
            chartcontainer.Size = new Size(984, 517);
            chartcontainer.TabIndex = 10;
            progressBarX1.Dock = DockStyle.Top;
            progressBarX1.Location = new Point(0, 0);
            progressBarX1.Margin = new Padding(5);
            progressBarX1.Name = "progressBarX1";
            progressBarX1.Size = new Size(984, 40);
            progressBarX1.TabIndex = 0;
            progressBarX1.Text = "progressBarX2";
            progressBarX1.Visible = false;
            toolStripSeparator18.FixedSize = new Size(3, 16);
            toolStripSeparator18.Name = "toolStripSeparator18";
            toolStripSeparator19.FixedSize = new Size(3, 16);
            toolStripSeparator19.Name = "toolStripSeparator19";
            pendingMessagesTimer.Interval = 250;
            pendingMessagesTimer.Tick += new EventHandler(pendingMessagesTimer_Tick);
            AutoScaleMode = AutoScaleMode.None;
            ClientSize = new Size(984, 561);
            Controls.Add(mainLayoutPanel);
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Margin = new Padding(5);
            MinimumSize = new Size(855, 472);
            Name = "FrmMDI";
            StartPosition = FormStartPosition.CenterScreen;
            FormClosing += new FormClosingEventHandler(FrmMDI_FormClosing);
            Load += new EventHandler(FrmMDI_Load);
            SizeChanged += new EventHandler(FrmMDI_SizeChanged);
            Paint += new PaintEventHandler(FrmMDI_Paint);
            KeyDown += new KeyEventHandler(FrmMDI_KeyDown);
            mainLayoutPanel.ResumeLayout(performLayout: false);
            ((ISupportInitialize)MainToolStripDev).EndInit();
            chartcontainer.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
