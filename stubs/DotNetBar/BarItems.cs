// Stand-in for the DotNetBar Bar and its items (ButtonItem, Separator) as the ASAP3 server's tool bar uses them:
// the bar is a ToolStrip, a button item a ToolStripButton, a separator a ToolStripSeparator-like fixed gap.
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eDockSide { None, Left, Right, Top, Bottom, Document }
    public enum eDoubleClickBarBehavior { Dock, Hide, Nothing, Always, Default = Dock, None = Nothing }
    public enum eButtonStyle { Default, TextOnlyAlways, ImageAndText, Image }
    public enum eItemAlignment { Near, Center, Far }

    /// <summary>The colours a bar is drawn with; the plain bar takes its background from BarBackground.</summary>
    public partial class ColorScheme
    {
        public Color BarBackground { get; set; }
        public Color ItemExpandedBackground { get; set; }
        public Color MenuSide { get; set; }
        public Color MenuUnusedSide { get; set; }
    }

    public partial class Bar : System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        public bool CanAutoHide { get; set; }
        public bool CanCustomize { get; set; }
        public bool CanDockBottom { get; set; }
        public bool CanDockLeft { get; set; }
        public bool CanDockRight { get; set; }
        public bool CanDockTab { get; set; }
        public bool CanDockTop { get; set; }
        public bool CanMaximizeFloating { get; set; }
        public bool CanMove { get; set; }
        public bool CanReorderTabs { get; set; }
        public bool CanUndock { get; set; }
        public ColorScheme ColorScheme { get; } = new ColorScheme();
        public eDockSide DockSide { get; set; }
        public eDoubleClickBarBehavior DoubleClickBehavior { get; set; }
        public bool IsMaximized { get; set; }
        public int ItemSpacing { get; set; }
        public bool Stretch { get; set; }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            if (ColorScheme.BarBackground.IsEmpty) base.OnPaintBackground(e);
            else e.Graphics.Clear(ColorScheme.BarBackground);
        }
    }

    /// <summary>An item of a bar: a tool-strip button.</summary>
    public partial class BaseItem : ToolStripButton
    {
        /// <summary>Far-aligned items stand at the right end of the bar.</summary>
        public eItemAlignment ItemAlignment
        {
            get { return Alignment == ToolStripItemAlignment.Right ? eItemAlignment.Far : eItemAlignment.Near; }
            set { Alignment = value == eItemAlignment.Far ? ToolStripItemAlignment.Right : ToolStripItemAlignment.Left; }
        }
    }

    /// <summary>A button of a bar: image, text or both as ButtonStyle says.</summary>
    public partial class ButtonItem : BaseItem
    {
        /// <summary>The size the image is drawn at.</summary>
        public Size ImageFixedSize { get; set; }
        public string Tooltip { get { return ToolTipText; } set { ToolTipText = value; } }

        public eButtonStyle ButtonStyle
        {
            get { return DisplayStyle == ToolStripItemDisplayStyle.Image ? eButtonStyle.Image : eButtonStyle.ImageAndText; }
            set { DisplayStyle = value == eButtonStyle.Image ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.ImageAndText; }
        }
    }

    /// <summary>A gap of the given size between items.</summary>
    public class Separator : BaseItem
    {
        public Size FixedSize { get { return Size; } set { AutoSize = false; Size = value; Enabled = false; } }
    }
}
