// Stand-in for LightningChart .NET (see LightningChart.cs): the members 042 ExampleUtils' strip chart calls — light
// line series (kept and drawn like the point-line series), the data cursor the view holds, legend-box and axis
// settings (kept; the stand-in draws no legend box or mini scale).
using System;
using System.Collections.Generic;
using System.Drawing;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.DataCursor;
using LightningChartLib.WinForms.Charting.SeriesXY;

namespace LightningChartLib.WinForms.Charting.SeriesXY
{
    /// <summary>A light line series: points kept, drawn as a line in its colour and width.</summary>
    public class LiteLineSeries : PointLineSeriesBase
    {
        public LiteLineSeries() { }
        public LiteLineSeries(Views.ViewXY.ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }

        public Color Color { get => LineStyle.Color; set => LineStyle.Color = value; }
        public float Width { get => (float)LineStyle.Width; set => LineStyle.Width = value; }

        /// <summary>Appends points given as rows of (X, Y).</summary>
        public void AddPoints(double[,] points, bool invalidateChart)
        {
            SeriesPoint[] added = new SeriesPoint[points.GetLength(0)];
            for (int i = 0; i < added.Length; i++) added[i] = new SeriesPoint(points[i, 0], points[i, 1]);
            AddPoints(added, invalidateChart);
        }
    }
}

namespace LightningChartLib.WinForms.Charting.DataCursor
{
    /// <summary>The view's data cursor: its settings are kept (the stand-in draws no cursor box).</summary>
    public class DataCursorXY
    {
        public bool Visible { get; set; }
        public bool SnapToNearestDataPoint { get; set; }
    }
}

namespace LightningChartLib.WinForms.Charting.Views.ViewXY
{
    public partial class ViewXY
    {
        public List<LiteLineSeries> LiteLineSeries { get; } = new List<LiteLineSeries>();
        public DataCursorXY DataCursor { get; set; }
    }
}

namespace LightningChartLib.WinForms.Charting
{
    public enum LegendBoxPositionXY { TopLeft, TopCenter, TopRight, RightCenter, BottomRight, BottomCenter, BottomLeft, LeftCenter, Manual }
    public enum LegendBoxCategorization { NoCategorization, SeriesType, YAxes, Automatic }
    public enum LegendBoxLayout { Auto, Horizontal, Vertical, VerticalColumnsFill }

    public partial struct PointIntXY
    {
        public void SetValues(int x, int y) { X = x; Y = y; }
    }

    public partial class ChartManager
    {
        public string Name { get; set; }
    }

    /// <summary>An axis' mini scale: its offset is kept.</summary>
    public class MiniScale
    {
        public bool Visible { get; set; }
        public PointIntXY Offset { get; set; }
    }

    public class Shadow
    {
        public bool Visible { get; set; }
    }
}

namespace LightningChartLib.WinForms.Charting.Axes
{
    public partial class AxisTickStyle
    {
        public int LineLength { get; set; } = 5;
    }

    public abstract partial class AxisBase
    {
        public bool CoordToValue(int coord, out double value, bool useDIP, bool fromLeftOrBottom)
        {
            value = CoordToValue((float)coord);
            return true;
        }
    }

    public partial class AxisY : IDisposable
    {
        public int LabelTicksGap { get; set; }

        /// <summary>A disposed axis leaves its view's Y axes.</summary>
        public void Dispose() { View?.YAxes.Remove(this); }
    }
}

namespace LightningChartLib.WinForms.Charting.Views.ViewXY
{
    public partial class LegendBoxXY
    {
        public LegendBoxXY() { }
        public LegendBoxXY(ViewXY view) { }
        public LegendBoxPositionXY Position { get; set; }
        public PointIntXY Offset { get; set; }
        public bool UseSeriesTitlesColors { get; set; }
        public LegendBoxCategorization Categorization { get; set; }
        public LegendBoxLayout Layout { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public Color BorderColor { get; set; }
        public Fill Fill { get; } = new Fill();
        public Shadow Shadow { get; } = new Shadow();
        public Color CheckBoxColor { get; set; }
        public Color HighlightSeriesTitleColor { get; set; }
    }
}
