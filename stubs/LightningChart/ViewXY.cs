// Stand-in for LightningChart .NET's XY view (see LightningChart.cs): the view keeps axes, series, cursors, bands,
// markers and annotations, lays its Y axes out in segments and draws them with GDI+.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting.Annotations;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.EventMarkers;
using LightningChartLib.WinForms.Charting.SeriesXY;

namespace LightningChartLib.WinForms.Charting.Views
{
    public class ViewBase
    {
        public Padding Margins { get; set; } = new Padding(60, 20, 20, 30);
        internal LightningChart Chart;
        public Fill GraphBackground { get; } = new Fill();
        internal void Invalidate() { if (Chart != null && !Chart.IsUpdating) Chart.Invalidate(); }
    }

    public class ZoomPanOptionsBase
    {
        public WheelZooming WheelZooming { get; set; } = WheelZooming.Off;
        public UserInteractiveDeviceButtonAction DevicePrimaryButtonAction { get; set; } = UserInteractiveDeviceButtonAction.Zoom;
        public UserInteractiveDeviceButtonAction DeviceSecondaryButtonAction { get; set; } = UserInteractiveDeviceButtonAction.Pan;
    }

    public class LegendBoxBase
    {
        public bool Visible { get; set; } = true;
    }
}

namespace LightningChartLib.WinForms.Charting.Views.ViewXY
{
    public class ZoomPanOptions : ZoomPanOptionsBase
    {
        public RightToLeftZoomActionXY RightToLeftZoomAction { get; set; } = RightToLeftZoomActionXY.ZoomOut;
        public RectangleZoomMode RectangleZoomMode { get; set; } = RectangleZoomMode.AllDirections;
    }

    public partial class LegendBoxXY : LegendBoxBase { }

    public class AxisLayout
    {
        public bool AutoAdjustMargins { get; set; } = true;
        public XAxisAutoPlacement XAxisAutoPlacement { get; set; } = XAxisAutoPlacement.AllBottom;
        public YAxisAutoPlacement YAxisAutoPlacement { get; set; } = YAxisAutoPlacement.AllLeft;
        public YAxesLayout YAxesLayout { get; set; } = YAxesLayout.Layered;
        public List<YAxisSegment> Segments { get; } = new List<YAxisSegment>();
        public int SegmentsGap { get; set; } = 10;
    }

    public class YAxisSegment
    {
        public double Height { get; set; } = 1;
        public YAxisSegment() { }
        public YAxisSegment(AxisLayout owner) { }
    }

    public class PositionChangedEventArgs : EventArgs
    {
        public double NewValue { get; }
        public LineSeriesCursor Cursor { get; }
        public bool CancelRendering { get; set; }
        public PositionChangedEventArgs(LineSeriesCursor cursor, double newValue) { Cursor = cursor; NewValue = newValue; }
    }

    public class GraphSegmentInfo
    {
        public float[] SegmentTops { get; set; }
        public float[] SegmentBottoms { get; set; }
        public float[] SegmentHeights { get; set; }
    }

    public static class SegmentListExtensions
    {
        /// <summary>Empties the segment list.</summary>
        public static void DisposeAllAndClear(this List<YAxisSegment> segments) { segments.Clear(); }

        /// <summary>Disposes each custom tick and empties the list.</summary>
        public static void DisposeAllAndClear(this List<CustomAxisTick> ticks) { foreach (var t in ticks) t.Dispose(); ticks.Clear(); }
    }

    public class ZoomedXYEventArgs : EventArgs
    {
        public bool CancelRendering { get; set; }
    }


    public class CursorTrackPoint : PointShapeStyleBase<Shape>
    {
        public Color Color { get; set; } = Color.Red;
    }

    /// <summary>A vertical cursor at an X value of the X axis.</summary>
    public class LineSeriesCursor
    {
        private double value;
        internal ViewXY View;

        public delegate void PositionChangedEventHandler(object sender, PositionChangedEventArgs e);
        public event PositionChangedEventHandler PositionChanged;
        public event MouseEventHandler MouseClick;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;

        public LineSeriesCursor() { }
        /// <summary>
        /// The axisX argument is ignored in this stub, so the cursor is always drawn and dragged
        /// against the view's first X axis whatever AssignXAxisIndex holds; in LightningChart the
        /// cursor is bound to the given axis.
        /// </summary>
        public LineSeriesCursor(ViewXY view, AxisX axisX) { View = view; }

