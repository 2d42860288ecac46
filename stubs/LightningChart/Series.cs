// Stand-in for LightningChart .NET series (see LightningChart.cs): line, free-form, area series, bands and constant
// lines keep their points and values; the Solve... calls compute from the kept points.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.Titles;
using LightningChartLib.WinForms.Charting.Views.ViewXY;

namespace LightningChartLib.WinForms.Charting.SeriesXY
{
    public abstract class SeriesBaseXY
    {
        internal ViewXY View;
        internal AxisX XAxis;
        internal AxisY YAxis;

        protected SeriesBaseXY() { }

        protected SeriesBaseXY(ViewXY view, AxisX axisX, AxisY axisY) { View = view; XAxis = axisX; YAxis = axisY; }

        public SeriesTitle Title { get; set; } = new SeriesTitle();
        public LineStyle LineStyle { get; set; } = new LineStyle();
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public bool AllowUserInteraction { get; set; } = true;
        public bool MouseInteraction { get; set; } = true;
        public bool ShowInLegendBox { get; set; } = true;
        public Highlight Highlight { get; set; } = Highlight.None;
        public bool Highlighted { get; private set; }

        public int AssignXAxisIndex
        {
            get => View == null ? 0 : View.XAxes.IndexOf(XAxis);
            set { if (View != null && value >= 0 && value < View.XAxes.Count) XAxis = View.XAxes[value]; }
        }

        public int AssignYAxisIndex
        {
            get => View == null ? 0 : View.YAxes.IndexOf(YAxis);
            set { if (View != null && value >= 0 && value < View.YAxes.Count) YAxis = View.YAxes[value]; }
        }

        internal AxisY AxisYOf => YAxis ?? (View != null && View.YAxes.Count > 0 ? View.YAxes[0] : null);
        internal AxisX AxisXOf => XAxis ?? (View != null && View.XAxes.Count > 0 ? View.XAxes[0] : null);

#pragma warning disable 67
        /// <summary>
        /// Nothing in these stubs raises these events, whereas LightningChart raises them as the
        /// mouse moves onto or off the series and as a button is pressed or released on it.
        /// </summary>
        public event System.Windows.Forms.MouseEventHandler MouseOverOn;
        public event System.Windows.Forms.MouseEventHandler MouseOverOff;
        public event System.Windows.Forms.MouseEventHandler MouseDown;
        public event System.Windows.Forms.MouseEventHandler MouseUp;
#pragma warning restore 67

        public void SetHighlight() { Highlighted = true; View?.Invalidate(); }
        public void RemoveHighlight() { Highlighted = false; View?.Invalidate(); }
        public void InvalidateData() { View?.Invalidate(); }
    }

    /// <summary>Points kept as X and Y arrays (X ascending for the Solve calls).</summary>
    public abstract class PointLineSeriesBase : SeriesBaseXY
    {
        protected PointLineSeriesBase() { }
        protected PointLineSeriesBase(ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }

        public PointShapeStyle PointStyle { get; set; } = new PointShapeStyle();
        public bool PointsVisible { get; set; }
        public bool LineVisible { get; set; } = true;
        public int PointCount => Points.Length;
        public SeriesPoint[] Points { get; set; } = new SeriesPoint[0];

        public void Clear() { Points = new SeriesPoint[0]; View?.Invalidate(); }

        public int AddPoints(SeriesPoint[] points, bool invalidateChart)
        {
            Points = Points.Concat(points).ToArray();
            if (invalidateChart) View?.Invalidate();
            return Points.Length;
        }

        public int AddPoints(double[] x, double[] y, bool invalidateChart)
        {
            int n = Math.Min(x.Length, y.Length);
            var add = new SeriesPoint[n];
            for (int i = 0; i < n; i++) add[i] = new SeriesPoint(x[i], y[i]);
            return AddPoints(add, invalidateChart);
        }

        public double[] GetXValues() => Points.Select(p => p.X).ToArray();
        public double[] GetYValues() => Points.Select(p => p.Y).ToArray();

        public void SetXValue(int index, double value) { Points[index].X = value; }
        public void SetYValue(int index, double value) { Points[index].Y = value; }

        public LineSeriesValueSolveResult SolveYValueAtXValue(double xValue) => LineSolver.SolveAt(GetXValues(), GetYValues(), xValue);

        /// <summary>The point nearest to xValue in X (of two times equally near, the earlier); of points at that X, the one nearest to yValue.</summary>
        public bool SolveNearestDataPointByValue(double xValue, double yValue, out double nearestX, out double nearestY, out int pointIndex)
        {
            double[] xs = GetXValues();
            double nx = xs.Length > 0 ? xs.OrderBy(x => Math.Abs(x - xValue)).ThenBy(x => x).First() : 0;
            return LineSolver.Nearest(xs, GetYValues(), (x, y) => x != nx ? double.MaxValue : Math.Abs(y - yValue), out nearestX, out nearestY, out pointIndex);
        }
    }

    public class PointLineSeries : PointLineSeriesBase
    {
        public PointLineSeries() { }
        public PointLineSeries(ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }
    }

    public class FreeformPointLineSeries : PointLineSeriesBase
    {
        public FreeformPointLineSeries() { }
        public FreeformPointLineSeries(ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }
    }

    public class SampleDataSeries : SeriesBaseXY
    {
        public double[] SamplesDouble { get; set; } = new double[0];
        public double FirstSampleTimeStamp { get; set; }
        public double SamplingFrequency { get; set; } = 1;
    }

    public class AreaSeries : SeriesBaseXY
    {
        public AreaSeries() { }
        public AreaSeries(ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }

