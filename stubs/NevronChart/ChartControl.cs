// Stand-in for Nevron Chart for .NET (WinForms control): a plain control that lays out its panels by their
// dock mode and draws each chart's series as lines, its visible axes, constant lines and legends.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Nevron.GraphicsCore;

namespace Nevron.Chart.WinForm
{
    public class NView { public object Context { get; } = new object(); }

    public partial class NChartControl : Control
    {
        public List<NDockPanel> Panels { get; } = new List<NDockPanel>();
        public Keys[] InputKeys { get; set; } = new Keys[0];
        public NView View { get; } = new NView();

        // A new control holds one cartesian chart, as the real control does.
        public NChartControl() { DoubleBuffered = true; BackColor = Color.White; Panels.Add(new NCartesianChart()); }

        /// <summary>Every chart among the panels and their children, in panel order.</summary>
        public List<NChart> Charts
        {
            get
            {
                var charts = new List<NChart>();
                foreach (NDockPanel p in AllPanels()) if (p is NChart c) charts.Add(c);
                return charts;
            }
        }

        private IEnumerable<NDockPanel> AllPanels()
        {
            var pending = new Queue<NDockPanel>(Panels);
            while (pending.Count > 0)
            {
                NDockPanel p = pending.Dequeue();
                yield return p;
                foreach (NDockPanel c in p.ChildPanels) pending.Enqueue(c);
            }
        }

        protected override bool IsInputKey(Keys keyData) { return Array.IndexOf(InputKeys, keyData) >= 0 || base.IsInputKey(keyData); }

        public void RecalcLayout()
        {
            using (Graphics g = CreateGraphics()) Arrange(g, Panels, ClientRectangle);
        }

        private void Arrange(Graphics g, List<NDockPanel> panels, RectangleF area)
        {
            RectangleF rest = area;
            foreach (NDockPanel p in panels)
            {
                p.Owner = this;
                SizeF size = p is NLegend legend ? Measure(g, legend) : SizeF.Empty;
                switch (p.DockMode)
                {
                    case PanelDockMode.Top: p.Bounds = new RectangleF(rest.Left, rest.Top, rest.Width, size.Height); break;
                    case PanelDockMode.Bottom: p.Bounds = new RectangleF(rest.Left, rest.Bottom - size.Height, rest.Width, size.Height); break;
                    case PanelDockMode.Left: p.Bounds = new RectangleF(rest.Left, rest.Top, size.Width, rest.Height); break;
                    case PanelDockMode.Right: p.Bounds = new RectangleF(rest.Right - size.Width, rest.Top, size.Width, rest.Height); break;
                    case PanelDockMode.Fill: p.Bounds = rest; break;
                    default: p.Bounds = new RectangleF(rest.Location, size); break;
                }
                if (p is NChart chart)
                {
                    RectangleF b = p.Bounds;
                    // The plot is inset by fixed 30, 5, 30 and 15 pixels (left, top, right,
                    // bottom) on top of padding and margins. The real control instead sizes the
                    // plot from its measured axis labels and titles.
                    float l = p.Padding.Left.ToPixels(b.Width) + p.Margins.Left.ToPixels(b.Width) + 30;
                    float t = p.Padding.Top.ToPixels(b.Height) + p.Margins.Top.ToPixels(b.Height) + 5;
                    float r = p.Padding.Right.ToPixels(b.Width) + p.Margins.Right.ToPixels(b.Width) + 30;
                    float bo = p.Padding.Bottom.ToPixels(b.Height) + p.Margins.Bottom.ToPixels(b.Height) + 15;
                    chart.PlotBounds = new RectangleF(b.Left + l, b.Top + t, Math.Max(1, b.Width - l - r), Math.Max(1, b.Height - t - bo));
                }
                Arrange(g, p.ChildPanels, p.Bounds);
            }
        }

        private SizeF Measure(Graphics g, NLegend legend)
        {
            float width = 0, height = 0, row = 0;
            foreach (NLegendItemCellData item in legend.Data.Items)
                using (Font f = item.TextStyle.ToFont())
                {
                    SizeF s = g.MeasureString(item.Text, f);
                    width = Math.Max(width, s.Width + 16);
                    row += s.Width + 20;
                    height = Math.Max(height, s.Height);
                }
            if (legend.DockMode == PanelDockMode.Top || legend.DockMode == PanelDockMode.Bottom) return new SizeF(row, height + 4);
            return new SizeF(width, (height + 2) * legend.Data.Items.Count);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Arrange(e.Graphics, Panels, ClientRectangle);
            foreach (NDockPanel p in AllPanels())
            {
                // Only charts and legends are painted here, so an NLabel, including a legend
                // header, shows no text.
                if (!p.Visible) continue;
                if (p is NChart chart) Draw(e.Graphics, chart);
                else if (p is NLegend legend) Draw(e.Graphics, legend);
            }
        }

