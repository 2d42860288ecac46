// Stand-in for Nevron Chart for .NET (chart model): panels, cartesian chart, axes and line series that keep
// their data; NChartControl (ChartControl.cs) lays them out and draws them simply.
using System;
using System.Collections.Generic;
using System.Drawing;
using Nevron.GraphicsCore;

namespace Nevron.Chart
{
    public enum StandardAxis { PrimaryX, PrimaryY, SecondaryX, SecondaryY, Depth }
    public enum PanelDockMode { None, Left, Top, Right, Bottom, Fill }
    public enum AxisOrientation { Horizontal, Vertical }
    public enum AxisDockZone { FrontLeft, FrontRight, FrontBottom, FrontTop }
    public enum ChartWallType { Back, Left, Floor }
    public enum ChartElement { None, Plot, DataPoint, SurfaceDataPoint }
    public enum LegendMode { Disabled, Automatic, Manual }
    public enum LegendExpandMode { RowsOnly, ColsOnly, RowsFixed, ColsFixed, HorzWrap }
    public enum LegendMarkShape { None, Rectangle, Line }
    public enum MultiLineMode { Series, Overlapped }
    public enum LineSegmentShape { Line, Tape, Tube }
    public enum PredefinedStyleSheet { None }

    public partial class NStyleSheet
    {
        public PredefinedStyleSheet Kind { get; private set; }
        /// <summary>
        /// Only the kind is recorded: this style sheet holds no fill, stroke or text styles, unlike
        /// the real predefined style sheets.
        /// </summary>
        public static NStyleSheet CreatePredefinedStyleSheet(PredefinedStyleSheet kind) { return new NStyleSheet { Kind = kind }; }
    }

    public partial class NDockPanel : NContentPanel
    {
        public PanelDockMode DockMode { get; set; }
        public NMarginsL Margins { get; set; } = new NMarginsL(0, 0, 0, 0);
        public NMarginsL Padding { get; set; } = new NMarginsL(0, 0, 0, 0);
        /// <summary>
        /// DockMargins and PositionChildPanelsInContentBounds are not read by the control's layout,
        /// so docked panels touch each other and children are always placed in the parent's whole
        /// bounds.
        /// </summary>
        public NMarginsL DockMargins { get; set; } = new NMarginsL(0, 0, 0, 0);
        public bool PositionChildPanelsInContentBounds { get; set; }
        public List<NDockPanel> ChildPanels { get; } = new List<NDockPanel>();
        /// <summary>Where the panel lies in the control, set by the control's layout.</summary>
        public RectangleF Bounds { get; internal set; }
        internal WinForm.NChartControl Owner;

        public virtual void RecalcLayout(object context) { Owner?.RecalcLayout(); }
        public void Refresh() { Owner?.Invalidate(); }
    }

    public class NImageMapDockPanel : NDockPanel { }

    public partial class NLabel : NDockPanel
    {
        public string Text { get; set; } = "";
    }

    public class NLegendItemCellData
    {
        public string Text { get; set; } = "";
        public LegendMarkShape MarkShape { get; set; }
        public NColorFillStyle MarkFillStyle { get; set; }
        public NTextStyle TextStyle { get; set; } = new NTextStyle();
    }

    public class NLegendData
    {
        public List<NLegendItemCellData> Items { get; } = new List<NLegendItemCellData>();
        /// <summary>
        /// ExpandMode is kept but not used, because the control lays the items out in one row or
        /// one column according to the legend's dock mode.
        /// </summary>
        public LegendExpandMode ExpandMode { get; set; }
    }

    public class NLegend : NDockPanel
    {
        public NLabel Header { get; } = new NLabel();
        /// <summary>
        /// Mode is stored only, so the legend shows just the entries in Data.Items, whereas the
        /// real automatic mode fills the legend from the chart's series.
        /// </summary>
        public LegendMode Mode { get; set; }
        public NLegendData Data { get; } = new NLegendData();
    }

