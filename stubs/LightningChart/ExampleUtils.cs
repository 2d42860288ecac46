// LightningChart stand-in (see LightningChart.csproj): the members 042's strip chart and its light style use
// (light line series, data cursor, legend box layout, axis mini scale and tick lengths).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;

namespace LightningChartLib.WinForms.Charting.SeriesXY
{
    /// <summary>A line series whose points come as rows of (x, y); kept and drawn as the other line series.</summary>
    public class LiteLineSeries : PointLineSeriesBase
    {
        public LiteLineSeries(Views.ViewXY.ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }

        public Color Color { get => LineStyle.Color; set => LineStyle.Color = value; }
        public double Width { get => LineStyle.Width; set => LineStyle.Width = value; }

        public int AddPoints(double[,] points, bool invalidateChart)
        {
            var add = new SeriesPoint[points.GetLength(0)];
            for (int i = 0; i < add.Length; i++) add[i] = new SeriesPoint(points[i, 0], points[i, 1]);
            return AddPoints(add, invalidateChart);
        }
    }
}

namespace LightningChartLib.WinForms.Charting
{
    public enum LegendBoxPositionXY { TopLeft, BottomLeft, LeftCenter, RightCenter }
    public enum LegendBoxLayout { Vertical, Horizontal }
    public enum LegendBoxCategorization { NoCategorization, Automatic }

    public partial class ChartManager { public string Name { get; set; } }

    public partial struct PointIntXY
    {
        public void SetValues(int x, int y) { X = x; Y = y; }
    }

    public class Shadow { public bool Visible { get; set; } = true; }
}

namespace LightningChartLib.WinForms.Charting.Axes
{
    public partial class AxisTickStyle { public int LineLength { get; set; } = 5; }

    public class MiniScale { public bool Visible { get; set; } public PointIntXY Offset { get; set; } }

    public partial class AxisBase
    {
        public bool CoordToValue(int coord, out double value, bool useDIP, bool throwIfOutside)
        {
            value = CoordToValue(coord);
            return true;
        }
    }

    public partial class AxisY : IDisposable
    {
        public int LabelTicksGap { get; set; }
        public MiniScale MiniScale { get; } = new MiniScale();
        /// <summary>A disposed axis leaves its view.</summary>
        public void Dispose() { View?.YAxes.Remove(this); }
    }
}

namespace LightningChartLib.WinForms.Charting.Views.ViewXY
{
    /// <summary>The legend box: its place and look kept; its size follows the titles of the view's series.</summary>
    public partial class LegendBoxXY
    {
        private readonly ViewXY view;
        public LegendBoxXY() { }
        public LegendBoxXY(ViewXY view) { this.view = view; }

        public LegendBoxPositionXY Position { get; set; }
        public PointIntXY Offset { get; set; }
        public bool UseSeriesTitlesColors { get; set; }
        public LegendBoxCategorization Categorization { get; set; }
        public LegendBoxLayout Layout { get; set; }
        public Color BorderColor { get; set; }
        public Fill Fill { get; } = new Fill();
        public Shadow Shadow { get; } = new Shadow();
        public Color CheckBoxColor { get; set; }
        public Color HighlightSeriesTitleColor { get; set; }

        private string[] Titles => view == null ? new string[0] : view.LiteLineSeries.Cast<SeriesBaseXY>().Concat(view.PointLineSeries).Where(t => t.ShowInLegendBox).Select(t => t.Title.Text ?? "").ToArray();
        private const int Line = 16, CharWidth = 7, Box = 24;

        public int Height => Layout == LegendBoxLayout.Vertical ? Titles.Length * Line + 8 : Line + 8;
        public int Width => Layout == LegendBoxLayout.Vertical ? Titles.Select(t => t.Length * CharWidth + Box).DefaultIfEmpty(Box).Max() : Titles.Sum(t => t.Length * CharWidth + Box) + 8;
    }

    /// <summary>The view's data cursor: kept, not drawn.</summary>
    public class DataCursorXY
    {
        public bool Visible { get; set; }
        public bool SnapToNearestDataPoint { get; set; }
    }

    public partial class ViewXY
    {
        public List<LiteLineSeries> LiteLineSeries { get; } = new List<LiteLineSeries>();
        public DataCursorXY DataCursor { get; set; }
    }
}
