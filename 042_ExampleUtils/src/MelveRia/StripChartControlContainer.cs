/*
 * Hosts a LightningChart strip chart inside a WinForms user control and plots one scrolling line
 * per registered channel. Callers construct the control, call InizializzaControlloChart once to
 * build the chart and start a one-second margin timer, register channels with AddChannel, then
 * call Attiva_singolo_track or Attiva_multiplo_track to create the legend, axes and series.
 * UpdateValue stores each channel's latest scaled value in the shared guiChannelList. Each
 * Aggiorna_grafici call then appends those stored values at the current time and scrolls the X
 * axis. Setting InPauseMode freezes scrolling, saves the visible X range and enables wheel and key
 * zoom, bounded by that saved range.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.DataCursor;
using LightningChartLib.WinForms.Charting.Views.ViewXY;

namespace MelveRia
{
    public class StripChartControlContainer : UserControl
    {
        /// <summary>
        /// Per-channel settings, keyed by the caller's channel key in guiChannelList. It is a
        /// struct, so a value read from the dictionary is a copy, and UpdateValue has to write the
        /// changed copy back.
        /// </summary>
        private struct ChannelSettings
        {
            /// <summary>
            /// Position of this channel's StripChannel in ChartingRollingStripChartSeries.
            /// AddChannel sets it to the dictionary count at insertion, so the first channel gets 0
            /// and the second gets 1. CreateGraphicSeries numbers the list the same way, in
            /// enumeration order.
            /// </summary>
            public int chart_index;
            public string chartTitle;
            public bool CommAggiornabile;
            public int graphColor;
            public string chartFormat;

            public bool rightAxisIsVisible;
            public bool leftAxisIsVisible;

            /// <summary>
            /// Initial Y range for both of the channel's axes, in scaled units. Aggiorna_grafici
            /// can widen it when the automatic flags below are set.
            /// </summary>
            public double limMinimum;
            public double limMaximum;

            /// <summary>
            /// Passed to StripChannel as its right and left visibility flags. Aggiorna_grafici
            /// reads them back to decide whether a new value may extend the axis minimum or
            /// maximum.
            /// </summary>
            public bool graphAutomaticMinimum;
            public bool graphAutomaticMaximum;
            /// <summary>
            /// Channels whose source is the empty string are skipped by Aggiorna_grafici and get no
            /// points.
            /// </summary>
            public string channelSource;
            /// <summary>
            /// When false, Aggiorna_grafici adds no point for the channel and instead marks its
            /// series title with a trailing " #".
            /// </summary>
            public bool canCommunicate;
            /// <summary>
            /// Latest scaled value, set by AddChannel and UpdateValue and plotted once per
            /// Aggiorna_grafici call.
            /// </summary>
            public double val_ing_scaled;
        }

        /// <summary>
        /// Factor of 2 used by the zoom methods. It halves or doubles the visible span, and in
        /// SetZoomValues it halves the span to get the distance on each side of the zoom centre.
        /// </summary>
        private readonly double zoomRatio_double;

        private struct AxisInfo
        {
            public double Minimum_backup;
            public double Maximum_backup;
        }

        /// <summary>
        /// X-axis range captured when pause mode starts. It is restored when pause ends, and it is
        /// the widest span SetZoomValues accepts while paused.
        /// </summary>
        private AxisInfo paused_axisInfo;
        private DataCursorXY cursor_DataCursorXY;
        /// <summary>
        /// Track whether the wheel-zoom and mouse-move handlers are subscribed, so repeated
        /// registration does not attach a handler twice.
        /// </summary>
        private bool zooomWheelDelegateRegistered;
        private bool cursorDataMovingWheelDelegateRegistered;
        /// <summary>
        /// Last mouse position over the chart, in chart pixels. The wheel handler converts its X to
        /// an axis value and uses it as the zoom centre.
        /// </summary>
        private System.Drawing.Point dataCursorCoordinate;

        /// <summary>
        /// Channel settings by caller key. Series creation, margin and axis sizing, and the values
        /// plotted on each update are all taken from here.
        /// </summary>
        Dictionary<string, ChannelSettings> guiChannelList;
        private ChartManager m_chartManager;
        private LightningChart stripChart_LightningChart;

        /// <summary>
        /// Legend placement code: 5 top, 0 bottom, 2 left, 4 right, matching the PanelDockMode_*
        /// methods. The constructor sets 1, which matches none of them, so
        /// UpdateMarginAndLegendPosition leaves the base margins at zero and does not read the
        /// legend box.
        /// </summary>
        int chartLegend_dockMode;

        /// <summary>
        /// Series and axes built by CreateGraphicSeries, one per channel, indexed by
        /// ChannelSettings.chart_index.
        /// </summary>
        List<StripChannel> ChartingRollingStripChartSeries;
        /// <summary>
        /// WinForms timer that recalculates the margins once a second, so they follow legend size
        /// changes without an explicit call.
        /// </summary>
        private System.Windows.Forms.Timer myRollingStrip_delayTimer;

        private string defaultFontName;
        private float defaultFontSize_single;
        /// <summary>
        /// True when each channel gets its own stacked track. StripChannel then creates only a left
        /// axis, and margin sizing reserves one fixed 25-pixel slot instead of 25 per visible axis.
        /// </summary>
        private bool multiple_track_bool;
        private int multiple_track_count;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Raised for right-button presses on the chart, with the coordinates shifted into this
        /// container's client space.
        /// </summary>
        public event System.EventHandler<System.Windows.Forms.MouseEventArgs> FromStripChartControl_MyRollingStrip_MouseDownEvent;
        
        private bool localInPauseMode;
        /// <summary>
        /// Width of the visible time window in seconds. Aggiorna_grafici shows the interval that
        /// ends at the latest time.
        /// </summary>
        private int applied_chartSecondInterval;
        public int Applied_ChartSecondInterval
        {
            get
            {
                return this.applied_chartSecondInterval;
            }
            set
            {
                this.applied_chartSecondInterval = value;
            }
        }

        /// <summary>
        /// When false, Aggiorna_grafici returns without touching the chart.
        /// </summary>
        private bool track_Attivo;
        public bool TrackAttivo
        {
            get
            {
                return this.track_Attivo;
            }
            set
            {
                this.track_Attivo = value;
            }
        }

        /// <summary>
        /// Switching pause mode saves or restores the X range and turns old-data retention and
        /// wheel zoom on or off. The chart must already exist.
        /// </summary>
        public bool InPauseMode
        {
            get
            {
                return this.localInPauseMode;
            }
            set
            {
                // Entering pause stores the current X range as the zoom limit and stops the chart
                // dropping old points, so the data stays available while browsing. Setting true
                // again while already paused captures the current, possibly zoomed, range as the
                // new limit.
                if (value == true)
                {
                    this.paused_axisInfo.Minimum_backup = stripChart_LightningChart.ViewXY.XAxes[0].Minimum;
                    this.paused_axisInfo.Maximum_backup = stripChart_LightningChart.ViewXY.XAxes[0].Maximum;
                    this.stripChart_LightningChart.ViewXY.DropOldSeriesData = false;
                    ZoomPanWheelDelegateRegistration(true);
                }
                else
                {
                    ZoomPanWheelDelegateRegistration(false);
                    // Leaving pause discards any zoom by restoring the saved range.
                    // Aggiorna_grafici resumes once the flag below is cleared.
                    this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum = this.paused_axisInfo.Minimum_backup;
                    this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum = this.paused_axisInfo.Maximum_backup;
                    this.stripChart_LightningChart.ViewXY.DropOldSeriesData = true;
                }
                this.localInPauseMode = value;
            }
        }

        public int ChartLegendDockMode
        {
            get
            {
                return chartLegend_dockMode;
            }
        }

        /// <summary>
        /// Legend placement codes accepted by SetLegendAttributes and handled by the margin
        /// calculation.
        /// </summary>
        public int PanelDockMode_Top() { return 5; }
        public int PanelDockMode_Bottom() { return 0; }
        public int PanelDockMode_Left() { return 2; }
        public int PanelDockMode_Right() { return 4; }

        /// <summary>
        /// Creates only the channel store and the series list. The chart itself does not exist
        /// until InizializzaControlloChart runs, so members that touch the chart must not be called
        /// before then.
        /// </summary>
        public StripChartControlContainer()
        {
            this.zoomRatio_double = 2.0;
            this.guiChannelList = new Dictionary<string, ChannelSettings>();
            this.chartLegend_dockMode = 1; // legend

            InitializeComponent();

            LightningChart.SetDeploymentKey("YOUR_LIGHTNINGCHART_DEPLOYMENT_KEY");
            this.guiChannelList = new Dictionary<string, ChannelSettings>();
            this.ChartingRollingStripChartSeries = new List<StripChannel>();
        }

        /// <summary>
        /// Must be called once after construction. It stores the track and font settings, creates
        /// the chart manager and the chart, hooks the mouse and key handlers, and starts the margin
        /// timer.
        /// </summary>
        public void InizializzaControlloChart(
            bool passed_multiple_track,
            int passed_multiple_track_count, 
            int passed_initial_ChartSecondInterval,
            string passed_defaultFontName, float passed_defaultFontSize)
        {
            this.multiple_track_bool = passed_multiple_track;
            this.multiple_track_count = passed_multiple_track_count;
            this.Applied_ChartSecondInterval = passed_initial_ChartSecondInterval;
            this.defaultFontName = passed_defaultFontName;
            this.defaultFontSize_single = passed_defaultFontSize;

            INIT_Chart_ChartManager();
            INIT_Chart_LightningChart();


            stripChart_LightningChart.MouseDown += StripChart_LightningChart_MouseDown;
            stripChart_LightningChart.PreviewKeyDown += StripChart_LightningChart_PreviewKeyDown;
            //disables mouse wheel zoom
            stripChart_LightningChart.ViewXY.ZoomPanOptions.WheelZooming = WheelZooming.Off;

            // Every second the tick recalculates the margins through SetLegendXMargin; StopTimer
            // ends this.
            myRollingStrip_delayTimer = new System.Windows.Forms.Timer();
            myRollingStrip_delayTimer.Tick += MyRollingStrip_delayTimer_Tick;
            myRollingStrip_delayTimer.Interval = 1000;
            myRollingStrip_delayTimer.Enabled = true;
        }

        /// <summary>
        /// Adding the manager to components makes Dispose dispose it together with the control.
        /// </summary>
        private void INIT_Chart_ChartManager()
        {
            this.m_chartManager = new ChartManager { Name = "chartManager1" };
            if (this.components == null)
            {
                this.components = new System.ComponentModel.Container();
            }
            this.components.Add(this.m_chartManager);
        }


        /// <summary>
        /// Builds the chart between BeginUpdate and EndUpdate so all the settings are applied in
        /// one redraw.
        /// </summary>
        private void INIT_Chart_LightningChart()
        {
            this.stripChart_LightningChart = new LightningChart();
            this.stripChart_LightningChart.BeginUpdate();

            this.stripChart_LightningChart.ChartManager = this.m_chartManager;

            // Setting Parent adds the chart to this control's children, and DockStyle.Fill sizes
            // it to the whole container.
            this.stripChart_LightningChart.Parent = this;
            this.stripChart_LightningChart.Dock = DockStyle.Fill;
            this.stripChart_LightningChart.Name = "Scrolling chart";

            this.stripChart_LightningChart.Title.Visible = false;

            this.stripChart_LightningChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = RightToLeftZoomActionXY.Off;
            // Old points are dropped while scrolling. InPauseMode turns this off during pause so
            // past data stays available.
            this.stripChart_LightningChart.ViewXY.DropOldSeriesData = true;
            this.stripChart_LightningChart.ViewXY.DropOldEventMarkers = true;

            this.stripChart_LightningChart.ViewXY.Margins = new Padding(80, 30, 80, 130);

            // The default Y axes are disposed and removed, so only the axes created by
            // StripChannel exist.
            RemoveAndDisposeElements(this.stripChart_LightningChart.ViewXY.YAxes);

            // Automatic margins are off because UpdateMarginAndLegendPosition computes them from
            // the legend size and the visible axis count.
            this.stripChart_LightningChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
            this.stripChart_LightningChart.ViewXY.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.AllLeft;
            this.stripChart_LightningChart.ViewXY.AxisLayout.XAxisAutoPlacement = XAxisAutoPlacement.AllBottom;

            this.stripChart_LightningChart.ViewXY.XAxes[0].Title.Visible = false;

            // Scrolling mode lets Aggiorna_grafici advance the view through ScrollPosition.
            // Built-in panning and zooming of the X axis are turned off; the pause-mode zoom sets
            // Minimum and Maximum directly.
            this.stripChart_LightningChart.ViewXY.XAxes[0].ScrollMode = XAxisScrollMode.Scrolling;

            this.stripChart_LightningChart.ViewXY.XAxes[0].PanningEnabled = false;
            this.stripChart_LightningChart.ViewXY.XAxes[0].ZoomingEnabled = false;

            ExampleUtils.LightningChartGeneral.SetLightFlatStyle(this.stripChart_LightningChart, ExampleUtils.MinorTicks.Both);

            this.stripChart_LightningChart.ViewXY.AxisLayout.YAxesLayout = YAxesLayout.Layered;


            this.stripChart_LightningChart.EndUpdate();
        }

        /// <summary>
        /// Replaces all legend boxes with a single one, so LegendBoxes[0] exists afterwards.
        /// SetLegendAttributes and the margin calculation for codes 5, 0, 2 and 4 rely on that box.
        /// </summary>
        private void setLegend()
        {
            this.stripChart_LightningChart.ViewXY.LegendBoxes.Clear();
            this.stripChart_LightningChart.ViewXY.LegendBoxes.Add(new LegendBoxXY(this.stripChart_LightningChart.ViewXY));

            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Position = LegendBoxPositionXY.TopLeft;
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Offset.SetValues(0, 0);
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].UseSeriesTitlesColors = true;
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Categorization = LegendBoxCategorization.NoCategorization;
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Layout = LegendBoxLayout.Horizontal;
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Categorization = LegendBoxCategorization.Automatic;
        }

        /// <summary>
        /// Stops and disposes the margin timer. It is not recreated, so afterwards margins update
        /// only on resize or on explicit calls.
        /// </summary>
        public void StopTimer()
        {
            this.myRollingStrip_delayTimer.Stop();
            this.myRollingStrip_delayTimer.Dispose();
        }

        public void SetLegendXMargin(bool localStripChartMode)
        {
            UpdateMarginAndLegendPosition();
        }



        /// <summary>
        /// Turns an integer span into a centred range. With centre 5 and span 5 the bounds are 2.5
        /// and 7.5, and SetZoomValues receives the span 7.5 - 2.5 = 5.
        /// </summary>
        private void PerformZoom(double zoomCenter, int local_zoomRatio_int)
        {
            double tempView_Minimum_double = zoomCenter - local_zoomRatio_int / 2.0;
            double tempView_Maximum_double = zoomCenter + local_zoomRatio_int / 2.0;
            SetZoomValues(zoomCenter, tempView_Maximum_double - tempView_Minimum_double);
        }

        /// <summary>
        /// Halves the visible span around its midpoint, truncated to whole units. A range of 0 to
        /// 10 gives centre 5 and span 5, so the new range is 2.5 to 7.5. A span of 1 or less is
        /// left unchanged, and an odd span such as 3 becomes 1.
        /// </summary>
        public void Zoom_Wider_View()
        {
            if (this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum -
                this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum <= 1.0)
            {
                return;
            }

            double zoomCenter_double =
                this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum +
                (this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum -
                 this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum) / zoomRatio_double;

            int local_zoomRatio = (int)((this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum - this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum) / zoomRatio_double);
            PerformZoom(zoomCenter_double, local_zoomRatio);
        }

        /// <summary>
        /// Doubles the span, truncated to a whole number, so a range of 0 to 10 requests span 20.
        /// SetZoomValues rejects any span at least as wide as the range saved at pause, so starting
        /// from the saved range this call restores that range.
        /// </summary>
        public void Zoom_Narrower_View()
        {
            double zoomCenter_double =
                this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum +
                (this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum -
                 this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum) * zoomRatio_double;

            int local_zoomRatio = (int)((this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum - this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum) * zoomRatio_double);
            PerformZoom(zoomCenter_double, local_zoomRatio);
        }

        public void SetRollingStripLastX(double delta_Secondi_da_Inizio)
        {
        }

        /// <summary>
        /// Rebuilds every series and Y axis from guiChannelList. The list, the chart series and the
        /// axes are cleared first, so indices restart at 0 and the points already plotted are
        /// discarded with the old series.
        /// </summary>
        public void CreateGraphicSeries()
        {
            this.stripChart_LightningChart.BeginUpdate();

            if ((ChartingRollingStripChartSeries != null) &&
                (ChartingRollingStripChartSeries.Count > 0))
            {
                ChartingRollingStripChartSeries.Clear();
            }
            this.stripChart_LightningChart.ViewXY.LiteLineSeries.Clear();
            this.stripChart_LightningChart.ViewXY.YAxes.Clear();

            // Installs a fresh data cursor and the mouse-move tracking that supplies the
            // wheel-zoom centre.
            SetCursor();

            int myseriescount = 0;
            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;

                System.Drawing.Color tempchartColors = IxneLor.FormAndControlModule.GetNETColorFromInt(c_strct.graphColor);

                // myseriescount follows the enumeration order, which matches chart_index when the
                // dictionary enumerates in insertion order. The automatic minimum and maximum
                // flags become StripChannel's right and left visibility flags.
                ChartingRollingStripChartSeries.Add(new StripChannel(
                                    this.stripChart_LightningChart,
                                    this.multiple_track_bool,
                                    myseriescount,
                                    c_strct.chartTitle,
                                    "",
                                    c_strct.limMinimum,
                                    c_strct.limMaximum,
                                    c_strct.graphAutomaticMinimum,
                                    c_strct.graphAutomaticMaximum,
                                    tempchartColors));
                myseriescount++;
            }

            this.stripChart_LightningChart.EndUpdate();
        }

        /// <summary>
        /// Shows all channels in one shared plot area with a visible legend. Series are rebuilt
        /// unless paused, then axis visibility is set.
        /// </summary>
        public void Attiva_singolo_track(bool local_multiple_track, int local_multiple_track_count)
        {
            this.multiple_track_bool = local_multiple_track;
            this.multiple_track_count = local_multiple_track_count;

            // Layered layout draws every Y axis over the same plot height.
            this.stripChart_LightningChart.ViewXY.AxisLayout.YAxesLayout = YAxesLayout.Layered;

            setLegend();
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Visible = true;

            // While paused the series are not rebuilt, so the plotted data stays intact. The axis
            // loop below still uses the existing channels, which have no right axis when they were
            // built for several tracks.
            if (this.InPauseMode == false)
            {
                CreateGraphicSeries();
            }

            UpdateMarginAndLegendPosition();

            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;
                int i = c_strct.chart_index;
                // A channel's leftAxis follows its rightAxisIsVisible setting and its rightAxis
                // follows leftAxisIsVisible; with more than one track both are shown. Every
                // chart_index must be a valid position in the built list, or this indexing throws.
                this.ChartingRollingStripChartSeries[i].leftAxis.Visible = c_strct.rightAxisIsVisible || (multiple_track_count > 1);
                if (this.ChartingRollingStripChartSeries[i].rightAxis != null)
                {
                    this.ChartingRollingStripChartSeries[i].rightAxis.Visible = c_strct.leftAxisIsVisible || (multiple_track_count > 1);
                }
            }
            ExampleUtils.LightningChartGeneral.SetLightFlatStyle(this.stripChart_LightningChart, ExampleUtils.MinorTicks.Both);
        }

        /// <summary>
        /// Computes margins from the legend position and the axis count, then applies them only
        /// when they differ. Take code 0, a legend 40 pixels tall, single track, two channels with
        /// left axes and one with a right axis. That gives top 15, bottom 40 + 40 + 50 = 130, left
        /// 20 + 50 = 70 and right 20 + 50 + 25 = 95.
        /// </summary>
        private void UpdateMarginAndLegendPosition()
        {
            int marginTop = 0;
            int marginBottom = 0;
            int marginLeft = 0;
            int marginRight = 0;

            switch (this.chartLegend_dockMode)
            {
                case 5:
                    {
                        marginTop = this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Height + 10;
                        marginBottom = 35;
                        marginLeft = 20;
                        marginRight = 20;
                        break;
                    }
                case 0:
                    {
                        marginTop = 15;
                        marginBottom = this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Height + 40;
                        marginLeft = 20;
                        marginRight = 20;
                        break;
                    }
                case 2:
                    {
                        marginLeft = this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Width + 20;
                        marginRight = 20;
                        marginTop = 20;
                        marginBottom = 30;
                        break;
                    }
                case 4:
                    {
                        marginLeft = 20;
                        marginRight = this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Width + 20;
                        marginTop = 20;
                        marginBottom = 30;
                        break;
                    }
            }

            // These fixed additions apply to every code. Unmatched codes such as 1 therefore end
            // up with right 50 and bottom 50.
            marginRight += 50;
            marginBottom += 50;

            // In multi-track mode one 25-pixel slot is reserved on the right, whatever the channel
            // count. Otherwise each visible axis adds 25 pixels, the same step StripChannel uses
            // between axis offsets.
            if (this.multiple_track_bool == true)
            {
                marginRight += 25;
            }

            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;
                if (this.multiple_track_bool == false)
                {
                    if (c_strct.leftAxisIsVisible == true)
                    {
                        marginLeft += 25;
                    }
                    if (c_strct.rightAxisIsVisible == true)
                    {
                        marginRight += 25;
                    }
                }
            }

            // Margins are assigned only on change, since this runs every second from the timer and
            // on every resize.
            if ((this.stripChart_LightningChart.ViewXY.Margins.Left != marginLeft) ||
                (this.stripChart_LightningChart.ViewXY.Margins.Top != marginTop) ||
                (this.stripChart_LightningChart.ViewXY.Margins.Right != marginRight) ||
                (this.stripChart_LightningChart.ViewXY.Margins.Bottom != marginBottom))
            {
                this.stripChart_LightningChart.ViewXY.Margins = new Padding(marginLeft, marginTop, marginRight, marginBottom);
            }
        }




        /// <summary>
        /// Gives each channel its own track by stacking the Y axes, with a visible legend. Series
        /// are rebuilt unless paused, and axes are null-checked because multi-track channels have
        /// no right axis.
        /// </summary>
        public void Attiva_multiplo_track(bool local_multiple_track, int local_multiple_track_count)
        {
            this.multiple_track_bool = local_multiple_track;
            this.multiple_track_count = local_multiple_track_count;

            // Stacked layout gives each Y axis its own vertical band.
            this.stripChart_LightningChart.ViewXY.AxisLayout.YAxesLayout = YAxesLayout.Stacked;

            setLegend();
            this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Visible = true;


            if (this.InPauseMode == false)
            {
                CreateGraphicSeries();
            }

            UpdateMarginAndLegendPosition();

            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;
                int i = c_strct.chart_index;
                if (this.ChartingRollingStripChartSeries[i].leftAxis != null)
                {
                    this.ChartingRollingStripChartSeries[i].leftAxis.Visible = c_strct.rightAxisIsVisible || (multiple_track_count > 1);
                }
                if (this.ChartingRollingStripChartSeries[i].rightAxis != null)
                {
                    this.ChartingRollingStripChartSeries[i].rightAxis.Visible = c_strct.leftAxisIsVisible || (multiple_track_count > 1);
                }
            }
            ExampleUtils.LightningChartGeneral.SetLightFlatStyle(this.stripChart_LightningChart, ExampleUtils.MinorTicks.Both);
        }

        /// <summary>
        /// Applies axis visibility per channel. With exactly one track, an axis shows only when the
        /// requested side flag and the channel's opposite-named setting are both true; for example,
        /// leftAxis uses rightAxisIsVisible. With any other track count, every existing axis is
        /// shown.
        /// </summary>
        private void SetLeftRightAxisLayout(bool left_axis_visible, bool right_axis_visible)
        {
            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;
                int i = c_strct.chart_index;

                bool local_left_axis_scale_visible = c_strct.rightAxisIsVisible;
                bool local_right_axis_scale_visible = c_strct.leftAxisIsVisible;

                if (this.ChartingRollingStripChartSeries[i].leftAxis != null)
                {
                    if (multiple_track_count == 1)
                    {
                        this.ChartingRollingStripChartSeries[i].leftAxis.Visible = (left_axis_visible == true) && (local_left_axis_scale_visible == true);
                    }
                    else
                    {
                        this.ChartingRollingStripChartSeries[i].leftAxis.Visible = true;
                    }
                }
                if (this.ChartingRollingStripChartSeries[i].rightAxis != null)
                {
                    if (multiple_track_count == 1)
                    {
                        this.ChartingRollingStripChartSeries[i].rightAxis.Visible = (right_axis_visible == true) && (local_right_axis_scale_visible == true);
                    }
                    else
                    {
                        this.ChartingRollingStripChartSeries[i].rightAxis.Visible = true;
                    }
                }
            }
        }

        /// <summary>
        /// Counts the series currently on the chart, which is zero after
        /// Azzera_variabili_StripChart or before the first build.
        /// </summary>
        public int TotCanaliVisualizzati()
        {
            return this.stripChart_LightningChart.ViewXY.LiteLineSeries.Count;
        }

        /// <summary>
        /// Appends one point per communicating channel at the given time and scrolls the view. It
        /// does nothing while paused, while TrackAttivo is false, or before series exist.
        /// </summary>
        public void Aggiorna_grafici(double Millisecondi_Inizio_Grafici_RealTime)
        {
            if (InPauseMode == true)
            {
                return;
            }

            if (TrackAttivo == false)
            {
                return;
            }

            if (this.ChartingRollingStripChartSeries == null)
            {
                return;
            }

            if (this.ChartingRollingStripChartSeries.Count == 0)
            {
                return;
            }

            // Milliseconds become seconds, the X unit. For example, 125000 becomes 125, and with a
            // 10-second interval the target window is 115 to 125.
            double secondi_from_0 = Millisecondi_Inizio_Grafici_RealTime / 1000.0;

            this.stripChart_LightningChart.BeginUpdate();

            double myViewXY_Minimum = secondi_from_0 - this.Applied_ChartSecondInterval;
            double myViewXY_Maximum = secondi_from_0;
            double my_small_delta = 0.00001;

            // The range is reset only when the span changes by 0.00001 or more, such as after an
            // interval change. Otherwise only ScrollPosition below moves the window.
            if (!DoubleAreEqual(
                this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum - this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum,
                myViewXY_Maximum - myViewXY_Minimum,
                my_small_delta))
            {
                this.stripChart_LightningChart.ViewXY.XAxes[0].SetRange(myViewXY_Minimum, myViewXY_Maximum);
            }

            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;
                if (c_strct.channelSource == "")
                {
                    continue;
                }

                int mindex = c_strct.chart_index;

                if (c_strct.canCommunicate == true)
                {
                    double newDato = c_strct.val_ing_scaled;
                    // StripChannel's left flag holds the automatic-maximum setting and its right
                    // flag the automatic-minimum setting. So a value above the maximum raises it,
                    // and a value below the minimum lowers it, on both axes. At most one bound
                    // changes per call, and the maximum is checked first. With range 0 to 100 and
                    // automatic maximum, a value of 130 sets Maximum to 130.
                    if ((this.ChartingRollingStripChartSeries[mindex].GetLeftAxisVisible() == true) &&
                        (newDato > this.ChartingRollingStripChartSeries[mindex].leftAxis.Maximum))
                    {
                        if (this.ChartingRollingStripChartSeries[mindex].rightAxis != null)
                        {
                            this.ChartingRollingStripChartSeries[mindex].rightAxis.Maximum = newDato;
                        }
                        this.ChartingRollingStripChartSeries[mindex].leftAxis.Maximum = newDato;
                    }
                    else if ((this.ChartingRollingStripChartSeries[mindex].GetRightAxisVisible() == true) &&
                        (newDato < this.ChartingRollingStripChartSeries[mindex].leftAxis.Minimum))
                    {
                        if (this.ChartingRollingStripChartSeries[mindex].rightAxis != null)
                        {
                            this.ChartingRollingStripChartSeries[mindex].rightAxis.Minimum = newDato;
                        }
                        this.ChartingRollingStripChartSeries[mindex].leftAxis.Minimum = newDato;
                    }

                    // The array has one row of two values: the time in seconds and the scaled
                    // value.
                    double[,] recordList = { { secondi_from_0, c_strct.val_ing_scaled } };
                    this.ChartingRollingStripChartSeries[mindex].GetSeries().AddPoints(recordList, false);
                    
                }
                else
                {
                    // A non-communicating channel gets its title with a trailing " #". The plain
                    // title comes back only when CreateGraphicSeries rebuilds the series.
                    this.ChartingRollingStripChartSeries[mindex].GetSeries().Title.Text = c_strct.chartTitle + " #";
                }
            }

            // Setting ScrollPosition to the newest time advances the scrolling X axis along with
            // the data.
            this.stripChart_LightningChart.ViewXY.XAxes[0].ScrollPosition = secondi_from_0;

            this.stripChart_LightningChart.EndUpdate();
        }

        /// <summary>
        /// Removes the series, the Y axes and the StripChannels but keeps guiChannelList.
        /// Aggiorna_grafici therefore does nothing until CreateGraphicSeries runs again.
        /// </summary>
        public void Azzera_variabili_StripChart()
        {
            this.stripChart_LightningChart.ViewXY.LiteLineSeries.Clear();
            this.stripChart_LightningChart.ViewXY.YAxes.Clear();
            if (this.ChartingRollingStripChartSeries != null)
            {
                this.ChartingRollingStripChartSeries.Clear();
            }
        }




        public void AbilitaCursore()
        {
        }

        /// <summary>
        /// Replaces any line-series cursors with one data cursor that snaps to the nearest point.
        /// It runs on each series rebuild; the flag in CursorControlWheelDelegateRegistering keeps
        /// the mouse-move handler attached only once.
        /// </summary>
        private void SetCursor()
        {
            this.stripChart_LightningChart.ViewXY.LineSeriesCursors.Clear();
            cursor_DataCursorXY = new DataCursorXY { Visible = true, SnapToNearestDataPoint = true };

            this.stripChart_LightningChart.ViewXY.DataCursor = cursor_DataCursorXY;
            CursorControlWheelDelegateRegistering(true);
        }


        public void DisabilitaCursore()
        {
        }

        /// <summary>
        /// Attaches the wheel-zoom handler while paused and detaches it afterwards. Removing an
        /// unattached handler from a C# event has no effect, so unregistering needs no check.
        /// Registering is guarded by the flag to prevent double subscription.
        /// </summary>
        private void ZoomPanWheelDelegateRegistration(bool isToRegister)
        {
            if (!isToRegister)
            {
                this.stripChart_LightningChart.MouseWheel -= MyZoomWheel_StripChart_LightningChart_MouseWheel;
            }
            else 
            {
                if (!zooomWheelDelegateRegistered)
                    this.stripChart_LightningChart.MouseWheel += MyZoomWheel_StripChart_LightningChart_MouseWheel;
            }
            zooomWheelDelegateRegistered = isToRegister;
        }

        private void StripChart_LightningChart_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            dataCursorCoordinate = e.Location;
        }

        /// <summary>
        /// Same guarded pattern for the mouse-move tracker. The shown code calls it only from
        /// SetCursor, with true.
        /// </summary>
        private void CursorControlWheelDelegateRegistering(bool isToRegister)
        {
            if (!isToRegister)
            {
                this.stripChart_LightningChart.MouseMove -= StripChart_LightningChart_MouseMove;
            }
            else
            {
                if (!cursorDataMovingWheelDelegateRegistered)
                    this.stripChart_LightningChart.MouseMove += StripChart_LightningChart_MouseMove;
            }
            cursorDataMovingWheelDelegateRegistered = isToRegister;
        }

        /// <summary>
        /// Zooms around the axis value under the last recorded mouse position; CoordToValue
        /// converts that pixel X to an X-axis value.
        /// </summary>
        private void MyZoomWheel_StripChart_LightningChart_MouseWheel(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            this.stripChart_LightningChart.ViewXY.XAxes[0].CoordToValue(this.dataCursorCoordinate.X, out double mouseX, false, true);
            PerformZoom_Wheel(mouseX, e.Delta);
        }

        /// <summary>
        /// Sets a range of zoomTotalSpan centred on zoomCenter, bounded by the range saved at
        /// pause. With a saved range of 100 to 110, centre 104 and span 5 give 101.5 to 106.5. A
        /// span of 20, or exactly 10, restores 100 to 110.
        /// </summary>
        private void SetZoomValues(double zoomCenter, double zoomTotalSpan)
        {
            double tempVisibleStart = paused_axisInfo.Minimum_backup;
            double tempVisibleEnd = paused_axisInfo.Maximum_backup;
            double smallNumber = 0.00001;

            // Dividing by the zoom ratio of 2 puts half the span on each side of the centre.
            double desiredStart = zoomCenter - zoomTotalSpan / zoomRatio_double;
            double desiredEnd = zoomCenter + zoomTotalSpan / zoomRatio_double;

            //PROTECTION Must check that desired span (desiredEnd - desiredStart) may neither be equal to the original span, nor be greater
            if (DoubleAreEqual(desiredEnd - desiredStart, tempVisibleEnd - tempVisibleStart, smallNumber) ||
                desiredEnd - desiredStart > tempVisibleEnd - tempVisibleStart)
            {
                // A span that is not narrower than the saved one snaps back to the saved range
                // rather than widening past it.
                this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum = paused_axisInfo.Minimum_backup;
                this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum = paused_axisInfo.Maximum_backup;
                return;
            }

            // Writes only when either bound moves by 0.00001 or more, which avoids redundant axis
            // updates.
            if (!DoubleAreEqual(desiredStart, this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum, smallNumber) ||
                !DoubleAreEqual(desiredEnd, this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum, smallNumber))
            {
                // PROGECTION: only set the view in case the new values differ more than by a predefined small number from the existing
                this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum = desiredStart;
                this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum = desiredEnd;
            }
        }

        /// <summary>
        /// Wheel down (negative delta) doubles the span and wheel up halves it, both around the
        /// mouse position. A zero delta leaves the range alone but still wraps the call in
        /// BeginUpdate and EndUpdate.
        /// </summary>
        private void PerformZoom_Wheel(double zoomCenterX, int delta)
        {
            this.stripChart_LightningChart.BeginUpdate();

            if (delta < 0)
            {
                double local_zoomRatio_backup = zoomRatio_double;
                double localzoomRatio_int = (this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum - this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum) * local_zoomRatio_backup;
                SetZoomValues(zoomCenterX, localzoomRatio_int);
            }
            else if (delta > 0)
            {
                double local_zoomRatio_backup = zoomRatio_double;
                double localzoomRatio_int = (this.stripChart_LightningChart.ViewXY.XAxes[0].Maximum - this.stripChart_LightningChart.ViewXY.XAxes[0].Minimum) / local_zoomRatio_backup;
                SetZoomValues(zoomCenterX, localzoomRatio_int);
            }

            this.stripChart_LightningChart.EndUpdate();
        }

        /// <summary>
        /// Strict comparison: a difference exactly equal to the tolerance counts as unequal.
        /// </summary>
        public static bool DoubleAreEqual(double d1, double d2, double tolerance)
        {
            return Math.Abs(d1 - d2) < tolerance;
        }

        public void RemoveLegendFromContainer()
        {
        }

        public void AddLegendToContainer()
        {
        }

        public void ChartRefresh()
        {
        }

        /// <summary>
        /// Stores the code and positions the legend box. It needs LegendBoxes[0], which setLegend
        /// creates inside the Attiva_* methods. Codes 5 and 0 lay the legend out horizontally at
        /// the top or bottom; 2 and 4 lay it out vertically at the left or right centre.
        /// </summary>
        public void SetLegendAttributes(
            int local_chartLegendDockMode
            )
        {
            this.chartLegend_dockMode = local_chartLegendDockMode;
            switch (local_chartLegendDockMode)
            {
                case 5:
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Position = LegendBoxPositionXY.TopLeft;
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Layout = LegendBoxLayout.Horizontal;
                    break;
                case 0:
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Position = LegendBoxPositionXY.BottomLeft;
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Layout = LegendBoxLayout.Horizontal;
                    break;
                case 2:
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Position = LegendBoxPositionXY.LeftCenter;
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Layout = LegendBoxLayout.Vertical;
                    break;
                case 4:
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Position = LegendBoxPositionXY.RightCenter;
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Layout = LegendBoxLayout.Vertical;
                    break;
                // Unrecognised codes move the legend to the top left but keep its layout. The
                // margin calculation then adds no legend space for them.
                default:
                    this.stripChart_LightningChart.ViewXY.LegendBoxes[0].Position = LegendBoxPositionXY.TopLeft;
                    break;
            }

            // ALLIGNS THE MARGIN
            UpdateMarginAndLegendPosition();

        }

        /// <summary>
        /// Registers a channel's settings only. No series appears until CreateGraphicSeries runs
        /// through one of the Attiva_* methods. A key that is already present makes Dictionary.Add
        /// throw ArgumentException.
        /// </summary>
        public void AddChannel(string MyKeyInCollection,
            string CustomTitle,
            string dbMisBasePuro_get,
            bool CanCommunicate,
            bool CtrlAggiornabile,
            int GraphColor,
            string CustomFormat,
            double Custom_TEXTCONTROL_LimMinimum_ING_scaled,
            double Custom_TEXTCONTROL_LimMaximum_ING_scaled,
            bool RightAxisIsVisible,
            bool LeftAxisIsVisible,
            bool GraphAutomaticMinimum,
            bool GraphAutomaticMaximum,
            double dato_ing_scaled
            )
        {
            ChannelSettings temp_strct = new ChannelSettings
            {
                chart_index = this.guiChannelList.Count,
                chartTitle = CustomTitle,
                channelSource = dbMisBasePuro_get,
                canCommunicate = CanCommunicate,
                CommAggiornabile = CtrlAggiornabile,
                graphColor = GraphColor,
                chartFormat = CustomFormat,
                limMinimum = Custom_TEXTCONTROL_LimMinimum_ING_scaled,
                limMaximum = Custom_TEXTCONTROL_LimMaximum_ING_scaled,
                rightAxisIsVisible = RightAxisIsVisible,
                leftAxisIsVisible = LeftAxisIsVisible,
                graphAutomaticMinimum = GraphAutomaticMinimum,
                graphAutomaticMaximum = GraphAutomaticMaximum,
                val_ing_scaled =
                    dato_ing_scaled
            };
            this.guiChannelList.Add(MyKeyInCollection, temp_strct);
        }


        /// <summary>
        /// Chooses axis visibility from the available width. Multi-track mode passes true for both
        /// sides. Otherwise each channel's left and right setting counts as one required axis, and
        /// axes are shown only when (22 + n * 17) * 2 is below the chart width. For example, three
        /// axes need (22 + 51) * 2 = 146 pixels, so a 595-pixel chart shows them.
        /// </summary>
        public void VerificaVisibilityAssi()
        {
            if (multiple_track_bool == true)
            {
                SetLeftRightAxisLayout(true, true);
                return;
            }

            int effectiveAxisRequired = 0;
            foreach (KeyValuePair<string, ChannelSettings> entry in guiChannelList)
            {
                ChannelSettings c_strct = entry.Value;
                if (c_strct.leftAxisIsVisible == true)
                {
                    effectiveAxisRequired++;
                }
                if (c_strct.rightAxisIsVisible == true)
                {
                    effectiveAxisRequired++;
                }
            }

            if ((22 + effectiveAxisRequired * 17) * 2 <
                GetIEffectiveChartWidth())
            {
                SetLeftRightAxisLayout(true, true);
                return;
            }

            SetLeftRightAxisLayout(false, false);
        }

        /// <summary>
        /// Only records the value and the communication state; they are drawn on the next
        /// Aggiorna_grafici call. An unknown key throws KeyNotFoundException.
        /// </summary>
        public void UpdateValue(string myKeyInCollection, bool cancommunicate, double dato_ING_Scaled)
        {
            // The indexer returns a copy of the struct, so the copy is changed and then written
            // back. Changing the copy alone would leave the stored entry untouched.
            ChannelSettings tempChartStruct = guiChannelList[myKeyInCollection];
            tempChartStruct.canCommunicate = cancommunicate;
            tempChartStruct.val_ing_scaled = dato_ING_Scaled;
            guiChannelList[myKeyInCollection] = tempChartStruct;
        }


        /// <summary>
        /// Empties the channel store, so the next AddChannel gets chart_index 0. Series already
        /// built stay on the chart until they are rebuilt or cleared.
        /// </summary>
        public void ClearChannelList()
        {
            this.guiChannelList.Clear();
        }


        /// <summary>
        /// Periodic margin refresh, so the margins follow changes in legend size.
        /// </summary>
        private void MyRollingStrip_delayTimer_Tick(object sender, EventArgs e)
        {
            SetLegendXMargin(true);
        }

        /// <summary>
        /// Uses the width of the whole chart control, margins included.
        /// </summary>
        private int GetIEffectiveChartWidth()
        {
            return this.stripChart_LightningChart.Width;
        }

        /// <summary>
        /// Forwards the adjusted mouse event to subscribers. With none attached, nothing happens.
        /// </summary>
        private void _container_myRollingStrip_MouseDownEvent(object sender, MouseEventArgs e)
        {
            this.FromStripChartControl_MyRollingStrip_MouseDownEvent?.Invoke(sender, e);
        }

        /// <summary>
        /// Plus keys call Zoom_Wider_View and minus keys call Zoom_Narrower_View, both only while
        /// paused. Arrow keys are caught and do nothing.
        /// </summary>
        private void StripChart_LightningChart_PreviewKeyDown(object sender, System.Windows.Forms.PreviewKeyDownEventArgs e)
        {
            switch (e.KeyCode)
            {
                case System.Windows.Forms.Keys.Left:
                case System.Windows.Forms.Keys.Right:
                    {
                        break;
                    }
                case System.Windows.Forms.Keys.Oemplus:
                case System.Windows.Forms.Keys.Add:
                    {
                        if (InPauseMode)
                        {
                            Zoom_Wider_View();
                        }
                        break;
                    }
                case System.Windows.Forms.Keys.OemMinus:
                case System.Windows.Forms.Keys.Subtract:
                    {
                        if (InPauseMode)
                        {
                            Zoom_Narrower_View();
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Only the right button is forwarded. X and Y are offset by the chart's location so they
        /// are in container coordinates; delta and click count are copied unchanged.
        /// </summary>
        private void StripChart_LightningChart_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                MouseEventArgs newEvent = new MouseEventArgs(
                    e.Button,
                    e.Clicks,
                    e.X + this.stripChart_LightningChart.Location.X,
                    e.Y + this.stripChart_LightningChart.Location.Y,
                    e.Delta);
                _container_myRollingStrip_MouseDownEvent(sender, newEvent);
            }
        }



        /// <summary>
        /// Disposes every non-null element, then clears the list. Each pass disposes the first
        /// non-null element and breaks out before enumeration continues, since a List changed
        /// during foreach throws on the next step. The loop ends only when a pass finds no non-null
        /// element, so it relies on Dispose taking the element out of the list.
        /// </summary>
        private void RemoveAndDisposeElements<T>(List<T> elements) where T : IDisposable
        {
            if (elements == null)
                return;

            bool elementFound;
            do
            {
                elementFound = false;
                foreach (T element in elements)
                {
                    IDisposable disposable = element;
                    if (disposable != null)
                    {
                        disposable.Dispose();
                        elementFound = true;
                        break;
                    }
                }
            } while (elementFound);

            // Clear also removes any null entries left behind.
            elements.Clear();
        }

        private void _container_Resize(object sender, EventArgs e)
        {
            // Mono scales the new control to its font inside InitializeComponent, a resize that
            // comes before the chart exists (InizializzaControlloChart creates it).
            if (this.stripChart_LightningChart == null) return;
            UpdateMarginAndLegendPosition();
        }

        /// <summary>
        /// components holds the chart manager. The chart is a child control, so base.Dispose
        /// disposes it along with the other children.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-style setup: font autoscaling, a default size of 595 by 322, and the
        /// SizeChanged hook that keeps the margins in step with resizing.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Margin = new System.Windows.Forms.Padding(2, 2, 2, 2);
            this.Name = "StripChartControlContainer";
            this.Size = new System.Drawing.Size(595, 322);
            this.SizeChanged += new System.EventHandler(this._container_Resize);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// One channel's drawing objects: a LiteLineSeries bound to the shared X axis and to its
        /// left Y axis, plus a right Y axis in single-track mode. The constructor adds each object
        /// to the chart it is given.
        /// </summary>
        private class StripChannel
        {
            readonly int seriesIndex;
            public AxisY rightAxis;
            public AxisY leftAxis;
            readonly string title;
            readonly LiteLineSeries series;
            /// <summary>
            /// Filled from the automatic minimum and maximum flags by CreateGraphicSeries.
            /// Aggiorna_grafici reads them to decide whether an axis may grow.
            /// </summary>
            bool rightAxisVisible;
            bool leftAxisVisible;

            public bool GetRightAxisVisible()
            {
                return this.rightAxisVisible;
            }

            public void SetRightAxisVisible(bool value)
            {
                this.rightAxisVisible = value;
            }

            public bool GetLeftAxisVisible()
            {
                return this.leftAxisVisible;
            }

            public void SetLeftAxisVisible(bool value)
            {
                this.leftAxisVisible = value;
            }

            public LiteLineSeries GetSeries()
            {
                return this.series;
            }

            public string GetTitle()
            {
                return this.title;
            }

            public StripChannel(
                LightningChart parentlightningChart,
                bool multiple_track,
                int myseriescount,
                string myTempTitle,
                string myOXTitle,
                double cust_min,
                double cust_max,
                bool cinsAxisVisible,
                bool cdesAxisVisible,
                System.Drawing.Color _pen)
            {
                this.seriesIndex = myseriescount;
                this.title = myTempTitle;
                this.rightAxisVisible = cinsAxisVisible;
                this.leftAxisVisible = cdesAxisVisible;

                // The right axis exists only in single-track mode. In multi-track mode it stays
                // null, and callers check for that before using it.
                if (!multiple_track)
                {
                    this.rightAxis = new AxisY(parentlightningChart.ViewXY)
                    {
                        Maximum = cust_max,
                        Minimum = cust_min,
                        AutoDivSeparationPercent = 200,
                        PanningEnabled = false,
                        ZoomingEnabled = false,
                        LabelsAngle = 90,
                        LabelTicksGap = 0,
                        Position = 0,
                        AxisColor = _pen,
                    };
                    rightAxis.Title.Visible = false;
                    rightAxis.Units.Visible = false;
                    rightAxis.MiniScale.Offset.SetValues(
                        rightAxis.MiniScale.Offset.X,
                        rightAxis.MiniScale.Offset.Y);

                    // Right axes step 25 pixels outward per series, starting 12 pixels in: index 0
                    // gets -12 and index 2 gets -62.
                    rightAxis.PositionOffset = -this.seriesIndex * 25 - 12;
                    parentlightningChart.ViewXY.YAxes.Add(rightAxis);
                }

                this.leftAxis = new AxisY(parentlightningChart.ViewXY)
                {
                    Maximum = cust_max,
                    Minimum = cust_min,
                    AutoDivSeparationPercent = 200,
                    PanningEnabled = false,
                    ZoomingEnabled = false,
                    LabelsAngle = 90,
                    LabelTicksGap = 0,
                    Position = 100,
                    AxisColor = _pen,
                };

                leftAxis.Title.Visible = false;
                leftAxis.Units.Visible = false;
                leftAxis.MiniScale.Offset.SetValues(
                    this.leftAxis.MiniScale.Offset.X,
                    this.leftAxis.MiniScale.Offset.Y);

                // Single-track left axes step 25 pixels per series, so index 2 gets 75 and each
                // channel has its own slot. In multi-track mode each axis is in its own stacked
                // band and uses the same offset of 25.
                if (multiple_track == false)
                {
                    leftAxis.PositionOffset = (this.seriesIndex + 1) * 25;
                }
                else
                {
                    leftAxis.PositionOffset = 25;
                }
                parentlightningChart.ViewXY.YAxes.Add(leftAxis);

                // The series is plotted against the left axis, so that axis's range sets the drawn
                // scale. Aggiorna_grafici copies range changes to the right axis so the two scales
                // stay aligned.
                this.series = new LiteLineSeries(
                    parentlightningChart.ViewXY,
                    parentlightningChart.ViewXY.XAxes[0],
                    this.leftAxis);
                this.series.Title.Text = this.title;
                this.series.Title.HorizontalAlign = AlignmentHorizontal.Center;
                this.series.Title.Offset.SetValues(0, -15);

                this.series.Color = _pen;
                series.Highlight = Highlight.Color;
                // The title colour follows the series colour, so the legend, which uses series
                // title colours, matches the line.
                series.Title.Color = series.Color;

                this.series.Width = 1;
                parentlightningChart.ViewXY.LiteLineSeries.Add(this.series);
            }
        }
    }
}