        public double ValueAtXAxis
        {
            get => value;
            set
            {
                this.value = value;
                PositionChanged?.Invoke(this, new PositionChangedEventArgs(this, value));
                View?.Invalidate();
            }
        }

        public bool Visible { get; set; } = true;
        public bool AllowUserInteraction { get; set; } = true;
        public bool SnapToPoints { get; set; }
        public object Tag { get; set; }
        public LineStyle LineStyle { get; set; } = new LineStyle(Color.Red, 1);
        public CursorTrackPoint TrackPoint { get; } = new CursorTrackPoint();
        public int AssignXAxisIndex { get; set; }

        internal void RaiseMouse(MouseEventArgs e, int kind)
        {
            if (kind == 0) MouseDown?.Invoke(this, e); else if (kind == 1) MouseUp?.Invoke(this, e); else MouseClick?.Invoke(this, e);
        }
    }

    /// <summary>The XY view.</summary>
    public partial class ViewXY : ViewBase
    {
        public ViewXY() : this(null) { }

        public ViewXY(LightningChart chart)
        {
            Chart = chart;
            XAxes.Add(new AxisX(this));
            YAxes.Add(new AxisY(this));
            LegendBoxes.Add(new LegendBoxXY());
        }

        public event EventHandler<ZoomedXYEventArgs> Zoomed;

        public List<AxisX> XAxes { get; } = new List<AxisX>();
        public List<AxisY> YAxes { get; } = new List<AxisY>();
        public List<PointLineSeries> PointLineSeries { get; } = new List<PointLineSeries>();
        public List<FreeformPointLineSeries> FreeformPointLineSeries { get; } = new List<FreeformPointLineSeries>();
        public List<SampleDataSeries> SampleDataSeries { get; } = new List<SampleDataSeries>();
        public List<AreaSeries> AreaSeries { get; } = new List<AreaSeries>();
        public List<Band> Bands { get; } = new List<Band>();
        public List<ConstantLine> ConstantLines { get; } = new List<ConstantLine>();
        public List<LineSeriesCursor> LineSeriesCursors { get; } = new List<LineSeriesCursor>();
        public List<ChartEventMarker> ChartEventMarkers { get; } = new List<ChartEventMarker>();
        public List<AnnotationXY> Annotations { get; } = new List<AnnotationXY>();
        public List<LegendBoxXY> LegendBoxes { get; } = new List<LegendBoxXY>();
        public AxisLayout AxisLayout { get; } = new AxisLayout();
        public ZoomPanOptions ZoomPanOptions { get; } = new ZoomPanOptions();
        public Padding AutoPadding { get; set; } = new Padding(15);
        public bool DropOldSeriesData { get; set; }
        public bool DropOldEventMarkers { get; set; }

        /// <summary>The Y axes whose SegmentIndex is the given one.</summary>
        public List<AxisY> GetYAxesInSegment(int segmentIndex) => YAxes.Where(a => a.SegmentIndex == segmentIndex).ToList();

        public Rectangle GetMarginsRect() => GraphRectangle;

        /// <summary>Each segment's graph area, top to bottom.</summary>
        public GraphSegmentInfo GetGraphSegmentInfo()
        {
            int n = Math.Max(1, AxisLayout.Segments.Count);
            var info = new GraphSegmentInfo { SegmentTops = new float[n], SegmentBottoms = new float[n], SegmentHeights = new float[n] };
            for (int i = 0; i < n; i++)
            {
                Rectangle r = SegmentRectangle(i);
                info.SegmentTops[i] = r.Top; info.SegmentBottoms[i] = r.Bottom; info.SegmentHeights[i] = r.Height;
            }
            return info;
        }
        /// <summary>
        /// useDIP is ignored in this stub, and both overloads give the same client-pixel rectangle;
        /// in LightningChart the flag chooses between device-independent and physical pixels.
        /// </summary>
        public Rectangle GetMarginsRect(bool useDIP) => GraphRectangle;

        internal Rectangle GraphRectangle
        {
            get
            {
                Size s = Chart?.ClientSize ?? new Size(400, 300);
                return new Rectangle(Margins.Left, Margins.Top, Math.Max(1, s.Width - Margins.Horizontal), Math.Max(1, s.Height - Margins.Vertical));
            }
        }

