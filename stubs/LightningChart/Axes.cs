// Stand-in for LightningChart .NET axes (see LightningChart.cs): an axis keeps its range and maps values to the
// pixel coordinates of its view's graph area.
using System;
using System.Collections.Generic;
using System.Drawing;
using LightningChartLib.WinForms.Charting.Titles;
using LightningChartLib.WinForms.Charting.Views.ViewXY;

namespace LightningChartLib.WinForms.Charting.Axes
{
    public class RangeChangedEventArgs : EventArgs
    {
        public double NewMin { get; }
        public double NewMax { get; }
        public AxisBase Axis { get; }
        public bool CancelRendering { get; set; }
        public RangeChangedEventArgs(AxisBase axis, double newMin, double newMax) { Axis = axis; NewMin = newMin; NewMax = newMax; }
    }

    public partial class AxisTickStyle
    {
        public bool Visible { get; set; } = true;
        public Color Color { get; set; } = Color.Gray;
    }

    /// <summary>A tick of its own text at a value of an axis.</summary>
    public class CustomAxisTick : IDisposable
    {
        public CustomAxisTick(AxisBase owner, double axisValue, string labelText) { AxisValue = axisValue; LabelText = labelText; }
        public double AxisValue { get; set; }
        public string LabelText { get; set; }
        public void Dispose() { }
    }

    public class AxisGrid
    {
        public bool Visible { get; set; } = true;
        public Color Color { get; set; } = Color.FromArgb(60, Color.Gray);
        public LinePattern Pattern { get; set; } = LinePattern.Dot;
    }

    public class AxisUnits
    {
        public string Text { get; set; } = "";
        public bool Visible { get; set; }
        public Color Color { get; set; } = Color.Black;
    }

    public abstract partial class AxisBase
    {
        private double minimum;
        private double maximum = 10;

        public event RangeChangedEventHandler RangeChanged;

        internal ViewXY View { get; set; }

        protected AxisBase(ViewXY view) { View = view; }

        public double Minimum { get => minimum; set { if (minimum != value) { minimum = value; OnRangeChanged(); } } }
        public double Maximum { get => maximum; set { if (maximum != value) { maximum = value; OnRangeChanged(); } } }
        public AxisValueType ValueType { get; set; } = AxisValueType.Number;
        public bool Visible { get; set; } = true;
        public bool LabelsVisible { get; set; } = true;
        public Color LabelsColor { get; set; } = Color.Black;
        public Font LabelsFont { get; set; } = SystemFonts.DefaultFont;
        public Color AxisColor { get; set; } = Color.Gray;
        public float AxisThickness { get; set; } = 1;
        public bool AutoFormatLabels { get; set; } = true;
        public string LabelsNumberFormat { get; set; } = "";
        public string LabelsTimeFormat { get; set; } = "";
        public AxisUnits Units { get; } = new AxisUnits();
        public AxisGrid MajorGrid { get; } = new AxisGrid();
        public AxisGrid MinorGrid { get; } = new AxisGrid { Visible = false };
        public bool AllowScaling { get; set; } = true;
        public bool AllowScrolling { get; set; } = true;
        public bool MouseInteraction { get; set; } = true;
        public bool KeepDivCountOnRangeChange { get; set; }
        public double MajorDiv { get; set; }
        public int MajorDivCount { get; set; } = 10;
        public bool AutoDivSpacing { get; set; } = true;
        public object Tag { get; set; }
        public DateTime DateOriginYear { get; set; } = new DateTime(1, 1, 1);
        public bool AllowUserInteraction { get; set; } = true;
        public bool CustomTicksEnabled { get; set; }
        public List<CustomAxisTick> CustomTicks { get; } = new List<CustomAxisTick>();
        public double LabelsAngle { get; set; }
        public AxisTickStyle MajorDivTickStyle { get; } = new AxisTickStyle();
        public AxisTickStyle MinorDivTickStyle { get; } = new AxisTickStyle();
        public bool ZoomingEnabled { get; set; } = true;
        public bool PanningEnabled { get; set; } = true;
        public int AutoDivSeparationPercent { get; set; } = 100;

        public delegate void RangeChangedEventHandler(object sender, RangeChangedEventArgs e);

        public void InvalidateCustomTicks() { View?.Invalidate(); }

