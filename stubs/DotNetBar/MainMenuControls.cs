// Stand-in for the DotNetBar controls of the main menu (PanelEx, ComboBoxEx, ComboItem, IpAddressInput,
// ToastNotification): each on the nearest WinForms control, drawing plainly.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// These enums only name the styles and choices the designer code sets. None of this file's
    /// controls reads them to change how it draws, except PanelEx, which checks
    /// eBorderType.SingleLine.
    /// </summary>
    public enum eDotNetBarStyle { Office2003, Metro, StyleManagerControlled, OfficeXP, Windows7, OfficeMobile2014, Office2007 }
    public enum eColorSchemePart { None, PanelBackground, PanelBackground2, PanelBorder, PanelText, ItemText, BarBackground, ItemPressedBackground, ItemPressedBackground2, ItemCheckedBackground }
    public enum eBorderType { None, SingleLine, RaisedInner }
    public enum eToastGlowColor { None, Blue, Red, Green, Orange, Custom }
    public enum eToastPosition { TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }

    public class ColorEx { public eColorSchemePart ColorSchemePart { get; set; } public Color Color { get; set; } public static implicit operator ColorEx(Color c) => new ColorEx { Color = c }; }

    public partial class ElementStyle
    {
        public StringAlignment Alignment { get; set; }
        public ColorEx BackColor1 { get; } = new ColorEx();
        public ColorEx BackColor2 { get; set; } = new ColorEx();
        public ColorEx BorderColor { get; set; } = new ColorEx();
        public ColorEx ForeColor { get; } = new ColorEx();
        public eBorderType Border { get; set; }
        public int GradientAngle { get; set; }
    }

    /// <summary>A styled panel: a Panel with a single-line border when its style asks for one.</summary>
    public class PanelEx : Panel
    {
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public Color DisabledBackColor { get; set; }
        public ElementStyle Style { get; } = new ElementStyle();

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Every border style other than SingleLine draws no border here, and the line is
            // always SystemColors.ControlDark. Style's border colour, back colours and gradient
            // angle are stored but never read, whereas DotNetBar's PanelEx paints its border and
            // background from its ElementStyle.
            if (Style.Border == eBorderType.SingleLine) ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }
    }

    /// <summary>A toast: a borderless window over the parent showing the text and image for the given milliseconds.</summary>
    public static class ToastNotification
    {
        public static Color CustomGlowColor { get; set; }
        public static Color ToastBackColor { get; set; } = SystemColors.Info;
        public static Color ToastForeColor { get; set; } = SystemColors.InfoText;
        public static Font ToastFont { get; set; }

        /// <summary>
        /// The glow colour and CustomGlowColor are never used. The toast is a plain borderless
        /// window holding a label, whereas DotNetBar's ToastNotification draws the toast with a
        /// glow in the colour it is given.
        /// </summary>
        public static void Show(Control parent, string message, Image image, int timeoutInterval, eToastGlowColor glowColor, eToastPosition position)
        {
            var toast = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, TopMost = true, StartPosition = FormStartPosition.Manual,
                                   BackColor = ToastBackColor, ForeColor = ToastForeColor };
            if (ToastFont != null) toast.Font = ToastFont;
            var label = new Label { Text = message, Image = image, ImageAlign = ContentAlignment.MiddleLeft, TextAlign = ContentAlignment.MiddleRight, AutoSize = true, Padding = new Padding(image == null ? 8 : image.Width + 8, 8, 8, 8) };
            toast.Controls.Add(label);
            toast.ClientSize = label.PreferredSize;
            toast.Show(parent != null && parent.TopLevelControl is Form owner ? owner : null);
            Rectangle area = parent != null ? parent.RectangleToScreen(parent.ClientRectangle) : Screen.PrimaryScreen.WorkingArea;
            int col = (int)position % 3, row = (int)position / 3;
            // At its place in the parent, kept inside the screen (a parent lower than the toast, as the main menu's bar, would put it above).
            Rectangle screen = Screen.FromRectangle(area).WorkingArea;
            toast.Location = new Point(Math.Max(screen.Left, Math.Min(screen.Right - toast.Width, area.Left + (area.Width - toast.Width) * col / 2)),
                                       Math.Max(screen.Top, Math.Min(screen.Bottom - toast.Height, area.Top + (area.Height - toast.Height) * row / 2)));
            var timer = new Timer { Interval = Math.Max(1, timeoutInterval) };
            timer.Tick += (s, e) => { timer.Dispose(); toast.Close(); };
            timer.Start();
        }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>A combo box drawing its items' image and text (ComboItem) or their text.</summary>
    public class ComboBoxEx : ComboBox
    {
        public eDotNetBarStyle Style { get; set; }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index < 0) return;
            object item = Items[e.Index];
            var x = e.Bounds.Left + 2;
            if (item is Editors.ComboItem c && c.Image != null)
            {
                e.Graphics.DrawImage(c.Image, x, e.Bounds.Top, e.Bounds.Height, e.Bounds.Height);
                x += e.Bounds.Height + 2;
            }
            TextRenderer.DrawText(e.Graphics, GetItemText(item), e.Font, new Point(x, e.Bounds.Top), e.ForeColor);
            e.DrawFocusRectangle();
        }
    }
}

namespace DevComponents.Editors
{
    using DevComponents.DotNetBar;

    public class ComboItem : System.ComponentModel.Component
    {
        public Image Image { get; set; }
        public string Text { get; set; }
        public override string ToString() => Text;
    }

    public class InputButton { public bool Visible { get; set; } }

    public partial class InputButtonSettings { public bool Visible { get; set; } }

    public partial class IntegerInput
    {
        public bool ShowUpDown { get; set; } = true;
    }

    /// <summary>An IP address input: a TextBox whose Value is its text.</summary>
    public class IpAddressInput : TextBox, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public bool AutoOverwrite { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public InputButton ButtonClear { get; } = new InputButton();
        public InputButtonSettings ButtonFreeText { get; } = new InputButtonSettings();
        public eDotNetBarStyle Style { get; set; }
        public string Value { get => Text; set => Text = value; }
    }
}