        public Fill Fill { get; set; } = new Fill { Color = Color.LightBlue, GradientColor = Color.LightBlue };
        public PointShapeStyle PointStyle { get; set; } = new PointShapeStyle();
        public AreaSeriesPoint[] Points { get; set; } = new AreaSeriesPoint[0];
        public double BaseValue { get; set; }

        public void Clear() { Points = new AreaSeriesPoint[0]; View?.Invalidate(); }

        public int AddValues(AreaSeriesPoint[] points)
        {
            Points = Points.Concat(points).ToArray();
            View?.Invalidate();
            return Points.Length;
        }

        public LineSeriesValueSolveResult SolveYValueAtXValue(double xValue) =>
            LineSolver.SolveAt(Points.Select(p => p.X).ToArray(), Points.Select(p => p.Y).ToArray(), xValue);
    }

    public class ValuesChangedEventArgs : EventArgs
    {
        public double NewBeginValue { get; }
        public double NewEndValue { get; }
        public ValuesChangedEventArgs(double begin, double end) { NewBeginValue = begin; NewEndValue = end; }
    }

    /// <summary>A band between two X values.</summary>
    public class Band : UserInteractiveObjectInt
    {
        private double begin, end;
        internal ViewXY View;

        public delegate void ValuesChangedEventHandler(object sender, ValuesChangedEventArgs e);
        public event ValuesChangedEventHandler ValuesChanged;
        public Color BorderColor { get; set; } = Color.Gray;
        public double BorderWidth { get; set; } = 1;
        /// <summary>
        /// This only repaints the view and keeps no highlight state, whereas LightningChart's band
        /// shows itself highlighted.
        /// </summary>
        public void SetHighlight() { View?.Invalidate(); }
        public event System.Windows.Forms.MouseEventHandler MouseClick;

        public Band() { }
        /// <summary>
        /// axisX and axisY are ignored, so AssignXAxisIndex stays 0 and AssignYAxisIndex stays -1
        /// whatever axes are passed. LightningChart binds the band to the given axes.
        /// </summary>
        public Band(ViewXY view, AxisX axisX, AxisY axisY) { View = view; }

        public double ValueBegin { get => begin; set { begin = value; Changed(); } }
        public double ValueEnd { get => end; set { end = value; Changed(); } }
        public bool Visible { get; set; } = true;
        
        public Fill Fill { get; set; } = new Fill { Color = Color.FromArgb(60, Color.Gray), GradientColor = Color.FromArgb(60, Color.Gray) };
        public LineStyle BorderLineStyle { get; set; } = new LineStyle();
        public bool AllowUserInteraction { get; set; } = true;
        public SeriesTitle Title { get; set; } = new SeriesTitle();
        public AxisBinding Binding { get; set; } = AxisBinding.XAxis;
        public int AssignXAxisIndex { get; set; }
        public int AssignYAxisIndex { get; set; } = -1;

        public void SetValues(double valueBegin, double valueEnd) { begin = valueBegin; end = valueEnd; Changed(); }

        private void Changed()
        {
            ValuesChanged?.Invoke(this, new ValuesChangedEventArgs(begin, end));
            View?.Invalidate();
        }

        internal void RaiseMouseClick(System.Windows.Forms.MouseEventArgs e) => MouseClick?.Invoke(this, e);
    }

    public enum AxisBinding { XAxis, YAxis }

    /// <summary>A horizontal line at a Y value.</summary>
    public class ConstantLine : SeriesBaseXY
    {
        public ConstantLine() { }
        public ConstantLine(ViewXY view, AxisX axisX, AxisY axisY) : base(view, axisX, axisY) { }
        public double Value { get; set; }
        public bool IncludeInAutoFit { get; set; } = true;
    }

    /// <summary>Value solving over X ascending points.</summary>
    internal static class LineSolver
    {
        internal static LineSeriesValueSolveResult SolveAt(double[] x, double[] y, double xValue)
        {
            var r = new LineSeriesValueSolveResult();
            int n = Math.Min(x.Length, y.Length);
            if (n == 0 || xValue < x[0] || xValue > x[n - 1]) return r;
            int i = Array.BinarySearch(x, 0, n, xValue);
            if (i >= 0)
            {
                // every point at exactly that X
                int a = i, b = i;
                while (a > 0 && x[a - 1] == xValue) a--;
                while (b < n - 1 && x[b + 1] == xValue) b++;
                r.YMin = double.MaxValue; r.YMax = double.MinValue;
                for (int k = a; k <= b; k++) { r.YMin = Math.Min(r.YMin, y[k]); r.YMax = Math.Max(r.YMax, y[k]); }
                r.NearestDataPointIndex = a;
                r.NearestX = x[a];
            }
            else
            {
                int hi = ~i, lo = hi - 1;
                double t = (xValue - x[lo]) / (x[hi] - x[lo]);
                r.YMin = r.YMax = y[lo] + t * (y[hi] - y[lo]);
                r.NearestDataPointIndex = (xValue - x[lo] <= x[hi] - xValue) ? lo : hi;
                r.NearestX = x[r.NearestDataPointIndex];
            }
            r.SolveStatus = LineSeriesSolveStatus.OK;
            return r;
        }

        internal static bool Nearest(double[] x, double[] y, Func<double, double, double> distance, out double nearestX, out double yValue, out int index)
        {
            nearestX = 0; yValue = 0; index = -1;
            double best = double.MaxValue;
            for (int k = 0; k < x.Length; k++)
            {
                double d = distance(x[k], y[k]);
                if (d < best) { best = d; index = k; }
            }
            if (index < 0) return false;
            nearestX = x[index]; yValue = y[index];
            return true;
        }
    }
}