    public class NDataPoint
    {
        public double X, Y;
        public NDataPoint(double x, double y) { X = x; Y = y; }
    }

    public class NDataLabelStyle { public bool Visible { get; set; } = true; }

    public partial class NSeries
    {
        public List<double> Values { get; } = new List<double>();
        public NDataLabelStyle DataLabelStyle { get; } = new NDataLabelStyle();
        public List<NDataLabelStyle> DataLabelStyles { get; } = new List<NDataLabelStyle>();
        public NStrokeStyle BorderStyle { get; set; } = new NStrokeStyle();
        internal readonly List<int> AxisIds = new List<int> { (int)StandardAxis.PrimaryX, (int)StandardAxis.PrimaryY };

        public void DisplayOnAxis(StandardAxis axis, bool display) { DisplayOnAxis((int)axis, display); }
        public void DisplayOnAxis(int axisId, bool display)
        {
            AxisIds.Remove(axisId);
            if (display) AxisIds.Add(axisId);
        }
    }

    public partial class NXYScatterSeries : NSeries
    {
        public List<double> XValues { get; } = new List<double>();
        public bool UseXValues { get; set; }

        public void AddDataPoint(NDataPoint point) { XValues.Add(point.X); Values.Add(point.Y); }
        public void RemoveDataPointAt(int index) { XValues.RemoveAt(index); Values.RemoveAt(index); }
        public int GetDataPointCount() { return Values.Count; }

        /// <summary>The Y values where the series' line crosses the given X (linear between neighbouring points).</summary>
        public List<double> IntersectWithXValue(double x)
        {
            var found = new List<double>();
            for (int i = 0; i < Values.Count; i++)
            {
                if (XValues[i] == x) { found.Add(Values[i]); continue; }
                if (i + 1 < Values.Count && (XValues[i] - x) * (XValues[i + 1] - x) < 0)
                    found.Add(Values[i] + (Values[i + 1] - Values[i]) * (x - XValues[i]) / (XValues[i + 1] - XValues[i]));
            }
            return found;
        }
    }

    public partial class NLineSeries : NXYScatterSeries
    {
        /// <summary>
        /// Both settings are stored but have no effect on drawing: every line series is painted as
        /// a flat polyline, with no tape or tube shapes.
        /// </summary>
        public MultiLineMode MultiLineMode { get; set; }
        public LineSegmentShape LineSegmentShape { get; set; }
    }

    public partial class NRangeAxisView : NAxisView
    {
        public NRange1DD Range { get; }
        public bool FixedBegin { get; }
        public bool FixedEnd { get; }
        public NRangeAxisView(NRange1DD range, bool fixedBegin, bool fixedEnd) { Range = range; FixedBegin = fixedBegin; FixedEnd = fixedEnd; }
    }

    public class NScaleLabelAngle
    {
        public float Degrees { get; }
        public NScaleLabelAngle(float degrees) { Degrees = degrees; }
    }

    public class NScaleGridStyle
    {
        public readonly HashSet<ChartWallType> Walls = new HashSet<ChartWallType>();
        public void SetShowAtWall(ChartWallType wall, bool show) { if (show) Walls.Add(wall); else Walls.Remove(wall); }
    }

    public class NRulerStyle { public NStrokeStyle BorderStyle { get; set; } = new NStrokeStyle(); }
    public class NTickStyle { public NStrokeStyle LineStyle { get; set; } = new NStrokeStyle(); }

    public class NScaleLabelStyle
    {
        public NTextStyle TextStyle { get; set; } = new NTextStyle();
        public NScaleLabelAngle Angle { get; set; } = new NScaleLabelAngle(0);
        public NLength Offset { get; set; } = new NLength(0);
    }

    public class NScaleTitleStyle : NScaleLabelStyle
    {
        public string Text { get; set; } = "";
        public HorzAlign RulerAlignment { get; set; }
        public NLength RulerOffset { get; set; } = new NLength(0);
    }

