// Stand-in for the DotNetBar controls of the displays program (027 MelriZa): Metro and Office 2007 forms,
// buttons, text boxes, group panels, splitters, the radial menu, ribbon, gallery and item containers,
// the style manager and super tooltips, each on the nearest WinForms type, drawing plainly.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eStyle { Office2007Blue, Metro }
    public enum eOrientation { Horizontal, Vertical }
    public enum eSplitterStyle { Office2007, Style2007 }
    public enum eTooltipColor { Default, System, Yellow, Office2003 }
    public enum eStyleTextAlignment { Near, Center, Far }
    public enum eStyleBorderType { None, Solid }
    public enum eTabItemColor { Default, Blue }
    public enum eButtonColor { None, OrangeWithBackground, BlueOrb }
    public enum eButtonTextAlignment { Left, Center, Right }
    public enum eCheckBoxPosition { Left, Top, Right, Bottom }
    public enum ePropertyGridHelpType { None, Panel, HelpHidden, SuperTooltip }

    public partial class ElementStyle
    {
        public string Name { get; set; }
    }

    /// <summary>A form in the Office 2007 style: a plain form.</summary>
    public class Office2007Form : Form
    {
        public bool EnableGlass { get; set; }
    }

    /// <summary>A button with an image and a colour table: a plain button.</summary>
    public partial class ButtonX : Button
    {
        public eButtonColor ColorTable { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public object Shape { get; set; }
        public string Tooltip { get; set; }
    }

    /// <summary>The oval shape of a ButtonX.</summary>
    public class EllipticalShapeDescriptor { }

    /// <summary>The colours the Metro style is generated from.</summary>
    public class MetroColorGeneratorParametersHolder { }

    /// <summary>Keeps the application style; the plain controls draw in their own colours.</summary>
    public class StyleManager : Component
    {
        public StyleManager() { }
        public StyleManager(IContainer container) { container?.Add(this); }
        /// <summary>
        /// ManagerStyle, MetroColorParameters and the static Style only store their values. Setting
        /// them restyles no control here, whereas DotNetBar's StyleManager applies its style to the
        /// application's controls.
        /// </summary>
        public eStyle ManagerStyle { get; set; }
        public Metro.ColorTables.MetroColorGeneratorParameters MetroColorParameters { get; set; }
        /// <summary>
        /// Register and Unregister have empty bodies in this stub, so no control is tied to the
        /// style manager. DotNetBar's StyleManager uses them to add or remove a control from those
        /// that follow its style.
        /// </summary>
        public static void Unregister(Control control) { }
        public static void Register(Control control) { }
        public static eStyle Style { get; set; }
    }

    /// <summary>The texts of a super tooltip.</summary>
    public class SuperTooltipInfo
    {
        public SuperTooltipInfo() { }
        public SuperTooltipInfo(string headerText, string footerText, string bodyText, Image bodyImage, Image footerImage, eTooltipColor color)
        {
            HeaderText = headerText; FooterText = footerText; BodyText = bodyText; BodyImage = bodyImage; FooterImage = footerImage; Color = color;
        }
        public string HeaderText { get; set; }
        public string FooterText { get; set; }
        public string BodyText { get; set; }
        public Image BodyImage { get; set; }
        public Image FooterImage { get; set; }
        public eTooltipColor Color { get; set; }
        public Size CustomSize { get; set; }
    }

    /// <summary>Super tooltips shown as plain tooltips: header and body text.</summary>
    public partial class SuperTooltip : Component
    {
        private readonly ToolTip tip = new ToolTip();
        private readonly Dictionary<object, SuperTooltipInfo> infos = new Dictionary<object, SuperTooltipInfo>();
        public SuperTooltip() { }
        public SuperTooltip(IContainer container) { container?.Add(this); }
        public SuperTooltipInfo DefaultTooltipSettings { get; set; }
        public string LicenseKey { get; set; }
        public void SetSuperTooltip(object item, SuperTooltipInfo info)
        {
            infos[item] = info;
            // Only the header and body text reach the plain tooltip, joined by a line break. The
            // footer text, both images, the colour and CustomSize are kept in the dictionary but
            // never shown, whereas DotNetBar's super tooltip draws header, body and footer with
            // their images. A null info clears the tooltip text.
            string text = info == null ? null : string.Join(Environment.NewLine, new[] { info.HeaderText, info.BodyText }).Trim();
            if (item is Control c) tip.SetToolTip(c, text);
            else if (item is ToolStripItem t) t.ToolTipText = text;
        }
        public SuperTooltipInfo GetSuperTooltip(object item) { infos.TryGetValue(item, out SuperTooltipInfo info); return info; }
        /// <summary>
        /// HideTooltip does nothing in this stub. DotNetBar's SuperTooltip closes a super tooltip
        /// that is showing.
        /// </summary>
        public void HideTooltip() { }
        protected override void Dispose(bool disposing) { if (disposing) tip.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A splitter that can collapse the control it sizes (ExpandableControl).</summary>
    public partial class ExpandableSplitter : Splitter
    {
        private bool expanded = true;
        private Control expandable;
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public Color ExpandFillColor { get; set; }
        public eColorSchemePart ExpandFillColorSchemePart { get; set; }
        public Color ExpandLineColor { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public Color GripDarkColor { get; set; }
        public eColorSchemePart GripDarkColorSchemePart { get; set; }
        public Color GripLightColor { get; set; }
        public eColorSchemePart GripLightColorSchemePart { get; set; }
        public Color HotBackColor { get; set; }
        public Color HotBackColor2 { get; set; }
        public eColorSchemePart HotBackColor2SchemePart { get; set; }
        public eColorSchemePart HotBackColorSchemePart { get; set; }
        public Color HotExpandFillColor { get; set; }
        public eColorSchemePart HotExpandFillColorSchemePart { get; set; }
        public Color HotExpandLineColor { get; set; }
        public eColorSchemePart HotExpandLineColorSchemePart { get; set; }
        public Color HotGripDarkColor { get; set; }
        public eColorSchemePart HotGripDarkColorSchemePart { get; set; }
        public Color HotGripLightColor { get; set; }
        public eColorSchemePart HotGripLightColorSchemePart { get; set; }
        public eSplitterStyle Style { get; set; }
        /// <summary>
        /// ExpandableControlVisible only stores its value and never changes the control's
        /// visibility. Only Expanded shows or hides ExpandableControl here.
        /// </summary>
        public bool ExpandableControlVisible { get; set; }

        public event ExpandChangeEventHandler ExpandedChanged;

        public Control ExpandableControl
        {
            get { return expandable; }
            set { expandable = value; if (expandable != null) expandable.Visible = expandable.Visible && expanded; }
        }

        /// <summary>Collapsing hides the expandable control, expanding shows it again.</summary>
        public bool Expanded
        {
            get { return expanded; }
            set
            {
                if (expanded == value) return;
                expanded = value;
                if (expandable != null) expandable.Visible = value;
                ExpandedChanged?.Invoke(this, new ExpandedChangeEventArgs(eEventSource.Code, value));
            }
        }

        /// <summary>
        /// A double click anywhere on the splitter toggles Expanded here. ExpandedChanged then
        /// still reports eEventSource.Code, because the Expanded setter always passes that source,
        /// whereas DotNetBar's ExpandableSplitter reports the mouse as the source when the user
        /// collapses or expands it.
        /// </summary>
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); Expanded = !Expanded; }
    }

    public enum eEventSource { Code, Mouse, Keyboard }

    public class ExpandedChangeEventArgs : EventArgs
    {
        public ExpandedChangeEventArgs(eEventSource source, bool newExpandedState) { EventSource = source; NewExpandedState = newExpandedState; }
        public eEventSource EventSource { get; }
        public bool NewExpandedState { get; }
        public bool NewExpandedValue => NewExpandedState;
    }

    public delegate void ExpandChangeEventHandler(object sender, ExpandedChangeEventArgs e);

    /// <summary>A list of bar items held by an item (its sub-items).</summary>
    public partial class SubItemsCollection : List<BaseItem>
    {
        public void Add(BaseItem item, int index) { Insert(Math.Max(0, Math.Min(index, Count)), item); }
    }

    public partial class BaseItem
    {
        private SubItemsCollection subItems;
        public SubItemsCollection SubItems => subItems ?? (subItems = new SubItemsCollection());
        public int SubItemsExpandWidth { get; set; }
        public string Tooltip { get { return ToolTipText; } set { ToolTipText = value; } }
        /// <summary>
        /// RecalcSize has an empty body in this stub, so the item's size is left to the tool
        /// strip's own layout. DotNetBar's BaseItem recalculates the item's size when it is called.
        /// </summary>
        public void RecalcSize() { }
        public void Refresh() { Invalidate(); }
        public void RaiseClick() { PerformClick(); }
    }

    /// <summary>Groups items; it lays out nothing of its own.</summary>
    public class ItemContainer : BaseItem
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle TitleMouseOverStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public eOrientation LayoutOrientation { get; set; }
    }

    /// <summary>A gallery of items (the strip chart's snapshots).</summary>
    public class GalleryContainer : ItemContainer
    {
        public Size DefaultSize { get; set; }
        public Size MinimumSize { get; set; }
        public bool StretchGallery { get; set; }
    }

    /// <summary>The item of a radial menu.</summary>
    public class RadialMenuItem : BaseItem { }

    public class RadialMenuColorTable { public Color RadialMenuItemDisabledForeground { get; set; } }

    /// <summary>A radial menu: a button that drops its items down as a menu.</summary>
    public class RadialMenu : Control
    {
        public RadialMenu() { Size = new Size(28, 28); }
        public RadialMenuColorTable Colors { get; } = new RadialMenuColorTable();
        public SubItemsCollection Items { get; } = new SubItemsCollection();
        public string Symbol { get; set; }
        public float SymbolSize { get; set; }
        public event EventHandler ItemClick;

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            var menu = new ContextMenuStrip();
            foreach (BaseItem item in Items)
            {
                BaseItem it = item;
                menu.Items.Add(it.Text, it.Image, (s, a) => { it.PerformClick(); ItemClick?.Invoke(it, EventArgs.Empty); });
            }
            menu.Show(this, new Point(0, Height));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.DrawEllipse(SystemPens.ControlDark, 1, 1, Width - 3, Height - 3);
        }
    }

    public class RibbonSystemText
    {
        public string MaximizeRibbonText { get; set; }
        public string MinimizeRibbonText { get; set; }
        public string QatAddItemText { get; set; }
        public string QatCustomizeMenuLabel { get; set; }
        public string QatCustomizeText { get; set; }
        public string QatDialogAddButton { get; set; }
        public string QatDialogCancelButton { get; set; }
        public string QatDialogCaption { get; set; }
        public string QatDialogCategoriesLabel { get; set; }
        public string QatDialogOkButton { get; set; }
        public string QatDialogPlacementCheckbox { get; set; }
        public string QatDialogRemoveButton { get; set; }
        public string QatPlaceAboveRibbonText { get; set; }
        public string QatPlaceBelowRibbonText { get; set; }
        public string QatRemoveItemText { get; set; }
    }

    /// <summary>A ribbon: a tool strip of its tab items above the panel of the checked tab.</summary>
    public partial class RibbonControl : ContainerControl
    {
        private readonly ToolStrip strip = new ToolStrip { Dock = DockStyle.Top, GripStyle = ToolStripGripStyle.Hidden };
        public RibbonControl() { Controls.Add(strip); Items = new RibbonItems(this); }
        public bool AllowMerge { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool CanCustomize { get; set; }
        public Font KeyTipsFont { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public RibbonSystemText SystemText { get; } = new RibbonSystemText();
        public int TabGroupHeight { get; set; }
        public RibbonItems Items { get; }

        public class RibbonItems : List<BaseItem>
        {
            private readonly RibbonControl owner;
            internal RibbonItems(RibbonControl owner) { this.owner = owner; }
            public new void AddRange(IEnumerable<BaseItem> items) { foreach (BaseItem i in items) Add(i); }
            public new void Add(BaseItem item)
            {
                base.Add(item);
                owner.strip.Items.Add(item);
                if (item is RibbonTabItem tab) { tab.Ribbon = owner; item.Click += (s, e) => owner.Select(tab); if (tab.Checked) owner.Select(tab); }
            }
        }

        internal void Select(RibbonTabItem tab)
        {
            foreach (BaseItem i in Items)
                if (i is RibbonTabItem t) { t.SetChecked(t == tab); if (t.Panel != null) t.Panel.Visible = t == tab; }
        }
    }

    /// <summary>A tab of the ribbon; checking it shows its panel.</summary>
    public class RibbonTabItem : BaseItem
    {
        internal RibbonControl Ribbon;
        public RibbonPanel Panel { get; set; }
        internal void SetChecked(bool value) { base.Checked = value; }
        public new bool Checked { get => base.Checked; set { base.Checked = value; if (value) Ribbon?.Select(this); } }
    }

    /// <summary>The panel shown under a ribbon tab.</summary>
    public class RibbonPanel : PanelEx
    {
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();
    }

    /// <summary>A bar of items inside a ribbon panel: a tool strip.</summary>
    public class RibbonBar : ToolStrip
    {
        public RibbonBar() { Items2 = new RibbonBarItems(this); GripStyle = ToolStripGripStyle.Hidden; }
        public bool AutoOverflowEnabled { get; set; }
        public ElementStyle BackgroundMouseOverStyle { get; } = new ElementStyle();
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        public string LicenseKey { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyleMouseOver { get; } = new ElementStyle();
        public bool TitleVisible { get; set; }
        public new RibbonBarItems Items => Items2;
        private RibbonBarItems Items2 { get; }
        public void RecalcLayout() { PerformLayout(); }

        public class RibbonBarItems : List<BaseItem>
        {
            private readonly RibbonBar owner;
            internal RibbonBarItems(RibbonBar owner) { this.owner = owner; }
            public new void AddRange(IEnumerable<BaseItem> items) { foreach (BaseItem i in items) Add(i); }
            public new void Add(BaseItem item) { base.Add(item); ((ToolStrip)owner).Items.Add(item); }
        }
    }
}

namespace DevComponents.DotNetBar.Metro
{
    /// <summary>A form in the Metro style: a plain form.</summary>
    public class MetroForm : Form
    {
        public bool EnableGlass { get; set; }
        /// <summary>
        /// CloseBoxVisible is mapped to the form's ControlBox here. Hiding it therefore also hides
        /// the minimize and maximize boxes and the system menu, whereas DotNetBar's MetroForm hides
        /// only the close button.
        /// </summary>
        public bool CloseBoxVisible { get => ControlBox; set => ControlBox = value; }
        public bool RenderFormIcon { get; set; } = true;
        public bool RenderFormText { get; set; } = true;
    }

    /// <summary>A status bar in the Metro style: a StatusStrip.</summary>
    public class MetroStatusBar : StatusStrip
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        public string LicenseKey { get; set; }
    }
}

namespace DevComponents.DotNetBar.Metro.ColorTables
{
    /// <summary>The canvas and base colours the Metro style is generated from.</summary>
    public class MetroColorGeneratorParameters
    {
        public MetroColorGeneratorParameters(Color canvasColor, Color baseColor) { CanvasColor = canvasColor; BaseColor = baseColor; }
        public Color CanvasColor { get; }
        public Color BaseColor { get; }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>A text box with a border style and a watermark.</summary>
    public class TextBoxX : TextBox
    {
        public ElementStyle Border { get; } = new ElementStyle();
        public Color DisabledBackColor { get; set; }
        public bool PreventEnterBeep { get; set; }
        public string WatermarkText { get; set; }
    }

    /// <summary>A group panel: a GroupBox.</summary>
    public class GroupPanel : GroupBox
    {
        public bool AutoScroll { get; set; }
        public Color DisabledBackColor { get; set; }
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public bool DrawTitleBox { get; set; }
        public ElementStyle Style { get; } = new ElementStyle();
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();
    }

    public partial class ComboTree
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public Editors.InputButtonSettings ButtonDropDown { get; } = new Editors.InputButtonSettings();
        public string LicenseKey { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }
}

namespace DevComponents.Editors
{
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>The nodes of a ComboTree, listed as the combo's items.</summary>
    public class ComboTreeNodes : List<DevComponents.AdvTree.Node>
    {
        private readonly ComboTree owner;
        internal ComboTreeNodes(ComboTree owner) { this.owner = owner; }
        public new void Add(DevComponents.AdvTree.Node node) { base.Add(node); owner.Items.Add(node); }
        public new void Clear() { base.Clear(); owner.Items.Clear(); }
    }

    public partial class ComboTree
    {
        private ComboTreeNodes nodes;
        public ComboTreeNodes Nodes => nodes ?? (nodes = new ComboTreeNodes(this));
        public DevComponents.AdvTree.Node SelectedNode { get => SelectedItem as DevComponents.AdvTree.Node; set => SelectedItem = value; }
    }
}

namespace DevComponents.DotNetBar
{
    /// <summary>A vertical scroll bar.</summary>
    public class VScrollBarAdv : VScrollBar
    {
        public eDotNetBarStyle Style { get; set; }
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public class GridCellValidatedEventArgs : GridEventArgs
    {
        public GridCellValidatedEventArgs(GridPanel panel, GridCell cell) : base(panel) { GridCell = cell; }
        public GridCell GridCell { get; }
    }

    /// <summary>A button shown in a grid cell.</summary>
    public class GridButtonXEditControl : Button
    {
        public GridCell EditorCell { get; private set; }
        public virtual void InitializeContext(GridCell cell, CellVisualStyle style) { EditorCell = cell; }
    }

    public partial class SuperGridControl
    {
        public event EventHandler<GridCellValidatedEventArgs> CellValidated;
        internal void RaiseCellValidated(GridCellValidatedEventArgs e) => CellValidated?.Invoke(this, e);
    }
    public class GridColorPickerEditControl : Button { }
}

namespace DevComponents.DotNetBar
{
    public partial class ElementStyle
    {
        public Color BackColor { get; set; }
        public int BackColorGradientAngle { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public eColorSchemePart TextColorSchemePart { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public int CornerDiameter { get; set; }
        public eStyleTextAlignment TextAlignment { get; set; }
        public eStyleTextAlignment TextLineAlignment { get; set; }
    }

    public partial class DockContainerItem
    {
        public Icon Icon { get; set; }
        public void Refresh() { Invalidate(); }
    }

    public partial class RibbonControl
    {
        public void RecalcLayout() { PerformLayout(); }
    }

    public partial class SuperTabCollection
    {
        public void Clear() { foreach (BaseItem t in this) Remove(t); }
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public partial class CellVisualStyle
    {
        public Style.Tbool AllowWrap { get; set; }
        public Style.Tbool AllowMultiLine { get; set; }
    }

    public partial class GridCell
    {
        public bool ReadOnly { get; set; }
    }
}

namespace DevComponents.Instrumentation
{
    public partial class GaugeControl
    {
        /// <summary>The value of the named pointer (0 when there is none).</summary>
        public double GetPointerValue(string name) => GetPointer(name)?.Value ?? 0;
        public void SetPointerValue(string name, double value) { GaugePointer p = GetPointer(name); if (p != null) p.Value = value; }
    }
}
