// Stand-in for Nevron Chart for .NET, the pieces the calibration editor (034 DalmeTra) adds: the content panel a
// chart's labels and docked panels derive from (it can be hidden), and the predefined projections and light models
// (in the graphics core, as the editor names them) its 2D strip chart sets; a map's grid surface seen obliquely (the
// X axis across, the value axis up, the depth axis shifting both up and right), drawn as shaded quads with the
// watermarks over it, and the surface quad under the mouse as the hit-test result.
namespace Nevron.Chart
{
    public class NContentPanel : NPanel
    {
        public bool Visible { get; set; } = true;
    }

    /// <summary>A chart control's watermarks: its watermark panels, in the order they were added to its panels.</summary>
    public class NWatermarkCollection : System.Collections.Generic.IEnumerable<NWatermark>
    {
        private readonly System.Collections.Generic.List<NDockPanel> panels;
        public NWatermarkCollection(System.Collections.Generic.List<NDockPanel> panels) { this.panels = panels; }
        private System.Collections.Generic.List<NWatermark> Items => System.Linq.Enumerable.ToList(System.Linq.Enumerable.OfType<NWatermark>(panels));
        public int Count => Items.Count;
        [System.Runtime.CompilerServices.IndexerName("At")] public NWatermark this[int index] => Items[index];
        public NWatermark Item(int index) => Items[index];
        public void Add(NWatermark watermark) => panels.Add(watermark);
        public void RemoveAt(int index) => panels.Remove(Items[index]);
        public System.Collections.Generic.IEnumerator<NWatermark> GetEnumerator() => Items.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

namespace Nevron.GraphicsCore
{
    public enum PredefinedProjection { Orthogonal, Perspective, OrthogonalElevated, Front = Orthogonal }
    public enum PredefinedLightModel { None, ShinyTopLeft, FrontTop45 }
}

namespace Nevron.Chart
{
    public partial class NGridSurfaceSeries
    {
        public NGridSurfaceSeries() { DisplayOnAxis(StandardAxis.Depth, true); }

        /// <summary>The X value of grid column i (its index while the X values are not given for every column).</summary>
        internal double X(int i) => XValues.Count == Data.GridSizeX ? XValues[i] : i;
        internal double Z(int j) => ZValues.Count == Data.GridSizeZ ? ZValues[j] : j;

        /// <summary>The values the surface shows along an axis: X along the X axis, Z along the depth, the cells elsewhere.</summary>
        internal System.Collections.Generic.IEnumerable<double> AxisValues(int axisId)
        {
            for (int i = 0; i < Data.GridSizeX; i++)
                for (int j = 0; j < Data.GridSizeZ; j++)
                    if (axisId == (int)StandardAxis.PrimaryX) { if (j == 0) yield return X(i); }
                    else if (axisId == (int)StandardAxis.Depth) { if (i == 0) yield return Z(j); }
                    else yield return Data.GetValue(i, j);
        }
    }

    public partial class NChart
    {
        internal NGridSurfaceSeries Surface => Series.Count > 0 ? Series[0] as NGridSurfaceSeries : null;

        /// <summary>A surface point in the control: the axes' model points, shifted up and right by its depth.</summary>
        internal System.Drawing.PointF Project(double x, double y, double z)
        {
            float depth = Axis(StandardAxis.Depth).TransformScaleToModel(false, z);
            return new System.Drawing.PointF(Axis(StandardAxis.PrimaryX).TransformScaleToModel(false, x) + depth, Axis(StandardAxis.PrimaryY).TransformScaleToModel(false, y) - depth);
        }
    }

    public partial class NAxis
    {
        /// <summary>The pixel span of an axis of a chart holding a surface: the depth takes a third of the plot's smaller side.</summary>
        internal bool SurfaceSpan(out float from, out float to)
        {
            from = to = 0;
            if (Chart.Surface == null) return false;
            System.Drawing.RectangleF plot = Chart.PlotBounds;
            float depth = System.Math.Min(plot.Width, plot.Height) / 3f;
            if (AxisId == (int)StandardAxis.Depth) to = depth;
            else if (Orientation == AxisOrientation.Horizontal) { from = plot.Left; to = plot.Right - depth; }
            else { from = plot.Bottom; to = plot.Top + depth; }
            return true;
        }
    }
}

namespace Nevron.Chart.WinForm
{
    using System.Drawing;
    using System.Drawing.Drawing2D;

    public partial class NChartControl
    {
        private static PointF[] Quad(NChart chart, NGridSurfaceSeries s, int i, int j) => new[] {
            chart.Project(s.X(i), s.Data.GetValue(i, j), s.Z(j)), chart.Project(s.X(i + 1), s.Data.GetValue(i + 1, j), s.Z(j)),
            chart.Project(s.X(i + 1), s.Data.GetValue(i + 1, j + 1), s.Z(j + 1)), chart.Project(s.X(i), s.Data.GetValue(i, j + 1), s.Z(j + 1)) };

        /// <summary>The surface's quads from the back, each shaded by its height, then the control's visible watermarks centred on their locations.</summary>
        private void DrawSurface(Graphics g, NChart chart, NGridSurfaceSeries s)
        {
            double low = double.MaxValue, high = double.MinValue;
            foreach (double v in s.AxisValues((int)StandardAxis.PrimaryY)) { low = System.Math.Min(low, v); high = System.Math.Max(high, v); }
            for (int j = s.Data.GridSizeZ - 2; j >= 0; j--)
                for (int i = 0; i < s.Data.GridSizeX - 1; i++)
                {
                    double mean = (s.Data.GetValue(i, j) + s.Data.GetValue(i + 1, j) + s.Data.GetValue(i + 1, j + 1) + s.Data.GetValue(i, j + 1)) / 4;
                    int f = high > low ? (int)(255 * (mean - low) / (high - low)) : 128;
                    PointF[] quad = Quad(chart, s, i, j);
                    using (var brush = new SolidBrush(Color.FromArgb(f, 80, 255 - f))) g.FillPolygon(brush, quad);
                    g.DrawPolygon(Pens.Black, quad);
                }
            foreach (NWatermark w in Watermarks)
                if (w.Visible && w.FillStyle is Nevron.GraphicsCore.NImageFillStyle image && image.Image != null)
                    g.DrawImage(image.Image, w.Location.X.Value - image.Image.Width / 2f, w.Location.Y.Value - image.Image.Height / 2f);
        }

        /// <summary>The surface quad under a point, the front ones first: its lower X and Z grid index.</summary>
        private NHitTestResult HitSurface(NChart chart, NGridSurfaceSeries s, int x, int y)
        {
            var result = new NHitTestResult();
            if (chart.PlotBounds.Contains(x, y)) result.ChartElement = ChartElement.Plot;
            for (int j = 0; j < s.Data.GridSizeZ - 1; j++)
                for (int i = 0; i < s.Data.GridSizeX - 1; i++)
                    using (var path = new GraphicsPath())
                    {
                        path.AddPolygon(Quad(chart, s, i, j));
                        if (!path.IsVisible(x, y)) continue;
                        result.ChartElement = ChartElement.SurfaceDataPoint;
                        result.SurfaceDataPointX = i;
                        result.SurfaceDataPointZ = j;
                        return result;
                    }
            return result;
        }
    }
}