        /// <summary>Sets both ends; raises RangeChanged once. Returns whether the range changed.</summary>
        public bool SetRange(double min, double max)
        {
            if (min == minimum && max == maximum) return false;
            minimum = min; maximum = max;
            OnRangeChanged();
            return true;
        }

        protected void OnRangeChanged()
        {
            RangeChanged?.Invoke(this, new RangeChangedEventArgs(this, minimum, maximum));
            View?.Invalidate();
        }

        /// <summary>Pixel span of the axis in its view: (start, length), the start being the coordinate of Minimum.</summary>
        internal abstract void Span(out float start, out float length);

        public float ValueToCoord(double value)
        {
            Span(out float start, out float length);
            double range = maximum - minimum;
            if (range == 0) return start;
            return (float)(start + (value - minimum) / range * length);
        }

        /// <summary>
        /// useDIP is ignored here, so the result is always in the view's pixels; LightningChart
        /// instead gives device-independent pixels when useDIP is true.
        /// </summary>
        public float ValueToCoord(double value, bool useDIP) => ValueToCoord(value);

        public double CoordToValue(int coord) => CoordToValue((float)coord);

        public double CoordToValue(float coord)
        {
            Span(out float start, out float length);
            if (length == 0) return minimum;
            return minimum + (coord - start) / length * (maximum - minimum);
        }

        /// <summary>
        /// As in ValueToCoord, useDIP is ignored. The call always returns true, even for a
        /// coordinate beyond the graph area, where the linear mapping just runs past Minimum or
        /// Maximum.
        /// </summary>
        public bool CoordToValue(float coord, out double value, bool useDIP)
        {
            value = CoordToValue((float)coord);
            return true;
        }

        /// <summary>Days since DateOriginYear, in seconds as the axis keeps time.</summary>
        public double DateTimeToAxisValue(DateTime dateTime) => (dateTime - DateOriginYear).TotalSeconds;

        public DateTime AxisValueToDateTime(double value) => DateOriginYear.AddSeconds(value);

        /// <summary>
        /// This body is empty: the range is left as it is and changed is always false.
        /// LightningChart instead fits the axis range to its series' data, with the given margin,
        /// and can raise RangeChanged.
        /// </summary>
        public void Fit(double marginPercent, out bool changed, bool throwChangedEvent, bool fitToSegmentAlignment)
        {
            changed = false;
        }
    }

    public class AxisX : AxisBase
    {
        public AxisX() : base(null) { }
        public AxisX(ViewXY view) : base(view) { }

        public AxisXTitle Title { get; } = new AxisXTitle();
        public XAxisScrollMode ScrollMode { get; set; } = XAxisScrollMode.None;
        public double ScrollPosition { get; set; }
        public double SweepPageFlipWidth { get; set; }

        internal override void Span(out float start, out float length)
        {
            Rectangle r = View?.GraphRectangle ?? Rectangle.Empty;
            start = r.Left; length = r.Width;
        }

        /// <summary>Value at each pixel X coordinate.</summary>
        public float[] ValuesToCoords(double[] values, bool useDIP)
        {
            var coords = new float[values.Length];
            for (int i = 0; i < values.Length; i++) coords[i] = ValueToCoord(values[i]);
            return coords;
        }

        /// <summary>
        /// useDIP is ignored here too, and true is always returned; every coordinate maps as a
        /// pixel of the graph area.
        /// </summary>
        public bool CoordsToValues(int[] coords, out double[] values, bool useDIP)
        {
            values = new double[coords.Length];
            for (int i = 0; i < coords.Length; i++) values[i] = CoordToValue((float)coords[i]);
            return true;
        }
    }

    public partial class AxisY : AxisBase
    {
        public AxisY() : base(null) { }
        public AxisY(ViewXY view) : base(view) { }

        public AxisYTitle Title { get; } = new AxisYTitle();
        public int SegmentIndex { get; set; }
        public float Position { get; set; }
        public int PositionOffset { get; set; }
        public AlignmentHorizontal Alignment { get; set; }
        public MiniScale MiniScale { get; } = new MiniScale();

        /// <summary>Y grows upwards: Minimum sits at the bottom of the axis's segment.</summary>
        internal override void Span(out float start, out float length)
        {
            Rectangle r = View?.SegmentRectangle(SegmentIndex) ?? Rectangle.Empty;
            start = r.Bottom; length = -r.Height;
        }
    }
}
