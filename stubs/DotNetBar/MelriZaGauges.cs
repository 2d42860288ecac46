// Stand-in for DevComponents Instrumentation (the gauges of the displays program, 027 MelriZa): a GaugeControl
// keeps its circular and linear scales, their pointers, sections and ranges and its text items, and draws them
// plainly (an arc or a bar with the pointers at their values, the texts at their relative places). A pointer
// that allows user change follows a mouse drag and raises PointerChanging/PointerChanged.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.Instrumentation
{
    /// <summary>
    /// Keeps a gauge's circular and linear scales and its text items in collections whose OnAdd
    /// hooks link each scale and its pointers back to the GaugeControl, so value changes repaint
    /// it. Setting Value in code raises only PointerChanged. A left-button drag runs HitPointer,
    /// which maps the mouse onto the scale fraction of the first visible, user-changeable pointer.
    /// The value is then rounded to SnapInterval and passes through PointerChanging, which may
    /// cancel or replace it. OnPaint draws only outlines, sections, ranges, pointers, limit labels
    /// and texts. Frame, tick marks, gradients and marker styles are stored but never drawn.
    /// </summary>
    public enum GaugeMarkerStyle { None, Rectangle, Circle, Diamond, Star5, Star7, Trapezoid, Triangle, Wedge }
    public enum PointerStyle { Marker, Needle, Bar, Thermometer }
    public enum GradientFillType { Auto, None, Angle, StartToEnd, Vertical, Horizontal, Center, HorizontalCenter, VerticalCenter }
    public enum GaugeFrameStyle { None, Circular, Rectangular, RoundedRectangular }
    public enum DisplayPlacement { Near, Center, Far }
    public enum NeedlePointerCapStyle { None, Style1 }

    /// <summary>A fill: two colours, a gradient and a border.</summary>
    public class GradientFillColor
    {
        public GradientFillColor() { }
        public GradientFillColor(Color color1) { Color1 = color1; }
        public GradientFillColor(Color color1, Color color2) { Color1 = color1; Color2 = color2; }
        public Color BorderColor { get; set; }
        public int BorderWidth { get; set; }
        public Color Color1 { get; set; }
        public Color Color2 { get; set; }
        public int GradientAngle { get; set; }
        public GradientFillType GradientFillType { get; set; }
        internal Color Main => Color1.IsEmpty ? (Color2.IsEmpty ? Color.Gray : Color2) : Color1;
    }

    /// <summary>A named part of a gauge.</summary>
    public class GaugeItem
    {
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
        public string Tooltip { get; set; }
        internal GaugeControl Gauge;
        protected void Changed() { Gauge?.Invalidate(); }
    }

    /// <summary>A list of gauge items found also by name.</summary>
    public class GaugeItemCollection<T> : List<T> where T : GaugeItem
    {
        internal Action<T> OnAdd;
        public T this[string name] => Find(i => i.Name == name);
        public new void Add(T item) { base.Add(item); OnAdd?.Invoke(item); }
        public new void AddRange(IEnumerable<T> items) { foreach (T i in items) Add(i); }
    }

    public class GaugeFrame
    {
        public GradientFillColor BackColor { get; set; } = new GradientFillColor();
        public GradientFillColor FrameColor { get; set; } = new GradientFillColor();
        public bool ClipOuterFrame { get; set; }
        public float InnerBevel { get; set; }
        public float OuterBevel { get; set; }
        public float RoundRectangleArc { get; set; }
        public GaugeFrameStyle Style { get; set; }
    }

    public class GaugePin : GaugeItem { }

    public class GaugeTickMarkLayout
    {
        public GradientFillColor FillColor { get; set; } = new GradientFillColor();
        public float Length { get; set; }
        public float ScaleOffset { get; set; }
        public GaugeMarkerStyle Style { get; set; }
        public float Width { get; set; }
    }

    public class GaugeTickMarks
    {
        public double Interval { get; set; } = 10;
        public GaugeTickMarkLayout Layout { get; } = new GaugeTickMarkLayout();
        public bool Visible { get; set; } = true;
    }

    public class GaugeLabelLayout
    {
        public bool AutoSize { get; set; } = true;
        public Font Font { get; set; }
        public DisplayPlacement Placement { get; set; }
        public bool RotateLabel { get; set; } = true;
        public float ScaleOffset { get; set; }
    }

    public class GaugeLabels
    {
        public string FormatString { get; set; } = "";
        public GaugeLabelLayout Layout { get; } = new GaugeLabelLayout();
        public bool Visible { get; set; } = true;
    }

    /// <summary>A pointer at a value of its scale.</summary>
    public class GaugePointer : GaugeItem
    {
        private double value;
        internal GaugeScale Scale;
        public bool AllowUserChange { get; set; }
        public GradientFillColor CapFillColor { get; set; } = new GradientFillColor();
        public NeedlePointerCapStyle CapStyle { get; set; }
        public Cursor ChangeCursor { get; set; }
        public double DampeningSweepTime { get; set; }
        public GradientFillColor FillColor { get; set; } = new GradientFillColor();
        public float Length { get; set; }
        public GaugeMarkerStyle MarkerStyle { get; set; }
        public DisplayPlacement Placement { get; set; }
        public float ScaleOffset { get; set; }
        public double SnapInterval { get; set; }
        public PointerStyle Style { get; set; }
        public GradientFillColor ThermoBackColor { get; set; } = new GradientFillColor();
        public float Width { get; set; }

        public double Value
        {
            get { return value; }
            set { SetValue(value, false); }
        }

        /// <summary>Moves the pointer; a change by the user may be cancelled by PointerChanging.</summary>
        internal bool SetValue(double v, bool byUser)
        {
            if (v == value) return true;
            double old = value;
            if (byUser && Gauge != null)
            {
                var changing = new PointerChangingEventArgs(this, old, v);
                Gauge.RaisePointerChanging(changing);
                if (changing.Cancel) return false;
                v = changing.NewValue;
            }
            value = v;
            Changed();
            Gauge?.RaisePointerChanged(new PointerChangedEventArgs(this, old, v));
            return true;
        }
    }

    /// <summary>A coloured band of a scale.</summary>
    public class GaugeStrip : GaugeItem
    {
        public GradientFillColor FillColor { get; set; } = new GradientFillColor();
        public double StartValue { get; set; }
        public double EndValue { get; set; }
        public float ScaleOffset { get; set; }
        public float Width { get; set; }
        public DisplayPlacement Placement { get; set; }
    }

    public class GaugeSection : GaugeStrip
    {
        public GradientFillColor CapFillColor { get; set; } = new GradientFillColor();
        public GradientFillColor PointerFillColor { get; set; } = new GradientFillColor();
    }

    public class GaugeRange : GaugeStrip
    {
        public GaugeRange() { }
        public GaugeRange(GaugeScale scale) { }
        public double StartWidth { get; set; }
        public double EndWidth { get; set; }
    }

    /// <summary>A scale from MinValue to MaxValue with its pointers, sections and ranges.</summary>
    public abstract class GaugeScale : GaugeItem
    {
        protected GaugeScale()
        {
            Pointers.OnAdd = p => { p.Scale = this; p.Gauge = Gauge; };
        }
        public Color BorderColor { get; set; }
        public int BorderWidth { get; set; }
        public GaugeLabels Labels { get; } = new GaugeLabels();
        public GaugeTickMarks MajorTickMarks { get; } = new GaugeTickMarks();
        public GaugeTickMarks MinorTickMarks { get; } = new GaugeTickMarks();
        public GaugePin MaxPin { get; } = new GaugePin();
        public GaugePin MinPin { get; } = new GaugePin();
        public double MinValue { get; set; }
        public double MaxValue { get; set; } = 100;
        public float Width { get; set; }
        public GaugeItemCollection<GaugePointer> Pointers { get; } = new GaugeItemCollection<GaugePointer>();
        public GaugeItemCollection<GaugeSection> Sections { get; } = new GaugeItemCollection<GaugeSection>();
        public GaugeItemCollection<GaugeRange> Ranges { get; } = new GaugeItemCollection<GaugeRange>();

        internal double Fraction(double v) => MaxValue == MinValue ? 0 : Math.Max(0, Math.Min(1, (v - MinValue) / (MaxValue - MinValue)));
        internal double ValueAt(double fraction) => MinValue + Math.Max(0, Math.Min(1, fraction)) * (MaxValue - MinValue);
        internal void Attach(GaugeControl g) { Gauge = g; foreach (GaugePointer p in Pointers) { p.Gauge = g; p.Scale = this; } }
    }

    public class GaugeCircularScale : GaugeScale
    {
        public GaugeCircularScale() { }
        public GaugeCircularScale(GaugeControl gauge) { Attach(gauge); }
        public float Radius { get; set; } = 0.4f;
        public float StartAngle { get; set; } = 135;
        public float SweepAngle { get; set; } = 270;
    }

    public class GaugeLinearScale : GaugeScale
    {
        public GaugeLinearScale() { }
        public GaugeLinearScale(GaugeControl gauge) { Attach(gauge); }
        public PointF Location { get; set; } = new PointF(0.5f, 0.5f);
        public SizeF Size { get; set; } = new SizeF(0.8f, 0.2f);
        public Orientation Orientation { get; set; } = Orientation.Horizontal;
    }

    /// <summary>A text at a place given as fractions of the gauge's size.</summary>
    public class GaugeText : GaugeItem
    {
        private string text = "";
        public bool AutoSize { get; set; }
        public GradientFillColor BackColor { get; set; } = new GradientFillColor();
        public Font Font { get; set; }
        public PointF Location { get; set; } = new PointF(0.5f, 0.5f);
        public SizeF Size { get; set; } = new SizeF(0.3f, 0.1f);
        public string Text { get => text; set { text = value ?? ""; Changed(); } }
        public bool UnderScale { get; set; }
    }

    /// <summary>A lamp whose colour follows a value.</summary>
    public class StateIndicator : GaugeItem
    {
        public GradientFillColor BackColor { get; set; } = new GradientFillColor();
        public string EmptyString { get; set; }
        public PointF Location { get; set; }
        public SizeF Size { get; set; }
        public double MaxValue { get; set; }
        public double MinValue { get; set; }
        public double Value { get; set; }
        public string Text { get; set; }
    }

    public class PointerChangedEventArgs : EventArgs
    {
        public PointerChangedEventArgs(GaugePointer pointer, double oldValue, double newValue) { Pointer = pointer; OldValue = oldValue; NewValue = newValue; }
        public GaugePointer Pointer { get; }
        public double OldValue { get; }
        public double NewValue { get; }
    }

    public class PointerChangingEventArgs : CancelEventArgs
    {
        public PointerChangingEventArgs(GaugePointer pointer, double oldValue, double newValue) { Pointer = pointer; OldValue = oldValue; NewValue = newValue; }
        public GaugePointer Pointer { get; }
        public double OldValue { get; }
        public double NewValue { get; set; }
    }

    /// <summary>The gauge: scales, pointers and texts drawn plainly.</summary>
    public partial class GaugeControl : Control, ISupportInitialize
    {
        private GaugePointer dragging;

        public GaugeControl()
        {
            // a gauge is drawn over its parent (the designers give it a transparent background)
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            DoubleBuffered = true;
            CircularScales.OnAdd = s => s.Attach(this);
            LinearScales.OnAdd = s => s.Attach(this);
            GaugeItems.OnAdd = i => i.Gauge = this;
        }

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        public GaugeItemCollection<GaugeCircularScale> CircularScales { get; } = new GaugeItemCollection<GaugeCircularScale>();
        public GaugeItemCollection<GaugeLinearScale> LinearScales { get; } = new GaugeItemCollection<GaugeLinearScale>();
        public GaugeItemCollection<GaugeItem> GaugeItems { get; } = new GaugeItemCollection<GaugeItem>();
        public GaugeFrame Frame { get; } = new GaugeFrame();
        public string LicenseKey { get; set; }

        public event EventHandler<PointerChangedEventArgs> PointerChanged;
        public event EventHandler<PointerChangingEventArgs> PointerChanging;

        internal void RaisePointerChanged(PointerChangedEventArgs e) { Invalidate(); PointerChanged?.Invoke(this, e); }
        internal void RaisePointerChanging(PointerChangingEventArgs e) { PointerChanging?.Invoke(this, e); }

        private IEnumerable<GaugeScale> Scales => CircularScales.Cast<GaugeScale>().Concat(LinearScales);

        /// <summary>The first pointer of any scale with the given name.</summary>
        public GaugePointer GetPointer(string name) => Scales.SelectMany(s => s.Pointers).FirstOrDefault(p => p.Name == name);

        private RectangleF Area => new RectangleF(0, 0, Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height));

        private RectangleF LinearBar(GaugeLinearScale s)
        {
            RectangleF a = Area;
            float w = s.Orientation == Orientation.Horizontal ? s.Size.Width : s.Size.Height;
            float h = s.Orientation == Orientation.Horizontal ? s.Size.Height : s.Size.Width;
            var r = new RectangleF(a.Width * (s.Location.X - w / 2), a.Height * (s.Location.Y - h / 2), a.Width * w, a.Height * h);
            if (s.Orientation == Orientation.Vertical) r = new RectangleF(a.Width * (s.Location.X - s.Size.Height / 2), a.Height * (s.Location.Y - s.Size.Width / 2), a.Width * s.Size.Height, a.Height * s.Size.Width);
            return r;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            RectangleF a = Area;
            foreach (GaugeCircularScale s in CircularScales.Where(x => x.Visible))
            {
                float r = Math.Min(a.Width, a.Height) * Math.Max(0.1f, s.Radius);
                var c = new PointF(a.Width / 2, a.Height / 2);
                var box = new RectangleF(c.X - r, c.Y - r, 2 * r, 2 * r);
                using (var pen = new Pen(s.BorderColor.IsEmpty ? ForeColor : s.BorderColor, Math.Max(1, s.BorderWidth))) g.DrawArc(pen, box, s.StartAngle, s.SweepAngle);
                foreach (GaugeStrip st in s.Sections.Cast<GaugeStrip>().Concat(s.Ranges).Where(x => x.Visible && x.EndValue > x.StartValue))
                    using (var pen = new Pen(st.FillColor.Main, 4))
                        g.DrawArc(pen, box, s.StartAngle + (float)(s.Fraction(st.StartValue) * s.SweepAngle), (float)((s.Fraction(st.EndValue) - s.Fraction(st.StartValue)) * s.SweepAngle));
                foreach (GaugePointer p in s.Pointers.Where(x => x.Visible))
                {
                    double ang = (s.StartAngle + s.Fraction(p.Value) * s.SweepAngle) * Math.PI / 180;
                    float len = r * (p.Length > 0 && p.Length < 1 ? 0.9f : 0.9f);
                    using (var pen = new Pen(p.FillColor.Color2.IsEmpty ? p.FillColor.Main : p.FillColor.Color2, 3))
                        g.DrawLine(pen, c, new PointF(c.X + (float)Math.Cos(ang) * len, c.Y + (float)Math.Sin(ang) * len));
                }
                DrawLimits(g, s, new PointF(box.Left, box.Bottom), new PointF(box.Right - 40, box.Bottom));
            }
            foreach (GaugeLinearScale s in LinearScales.Where(x => x.Visible))
            {
                RectangleF bar = LinearBar(s);
                bool horz = s.Orientation == Orientation.Horizontal;
                using (var pen = new Pen(s.BorderColor.IsEmpty ? ForeColor : s.BorderColor)) g.DrawRectangle(pen, bar.X, bar.Y, bar.Width, bar.Height);
                foreach (GaugeStrip st in s.Sections.Cast<GaugeStrip>().Concat(s.Ranges).Where(x => x.Visible && x.EndValue > x.StartValue))
                    using (var b = new SolidBrush(st.FillColor.Main))
                    {
                        float f0 = (float)s.Fraction(st.StartValue), f1 = (float)s.Fraction(st.EndValue);
                        g.FillRectangle(b, horz ? new RectangleF(bar.X + bar.Width * f0, bar.Y, bar.Width * (f1 - f0), bar.Height / 3)
                                                : new RectangleF(bar.X, bar.Bottom - bar.Height * f1, bar.Width / 3, bar.Height * (f1 - f0)));
                    }
                foreach (GaugePointer p in s.Pointers.Where(x => x.Visible))
                    using (var b = new SolidBrush(p.FillColor.Color2.IsEmpty ? p.FillColor.Main : p.FillColor.Color2))
                    {
                        float f = (float)s.Fraction(p.Value);
                        if (p.Style == PointerStyle.Bar || p.Style == PointerStyle.Thermometer)
                            g.FillRectangle(b, horz ? new RectangleF(bar.X, bar.Y + bar.Height / 3, bar.Width * f, bar.Height / 3)
                                                    : new RectangleF(bar.X + bar.Width / 3, bar.Bottom - bar.Height * f, bar.Width / 3, bar.Height * f));
                        else
                            g.FillRectangle(b, horz ? new RectangleF(bar.X + bar.Width * f - 3, bar.Y, 6, bar.Height)
                                                    : new RectangleF(bar.X, bar.Bottom - bar.Height * f - 3, bar.Width, 6));
                    }
                if (s.Labels.Visible) DrawLimits(g, s, new PointF(bar.Left, bar.Bottom), horz ? new PointF(bar.Right - 40, bar.Bottom) : new PointF(bar.Left, bar.Top - 14));
            }
            foreach (GaugeText t in GaugeItems.OfType<GaugeText>().Where(x => x.Visible && x.Text != ""))
            {
                var r = new RectangleF(a.Width * (t.Location.X - t.Size.Width / 2), a.Height * (t.Location.Y - t.Size.Height / 2), a.Width * t.Size.Width, a.Height * t.Size.Height);
                using (var fmt = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                using (var b = new SolidBrush(ForeColor))
                    g.DrawString(t.Text, t.Font ?? Font, b, r, fmt);
            }
        }

        private void DrawLimits(Graphics g, GaugeScale s, PointF min, PointF max)
        {
            using (var b = new SolidBrush(ForeColor))
            {
                g.DrawString(s.MinValue.ToString("G5"), Font, b, min);
                g.DrawString(s.MaxValue.ToString("G5"), Font, b, max);
            }
        }

        private GaugePointer HitPointer(Point p, out double value)
        {
            value = 0;
            foreach (GaugeLinearScale s in LinearScales)
            {
                RectangleF bar = LinearBar(s);
                RectangleF hit = RectangleF.Inflate(bar, 6, 6);
                if (!hit.Contains(p)) continue;
                GaugePointer ptr = s.Pointers.FirstOrDefault(x => x.AllowUserChange && x.Visible);
                if (ptr == null) continue;
                value = s.ValueAt(s.Orientation == Orientation.Horizontal ? (p.X - bar.X) / bar.Width : (bar.Bottom - p.Y) / bar.Height);
                return ptr;
            }
            foreach (GaugeCircularScale s in CircularScales)
            {
                GaugePointer ptr = s.Pointers.FirstOrDefault(x => x.AllowUserChange && x.Visible);
                if (ptr == null) continue;
                double ang = Math.Atan2(p.Y - Area.Height / 2, p.X - Area.Width / 2) * 180 / Math.PI;
                double rel = ((ang - s.StartAngle) % 360 + 360) % 360;
                if (rel > s.SweepAngle) continue;
                value = s.ValueAt(rel / s.SweepAngle);
                return ptr;
            }
            return null;
        }

        private static double Snap(GaugePointer p, double v) => p.SnapInterval > 0 ? Math.Round(v / p.SnapInterval) * p.SnapInterval : v;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            dragging = HitPointer(e.Location, out double v);
            if (dragging != null) dragging.SetValue(Snap(dragging, v), true);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (dragging == null) return;
            if (HitPointer(e.Location, out double v) == dragging) dragging.SetValue(Snap(dragging, v), true);
        }

        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); dragging = null; }
        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
    }
}
