// Stand-in for DevComponents DotNetBar Editors (IntegerInput) and Bar: each on the nearest WinForms control.
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eCornerType { Square, Rounded, Diagonal }
    public enum eShortcut { None, F2, F1, Ins, Del, CtrlA, CtrlC, CtrlV, CtrlX, CtrlY, CtrlZ, AltF1 = (int)(Keys.Alt | Keys.F1), AltF2 = (int)(Keys.Alt | Keys.F2), AltF3 = (int)(Keys.Alt | Keys.F3), AltF4 = (int)(Keys.Alt | Keys.F4), AltF5 = (int)(Keys.Alt | Keys.F5) }

    public partial class ElementStyle
    {
        public string Class { get; set; }
        public eCornerType CornerType { get; set; }
    }

    /// <summary>A tool bar: a ToolStrip.</summary>
    public partial class Bar : ToolStrip { }
}

namespace DevComponents.Editors
{
    using DevComponents.DotNetBar;

    public partial class InputButtonSettings { public eShortcut Shortcut { get; set; } }

    /// <summary>An integer input: a NumericUpDown of whole numbers between MinValue and MaxValue.</summary>
    public partial class IntegerInput : NumericUpDown
    {
        public IntegerInput() { Minimum = int.MinValue; Maximum = int.MaxValue; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public InputButtonSettings ButtonFreeText { get; } = new InputButtonSettings();
        public int MinValue { get => (int)Minimum; set => Minimum = value; }
        public int MaxValue { get => (int)Maximum; set => Maximum = value; }
        public new int Value { get => (int)base.Value; set => base.Value = System.Math.Max(Minimum, System.Math.Min(Maximum, value)); }
    }
}
