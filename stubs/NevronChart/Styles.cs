// Stand-in for Nevron Chart for .NET (licensing, lengths, margins, colours and text styles): plain value holders.
using System.Drawing;

namespace Nevron
{
    public enum HorzAlign { Left, Center, Right }

    /// <summary>Keeps the licence the code hands over; no licensed feature depends on it here.</summary>
    public class NLicense
    {
        public string Key { get; }
        public NLicense(string key) { Key = key; }
    }

    public class NLicenseManager
    {
        public static NLicenseManager Instance { get; } = new NLicenseManager();
        public NLicense License { get; private set; }
        public bool LockLicense { get; set; }
        public void SetLicense(NLicense license) { if (!LockLicense) License = license; }
    }
}

namespace Nevron.GraphicsCore
{
    public enum NRelativeUnit { ParentPercentage }
    public enum NGraphicsUnit { Pixel, Point }
    public enum LinePattern { Solid, Dash, Dot }
    public enum BoundsMode { None, Fit, Stretch, Auto }

    public class NLength
    {
        public float Value { get; }
        public bool IsPercent { get; }
        public NLength(float value) { Value = value; }
        public NLength(float value, NRelativeUnit unit) { Value = value; IsPercent = true; }
        /// <summary>
        /// A length in points becomes pixels at once at a fixed 96 per inch and forgets its unit,
        /// unlike Nevron's NLength, which keeps its measurement unit.
        /// </summary>
        public NLength(float value, NGraphicsUnit unit) { Value = unit == NGraphicsUnit.Point ? value * 96f / 72f : value; }
        /// <summary>Pixels, a percentage taken of the given parent size.</summary>
        public float ToPixels(float parent) { return IsPercent ? parent * Value / 100f : Value; }
    }

    public class NMarginsL
    {
        public NLength Left, Top, Right, Bottom;
        public NMarginsL(NLength left, NLength top, NLength right, NLength bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
        public NMarginsL(float left, float top, float right, float bottom) : this(new NLength(left), new NLength(top), new NLength(right), new NLength(bottom)) { }
    }

    public struct NRange1DD
    {
        public double Begin, End;
        public NRange1DD(double begin, double end) { Begin = begin; End = end; }
    }

    public class NVector3DF { public float X, Y, Z; }

    public struct NPointF { public float X, Y; }

    public class NArgbColor
    {
        public Color Color { get; }
        public NArgbColor(byte alpha, Color color) { Color = Color.FromArgb(alpha, color); }
    }

    public class NColorFillStyle : NFillStyle
    {
        public Color Color { get; }
        public NColorFillStyle(Color color) { Color = color; }
        public NColorFillStyle(NArgbColor color) { Color = color.Color; }
    }

    public class NStrokeStyle
    {
        public Color Color { get; set; } = Color.Black;
        public NLength Width { get; set; } = new NLength(1);
        public LinePattern Pattern { get; set; }
        public NStrokeStyle() { }
        public NStrokeStyle(float width, Color color) { Width = new NLength(width); Color = color; }
    }

    public class NFontStyle
    {
        public string Name { get; }
        public float EmSize { get; }
        public NFontStyle(string name, float emSize) { Name = name; EmSize = emSize; }
        public FontStyle Style { get; }
        public NFontStyle(string name, float emSize, FontStyle style) : this(name, emSize) { Style = style; }
    }

    public class NTextStyle
    {
        public NFontStyle FontStyle { get; set; } = new NFontStyle(SystemFonts.DefaultFont.Name, SystemFonts.DefaultFont.Size);
        /// <summary>
        /// Color is the only fill the text keeps: FillStyle reads back as a new colour fill of it,
        /// and any other fill set there is dropped, whereas Nevron keeps whatever fill style is
        /// given.
        /// </summary>
        public Color Color { get; set; } = Color.Black;
        /// <summary>A colour fill sets the text colour.</summary>
        public NFillStyle FillStyle { get => new NColorFillStyle(Color); set { if (value is NColorFillStyle c) Color = c.Color; } }
        public NTextStyle() { }
        public NTextStyle(Font font) { FontStyle = new NFontStyle(font.Name, font.Size); }
        public NTextStyle(Font font, Color color) : this(font) { Color = color; }
        public Font ToFont() { return new Font(FontStyle.Name, FontStyle.EmSize > 0 ? FontStyle.EmSize : 8f); }
    }
}