        private int SegmentCount => Math.Max(1, AxisLayout.YAxesLayout == YAxesLayout.Segmented ? AxisLayout.Segments.Count : 1);

        /// <summary>The graph area of a segment (Segmented layout: stacked top to bottom by their heights).</summary>
        internal Rectangle SegmentRectangle(int segment)
        {
            Rectangle g = GraphRectangle;
            if (AxisLayout.YAxesLayout != YAxesLayout.Segmented || AxisLayout.Segments.Count == 0) return g;
            double total = AxisLayout.Segments.Sum(s => Math.Max(0, s.Height));
            if (total <= 0) total = 1;
            int gaps = AxisLayout.SegmentsGap * (AxisLayout.Segments.Count - 1);
            double avail = Math.Max(1, g.Height - gaps);
            double top = g.Top;
            for (int i = 0; i < AxisLayout.Segments.Count; i++)
            {
                double h = avail * Math.Max(0, AxisLayout.Segments[i].Height) / total;
                if (i == segment) return new Rectangle(g.Left, (int)top, g.Width, Math.Max(1, (int)h));
                top += h + AxisLayout.SegmentsGap;
            }
            return g;
        }

        internal void RaiseZoomed() => Zoomed?.Invoke(this, new ZoomedXYEventArgs());

        /// <summary>The cursor the mouse can take at this point: a visible, interactive one within 4 pixels of it.</summary>
        internal LineSeriesCursor CursorAt(Point p)
        {
            Rectangle r = GraphRectangle;
            if (XAxes.Count == 0 || p.Y < r.Top || p.Y > r.Bottom) return null;
            float distance(LineSeriesCursor c) => Math.Abs(XAxes[0].ValueToCoord(c.ValueAtXAxis) - p.X);
            return LineSeriesCursors.Where(c => c.Visible && c.AllowUserInteraction && distance(c) <= 4).OrderBy(distance).FirstOrDefault();
        }

        /// <summary>Moves a cursor to the X value under the mouse, within the X axis; with SnapToPoints, onto the
        /// nearest point of a visible series.</summary>
        internal void DragCursor(LineSeriesCursor c, int coord)
        {
            AxisX x = XAxes[0];
            double v = Math.Max(Math.Min(x.Minimum, x.Maximum), Math.Min(Math.Max(x.Minimum, x.Maximum), x.CoordToValue(coord)));
            if (c.SnapToPoints)
            {
                double best = double.NaN;
                foreach (PointLineSeriesBase s in PointLineSeries.Cast<PointLineSeriesBase>().Concat(FreeformPointLineSeries).Concat(LiteLineSeries).Where(s => s.Visible))
                    foreach (SeriesPoint pt in s.Points)
                        if (double.IsNaN(best) || Math.Abs(pt.X - v) < Math.Abs(best - v)) best = pt.X;
                if (!double.IsNaN(best)) v = best;
            }
            c.ValueAtXAxis = v;
        }