    public class NScaleConfigurator { }

    public class NStandardScaleConfigurator : NScaleConfigurator
    {
        public NScaleLabelStyle LabelStyle { get; set; } = new NScaleLabelStyle();
        public NScaleTitleStyle Title { get; set; } = new NScaleTitleStyle();
        public NScaleGridStyle MajorGridStyle { get; set; } = new NScaleGridStyle();
        public NRulerStyle RulerStyle { get; set; } = new NRulerStyle();
        public NTickStyle OuterMajorTickStyle { get; set; } = new NTickStyle();
        public NTickStyle InnerMajorTickStyle { get; set; } = new NTickStyle();
    }

    public class NLinearScaleConfigurator : NStandardScaleConfigurator { }

    public class NDockAxisAnchor
    {
        public AxisDockZone Zone { get; }
        public bool AllowPercent { get; }
        /// <summary>
        /// The layout does not use BeforeSpace and AfterSpace; only BeginPercent and EndPercent
        /// change an axis span, and only for vertical axes.
        /// </summary>
        public NLength BeforeSpace { get; set; } = new NLength(0);
        public NLength AfterSpace { get; set; } = new NLength(0);
        public float BeginPercent { get; set; }
        public float EndPercent { get; set; } = 100;
        public NDockAxisAnchor(AxisDockZone zone, bool allowPercent) { Zone = zone; AllowPercent = allowPercent; }
    }

    public class NAxisConstLine
    {
        public double Value { get; set; }
        public NStrokeStyle StrokeStyle { get; set; } = new NStrokeStyle();
        public NColorFillStyle FillStyle { get; set; }
    }

    public class NAxisConstLineCollection : List<NAxisConstLine>
    {
        // A const line is the axis marker the charts cast it to.
        public NAxisConstLine Add() { var line = new NAxisMarker(); Add(line); return line; }
    }

    public partial class NAxis
    {
        internal NChart Chart;
        public int AxisId { get; internal set; }
        public AxisOrientation Orientation { get; internal set; }
        public bool Visible { get; set; } = true;
        public NAxisView View { get; set; } = new NContentAxisView();
        public NScaleConfigurator ScaleConfigurator { get; set; } = new NLinearScaleConfigurator();
        public NDockAxisAnchor Anchor { get; set; }
        public NAxisConstLineCollection ConstLines { get; } = new NAxisConstLineCollection();

        /// <summary>The shown range: the view's fixed ends, the data of the series on this axis for the others.</summary>
        public NRange1DD ViewRange
        {
            get
            {
                double min = double.MaxValue, max = double.MinValue;
                foreach (NSeries s in Chart.Series)
                {
                    if (!s.AxisIds.Contains(AxisId)) continue;
                    IEnumerable<double> values = s is NGridSurfaceSeries surface ? surface.AxisValues(AxisId) : Orientation == AxisOrientation.Horizontal && s is NXYScatterSeries xy ? xy.XValues : s.Values;
                    foreach (double v in values) { min = Math.Min(min, v); max = Math.Max(max, v); }
                }
                if (min > max) { min = 0; max = 1; }
                if (View is NRangeAxisView rv && rv.FixedBegin) min = rv.Range.Begin;
                if (View is NRangeAxisView rv2 && rv2.FixedEnd) max = rv2.Range.End;
                return new NRange1DD(min, max);
            }
        }

        /// <summary>The pixel span of this axis in the plot: left to right, or bottom to top of its anchor's band.</summary>
        internal void Span(out float from, out float to)
        {
            if (SurfaceSpan(out from, out to)) return;
            RectangleF plot = Chart.PlotBounds;
            if (Orientation == AxisOrientation.Horizontal) { from = plot.Left; to = plot.Right; return; }
            float begin = Anchor?.BeginPercent ?? 0, end = Anchor?.EndPercent ?? 100;
            from = plot.Top + plot.Height * end / 100f;
            to = plot.Top + plot.Height * begin / 100f;
        }