        private void Draw(Graphics g, NChart chart)
        {
            RectangleF plot = chart.PlotBounds;
            g.DrawRectangle(Pens.Gray, plot.X, plot.Y, plot.Width, plot.Height);
            NAxis x = chart.Axis(StandardAxis.PrimaryX);
            NRange1DD xr = x.ViewRange;
            g.DrawString(xr.Begin.ToString("0.##"), Font, Brushes.Black, plot.Left, plot.Bottom);
            g.DrawString(xr.End.ToString("0.##"), Font, Brushes.Black, plot.Right - 30, plot.Bottom);
            foreach (NAxis axis in chart.Axes)
            {
                // Standard axes, including PrimaryY, get no ruler here. Only custom vertical axes
                // (ids after Depth) are drawn, and only with their end values: no ticks, grid
                // lines or titles are painted, although the scale configurators hold styles for
                // them.
                if (axis.Orientation != AxisOrientation.Vertical || !axis.Visible || axis.AxisId <= (int)StandardAxis.Depth) continue;
                var config = axis.ScaleConfigurator as NStandardScaleConfigurator;
                Color color = config != null ? config.RulerStyle.BorderStyle.Color : Color.Black;
                bool right = axis.Anchor != null && axis.Anchor.Zone == AxisDockZone.FrontRight;
                float at = right ? plot.Right : plot.Left;
                axis.Span(out float from, out float to);
                NRange1DD r = axis.ViewRange;
                using (var pen = new Pen(color, 2)) g.DrawLine(pen, at, from, at, to);
                using (var brush = new SolidBrush(color))
                {
                    g.DrawString(r.Begin.ToString("0.##"), Font, brush, right ? at + 2 : plot.Left - 30, from - Font.Height);
                    g.DrawString(r.End.ToString("0.##"), Font, brush, right ? at + 2 : plot.Left - 30, to);
                }
            }
            g.SetClip(plot);
            // Data labels are never drawn, whatever DataLabelStyle.Visible is set to.
            foreach (NSeries s in chart.Series)
            {
                if (!(s is NXYScatterSeries xy) || xy.Values.Count < 2) continue;
                NAxis y = chart.ValueAxisOf(s);
                var points = new PointF[xy.Values.Count];
                for (int i = 0; i < points.Length; i++)
                    points[i] = new PointF(x.TransformScaleToModel(false, xy.XValues[i]), y.TransformScaleToModel(false, xy.Values[i]));
                using (var pen = new Pen(s.BorderStyle.Color, Math.Max(1, s.BorderStyle.Width.Value))) g.DrawLines(pen, points);
            }
            if (chart.Surface != null) DrawSurface(g, chart, chart.Surface);
            foreach (NAxisConstLine line in x.ConstLines)
            {
                float at = x.TransformScaleToModel(false, line.Value);
                using (var pen = new Pen(line.StrokeStyle.Color, line.StrokeStyle.Width.Value)) g.DrawLine(pen, at, plot.Top, at, plot.Bottom);
            }
            g.ResetClip();
        }

        private void Draw(Graphics g, NLegend legend)
        {
            PointF at = legend.Bounds.Location;
            bool row = legend.DockMode == PanelDockMode.Top || legend.DockMode == PanelDockMode.Bottom;
            foreach (NLegendItemCellData item in legend.Data.Items)
                using (Font f = item.TextStyle.ToFont())
                using (var mark = new SolidBrush(item.MarkFillStyle != null ? item.MarkFillStyle.Color : Color.Black))
                {
                    SizeF s = g.MeasureString(item.Text, f);
                    g.FillRectangle(mark, at.X + 2, at.Y + s.Height / 4, 10, s.Height / 2);
                    g.DrawString(item.Text, f, Brushes.Black, at.X + 14, at.Y);
                    if (row) at.X += s.Width + 20; else at.Y += s.Height + 2;
                }
        }

        /// <summary>A data point of the first chart's first series within 5 pixels, else the plot (no data point: -1) or nothing.</summary>
        public NHitTestResult HitTest(int x, int y)
        {
            var result = new NHitTestResult();
            List<NChart> charts = Charts;
            if (charts.Count == 0) return result;
            NChart chart = charts[0];
            if (chart.Surface != null) return HitSurface(chart, chart.Surface, x, y);
            if (chart.PlotBounds.Contains(x, y)) result.ChartElement = ChartElement.Plot;
            if (chart.Series.Count > 0 && chart.Series[0] is NXYScatterSeries xy)
            {
                NAxis xAxis = chart.Axis(StandardAxis.PrimaryX), yAxis = chart.ValueAxisOf(xy);
                for (int i = 0; i < xy.Values.Count; i++)
                {
                    float px = xAxis.TransformScaleToModel(false, xy.XValues[i]), py = yAxis.TransformScaleToModel(false, xy.Values[i]);
                    if (Math.Abs(px - x) <= 5 && Math.Abs(py - y) <= 5) { result.ChartElement = ChartElement.DataPoint; result.DataPointIndex = i; result.Object = new NDataPointNode(xy); break; }
                }
            }
            return result;
        }
    }
}