        internal void Draw(Graphics g, Rectangle client)
        {
            if (Chart != null && !Chart.RaiseBeforeRendering()) return;
            Rectangle r = GraphRectangle;
            using (var b = new SolidBrush(GraphBackground.Color)) g.FillRectangle(b, r);
            AxisX x = XAxes.Count > 0 ? XAxes[0] : null;
            if (x == null) return;
            foreach (Band band in Bands.Where(b => b.Visible))
            {
                float a = x.ValueToCoord(band.ValueBegin), c = x.ValueToCoord(band.ValueEnd);
                using (var b = new SolidBrush(band.Fill.Color)) g.FillRectangle(b, Math.Min(a, c), r.Top, Math.Abs(c - a), r.Height);
            }
            Region clip = g.Clip;
            g.SetClip(r);
            foreach (AreaSeries s in AreaSeries.Where(s => s.Visible))
                DrawLine(g, s.AxisXOf, s.AxisYOf, s.Points.Select(p => new SeriesPoint(p.X, p.Y)), s.LineStyle);
            foreach (PointLineSeriesBase s in PointLineSeries.Cast<PointLineSeriesBase>().Concat(FreeformPointLineSeries).Concat(LiteLineSeries).Where(s => s.Visible))
            {
                var pts = s.Points;
                if (s.LineVisible) DrawLine(g, s.AxisXOf, s.AxisYOf, pts, s.LineStyle);
                if (s.PointsVisible)
                    using (var pen = new Pen(s.PointStyle.BorderColor))
                        foreach (var p in pts)
                            g.DrawRectangle(pen, s.AxisXOf.ValueToCoord(p.X) - (float)s.PointStyle.Width / 2f, s.AxisYOf.ValueToCoord(p.Y) - (float)s.PointStyle.Height / 2f, (float)s.PointStyle.Width, (float)s.PointStyle.Height);
            }
            foreach (ConstantLine c in ConstantLines.Where(c => c.Visible && c.AxisYOf != null))
                using (var pen = new Pen(c.LineStyle.Color, (float)c.LineStyle.Width))
                {
                    float y = c.AxisYOf.ValueToCoord(c.Value);
                    g.DrawLine(pen, r.Left, y, r.Right, y);
                }
            foreach (LineSeriesCursor c in LineSeriesCursors.Where(c => c.Visible))
                using (var pen = new Pen(c.LineStyle.Color, (float)c.LineStyle.Width))
                {
                    float xc = x.ValueToCoord(c.ValueAtXAxis);
                    g.DrawLine(pen, xc, r.Top, xc, r.Bottom);
                }
            foreach (ChartEventMarker m in ChartEventMarkers)
                using (var b = new SolidBrush(Color.Gray))
                {
                    float xc = x.ValueToCoord(m.XValue);
                    g.FillPolygon(b, new[] { new PointF(xc - 4, r.Top), new PointF(xc + 4, r.Top), new PointF(xc, r.Top + 8) });
                    if (!string.IsNullOrEmpty(m.Label.Text)) g.DrawString(m.Label.Text, SystemFonts.DefaultFont, Brushes.Gray, xc + 5, r.Top);
                }
            foreach (AnnotationXY a in Annotations.Where(a => a.Visible && !string.IsNullOrEmpty(a.Text)))
                g.DrawString(a.Text, SystemFonts.DefaultFont, Brushes.Black, x.ValueToCoord(a.TargetAxisValues.X), r.Top + 12);
            g.Clip = clip;
            using (var pen = new Pen(Color.Gray)) g.DrawRectangle(pen, r);
            // Only the first X axis's minimum and maximum are drawn here as labels, with no tick
            // marks or labels between them, unlike LightningChart, which draws each axis's ticks,
            // grid and labels across its range.
            if (x.LabelsVisible && x.Visible)
                using (var b = new SolidBrush(x.LabelsColor))
                {
                    string fmt(double v) => x.ValueType == AxisValueType.DateTime ? x.AxisValueToDateTime(v).ToString("HH:mm:ss") : v.ToString("G5");
                    g.DrawString(fmt(x.Minimum), x.LabelsFont, b, r.Left, r.Bottom + 2);
                    SizeF sz = g.MeasureString(fmt(x.Maximum), x.LabelsFont);
                    g.DrawString(fmt(x.Maximum), x.LabelsFont, b, r.Right - sz.Width, r.Bottom + 2);
                }
            foreach (AxisY y in YAxes.Where(a => a.Visible && a.LabelsVisible))
                using (var b = new SolidBrush(y.AxisColor == Color.Empty ? y.LabelsColor : y.AxisColor))
                {
                    Rectangle s = SegmentRectangle(y.SegmentIndex);
                    g.DrawString(y.Maximum.ToString("G5"), y.LabelsFont, b, 2, s.Top);
                    g.DrawString(y.Minimum.ToString("G5"), y.LabelsFont, b, 2, s.Bottom - y.LabelsFont.Height);
                }
        }

        private static void DrawLine(Graphics g, AxisX x, AxisY y, IEnumerable<SeriesPoint> values, LineStyle style)
        {
            if (x == null || y == null) return;
            PointF[] pts = values.Select(p => new PointF(x.ValueToCoord(p.X), y.ValueToCoord(p.Y)))
                .Where(p => !float.IsNaN(p.X) && !float.IsNaN(p.Y) && !float.IsInfinity(p.X) && !float.IsInfinity(p.Y)).ToArray();
            if (pts.Length < 2) return;
            using (var pen = new Pen(style.Color, (float)Math.Max(1, style.Width)))
            {
                if (style.Pattern == LinePattern.Dash) pen.DashStyle = DashStyle.Dash;
                else if (style.Pattern == LinePattern.Dot || style.Pattern == LinePattern.SmallDot) pen.DashStyle = DashStyle.Dot;
                else if (style.Pattern == LinePattern.DashDot) pen.DashStyle = DashStyle.DashDot;
                g.DrawLines(pen, pts);
            }
        }
    }
}