        public float TransformScaleToModel(bool clip, double value)
        {
            NRange1DD r = ViewRange;
            Span(out float from, out float to);
            double f = r.End == r.Begin ? 0.5 : (value - r.Begin) / (r.End - r.Begin);
            if (clip) f = Math.Max(0, Math.Min(1, f));
            return (float)(from + (to - from) * f);
        }

        public NVector3DF TransformScaleToModel(double value)
        {
            float m = TransformScaleToModel(false, value);
            return Orientation == AxisOrientation.Horizontal ? new NVector3DF { X = m } : new NVector3DF { Y = m };
        }

        public double TransformModelToScale(float model, bool clip)
        {
            NRange1DD r = ViewRange;
            Span(out float from, out float to);
            double f = to == from ? 0 : (model - from) / (to - from);
            if (clip) f = Math.Max(0, Math.Min(1, f));
            return r.Begin + (r.End - r.Begin) * f;
        }
    }

    public class NCartesianAxis : NAxis { }

    public class NCartesianAxisCollection : List<NCartesianAxis>
    {
        private readonly NChart chart;
        private int nextId;
        internal NCartesianAxisCollection(NChart chart) { this.chart = chart; }

        internal NCartesianAxis AddAxis(AxisOrientation orientation)
        {
            var axis = new NCartesianAxis { Chart = chart, AxisId = nextId++, Orientation = orientation };
            Add(axis);
            return axis;
        }

        public NCartesianAxis AddCustomAxis(AxisOrientation orientation, AxisDockZone zone)
        {
            var axis = AddAxis(orientation);
            axis.Anchor = new NDockAxisAnchor(zone, false);
            return axis;
        }
    }

    public partial class NChart : NImageMapDockPanel
    {
        /// <summary>
        /// BoundsMode and Enable3D are kept but ignored: the control always fills the chart's dock
        /// area and draws in two dimensions.
        /// </summary>
        public BoundsMode BoundsMode { get; set; }
        public bool Enable3D { get; set; }
        public NSeriesCollection Series { get; } = new NSeriesCollection();
        public NCartesianAxisCollection Axes { get; }
        /// <summary>The plot area: the bounds less padding and margins.</summary>
        public RectangleF PlotBounds { get; internal set; }

        public NChart()
        {
            Axes = new NCartesianAxisCollection(this);
            foreach (StandardAxis a in Enum.GetValues(typeof(StandardAxis)))
                Axes.AddAxis(a == StandardAxis.PrimaryX || a == StandardAxis.SecondaryX ? AxisOrientation.Horizontal : AxisOrientation.Vertical);
        }

        public NAxis Axis(StandardAxis axis) { return Axes.Find(a => a.AxisId == (int)axis); }

        /// <summary>Model coordinates are the control's client pixels here.</summary>
        public bool TransformModelToClient(object context, NVector3DF model, NVector3DF client)
        {
            client.X = model.X; client.Y = model.Y; client.Z = model.Z;
            return PlotBounds.Width > 0;
        }

        public bool TransformClientToModel(object context, NVector3DF client, NVector3DF model)
        {
            model.X = client.X; model.Y = client.Y; model.Z = client.Z;
            return PlotBounds.Width > 0;
        }

        /// <summary>The vertical axis a series is drawn on: the first one it displays on.</summary>
        internal NAxis ValueAxisOf(NSeries series)
        {
            foreach (int id in series.AxisIds)
            {
                NAxis axis = Axes.Find(a => a.AxisId == id);
                if (axis != null && axis.Orientation == AxisOrientation.Vertical) return axis;
            }
            return Axis(StandardAxis.PrimaryY);
        }
    }

    public class NCartesianChart : NChart { }

    public partial class NHitTestResult
    {
        public ChartElement ChartElement { get; internal set; }
        public int DataPointIndex { get; internal set; } = -1;
    }
}