namespace LightningChartLib.WinForms.Charting.Annotations
{
    public class AnnotationTarget
    {
        public double X { get; set; }
        public double Y { get; set; }
    }

    public class AnnotationTextStyle
    {
        public Color Color { get; set; } = Color.Black;
        public Font Font { get; set; } = SystemFonts.DefaultFont;
    }

    public class AnnotationXY
    {
        public AnnotationStyle Style { get; set; }
        public CoordinateSystem LocationCoordinateSystem { get; set; }
        public bool AllowTargetMove { get; set; } = true;
        public bool BorderVisible { get; set; } = true;
        public Fill Fill { get; } = new Fill();
        public AnnotationTarget LocationRelativeOffset { get; } = new AnnotationTarget();
        public AnnotationXYSizing Sizing { get; set; }
        public AnnotationTextStyle TextStyle { get; } = new AnnotationTextStyle();
        public AnnotationXY() { }
        /// <summary>
        /// The view and axis arguments are ignored in this stub, so the annotation is drawn against
        /// the first X axis and has no Y axis at all; in LightningChart this constructor binds the
        /// annotation to the given view and axes.
        /// </summary>
        public AnnotationXY(Views.ViewXY.ViewXY view, AxisX axisX, AxisY axisY) { }
        public string Text { get; set; } = "";
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public AnnotationTarget TargetAxisValues { get; } = new AnnotationTarget();
        public AnnotationTarget LocationAxisValues { get; } = new AnnotationTarget();
    }
}

namespace LightningChartLib.WinForms.Charting.EventMarkers
{
    public class TextShadow
    {
        public TextShadowStyle Style { get; set; }
        public Color ContrastColor { get; set; } = Color.Black;
    }

    public class EventMarkerTitle : Titles.TitleBase
    {
        public TextShadow Shadow { get; } = new TextShadow();
        public AlignmentHorizontal HorizontalAlign { get; set; }
    }

    public class PositionChangedChartEventMarkerEventArgs : EventArgs
    {
        public ChartEventMarker Marker { get; }
        public double XValue { get; }
        public bool CancelRendering { get; set; }
        public PositionChangedChartEventMarkerEventArgs(ChartEventMarker marker, double x) { Marker = marker; XValue = x; }
    }

    public class EventMarkerSymbol : PointShapeStyleBase<Shape>
    {
        public Bitmap BitmapImage { get; set; }
        public Color BitmapImageTintColor { get; set; }
        public int BitmapAlphaLevel { get; set; } = 255;
    }

    /// <summary>A marker at an X value of the chart.</summary>
    public class ChartEventMarker
    {
        private double x;
        public delegate void PositionChangedEventHandler(object sender, PositionChangedChartEventMarkerEventArgs e);
        public event PositionChangedEventHandler PositionChanged;
        private double valuedX;

        /// <summary>Puts the marker back at the X value it was last given in code.</summary>
        public void ResetLocation() { x = valuedX; Offset = new PointIntXY(0, 0); }
        public event MouseEventHandler MouseClick;

        public double XValue
        {
            get => x;
            set { x = value; valuedX = value; PositionChanged?.Invoke(this, new PositionChangedChartEventMarkerEventArgs(this, value)); }
        }

        public EventMarkerTitle Label { get; } = new EventMarkerTitle();
        public EventMarkerSymbol Symbol { get; } = new EventMarkerSymbol();
        public ChartEventMarkerVerticalPosition VerticalPosition { get; set; } = ChartEventMarkerVerticalPosition.Auto;
        public PointIntXY Offset;
        public Highlight Highlight { get; set; }
        public object Tag { get; set; }
        public bool AllowUserInteraction { get; set; } = true;

        internal void RaiseMouseClick(MouseEventArgs e) => MouseClick?.Invoke(this, e);
    }
}
