// Stand-in for DotNetBar's document docking and tab strip as the displays program (027 MelriZa) uses them:
// a DotNetBarManager keeps the bars of its dock sites; a document bar is a tool strip whose items
// (DockContainerItem) are tabs, each holding a control that the site shows under the bar when its tab is
// selected; SaveLayout/LoadLayout write and read the bars and their order as a small XML file.
// SuperTabStrip is a tool strip of tab items with one selected tab.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace DevComponents.DotNetBar
{
    public class DockTabChangeEventArgs : EventArgs
    {
        public DockTabChangeEventArgs(BaseItem oldTab, BaseItem newTab) { OldTab = oldTab; NewTab = newTab; }
        public BaseItem OldTab { get; }
        public BaseItem NewTab { get; }
    }
    public delegate void DockTabChangeEventHandler(object sender, DockTabChangeEventArgs e);

    public class DockTabClosingEventArgs : CancelEventArgs
    {
        public DockTabClosingEventArgs(DockContainerItem item) { DockContainerItem = item; }
        public DockContainerItem DockContainerItem { get; }
        public bool RemoveDockTab { get; set; }
    }
    public delegate void DockTabClosingEventHandler(object sender, DockTabClosingEventArgs e);

    public class ItemRemovedEventArgs : EventArgs
    {
        public ItemRemovedEventArgs(BaseItem parent) { Parent = parent; }
        public BaseItem Parent { get; }
    }

    /// <summary>A tab of a document bar holding one control.</summary>
    public partial class DockContainerItem : BaseItem
    {
        private Control control;
        public DockContainerItem() { CheckOnClick = false; }
        public DockContainerItem(string name, string text) : this() { Name = name; Text = text; }
        public Control Control
        {
            get { return control; }
            set { control = value; (Owner as Bar)?.ShowSelected(); }
        }
    }

    /// <summary>The container of the documents of a dock site.</summary>
    public class DocumentDockContainer { }

    public static class BarUtilities
    {
        public static bool AlwaysGenerateAccessibilityFocusEvent { get; set; }

        /// <summary>A new bar that docks as a document bar.</summary>
        public static Bar CreateDocumentBar()
        {
            return new Bar { DockSide = eDockSide.Document, GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top };
        }
    }

    public partial class Bar
    {
        private BaseItem selected;
        internal readonly Panel Host = new Panel { Dock = DockStyle.Fill };
        internal readonly Panel Content = new Panel { Dock = DockStyle.Fill };
        internal DotNetBarManager Manager;

        public event DockTabChangeEventHandler DockTabChange;
        public event DockTabClosingEventHandler DockTabClosing;

        public BaseItem SelectedDockTab
        {
            get { return selected; }
            set { Select(value); }
        }

        public void RecalcLayout() { PerformLayout(); Host.PerformLayout(); }

        /// <summary>Closes a tab as its close button would: the bar's and the manager's closing handlers may cancel it.</summary>
        public void CloseDockTab(DockContainerItem item)
        {
            var e = new DockTabClosingEventArgs(item);
            DockTabClosing?.Invoke(this, e);
            Manager?.RaiseDockTabClosing(this, e);
            if (e.Cancel) return;
            if (Items.Contains(item)) Items.Remove(item);
            Manager?.RaiseDockTabClosed(this, e);
        }

        protected override void OnItemRemoved(ToolStripItemEventArgs e)
        {
            base.OnItemRemoved(e);
            if (e.Item == selected) { selected = null; Select(Items.OfType<DockContainerItem>().FirstOrDefault()); }
        }

        private void Select(BaseItem item)
        {
            if (item == selected) { ShowSelected(); return; }
            BaseItem old = selected;
            selected = item;
            foreach (ToolStripItem i in Items) if (i is DockContainerItem d) d.Checked = d == item;
            ShowSelected();
            DockTabChange?.Invoke(this, new DockTabChangeEventArgs(old, item));
            Manager?.RaiseDockTabChange(this, new DockTabChangeEventArgs(old, item));
        }

        internal void ShowSelected()
        {
            Control c = (selected as DockContainerItem)?.Control;
            foreach (Control old in Content.Controls.Cast<Control>().ToList()) if (old != c) Content.Controls.Remove(old);
            if (c != null && c.Parent != Content) { c.Dock = DockStyle.Fill; Content.Controls.Add(c); }
            if (c != null) c.Visible = true;
        }
    }

    /// <summary>Places the bars of a site: each bar above its content, bars side by side or one under the other.</summary>
    public class DocumentUIManager
    {
        private readonly DockSite site;
        internal DocumentUIManager(DockSite site) { this.site = site; }

        public void Dock(Bar bar) { site.AddBar(bar, null, eDockSide.Right); }
        public void Dock(Bar referenceBar, Bar bar, eDockSide side) { site.AddBar(bar, referenceBar, side); }
    }

    /// <summary>A docking area of a form or user control.</summary>
    public class DockSite : Panel
    {
        private readonly List<Bar> bars = new List<Bar>();
        private DocumentUIManager uiManager;
        internal DotNetBarManager Manager;
        private bool vertical;

        /// <summary>
        /// This value is only stored: RecalcLayout splits the site evenly among its bars in AddBar
        /// order, whereas DotNetBar arranges the document bars of a site through its
        /// DocumentDockContainer.
        /// </summary>
        public DocumentDockContainer DocumentDockContainer { get; set; }
        public Color BackColor2 { get; set; }

        public DocumentUIManager GetDocumentUIManager() { return uiManager ?? (uiManager = new DocumentUIManager(this)); }

        internal void AddBar(Bar bar, Bar reference, eDockSide side)
        {
            if (reference != null) vertical = side == eDockSide.Top || side == eDockSide.Bottom;
            bar.Manager = Manager;
            if (!bars.Contains(bar))
            {
                int at = reference == null ? bars.Count : bars.IndexOf(reference) + (side == eDockSide.Top || side == eDockSide.Left ? 0 : 1);
                bars.Insert(Math.Max(0, Math.Min(at, bars.Count)), bar);
                if (bar.Host.Controls.Count == 0) { bar.Host.Controls.Add(bar.Content); bar.Host.Controls.Add(bar); }
                Controls.Add(bar.Host);
            }
            if (Manager != null && !Manager.Bars.Contains(bar)) Manager.Bars.AddDocked(bar);
            RecalcLayout();
        }

        internal void RemoveBar(Bar bar)
        {
            if (!bars.Remove(bar)) return;
            Controls.Remove(bar.Host);
            RecalcLayout();
        }

        internal IEnumerable<Bar> Bars => bars;

        public void RecalcLayout()
        {
            if (bars.Count == 0) return;
            int n = bars.Count;
            Size s = ClientSize;
            for (int i = 0; i < n; i++)
            {
                Panel h = bars[i].Host;
                h.Dock = DockStyle.None;
                h.Bounds = vertical ? new Rectangle(0, s.Height * i / n, s.Width, s.Height / n) : new Rectangle(s.Width * i / n, 0, s.Width / n, s.Height);
            }
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); RecalcLayout(); }
    }

    /// <summary>The bars of a manager; removing a bar takes it off its dock site.</summary>
    public class BarCollection : IEnumerable<Bar>
    {
        private readonly List<Bar> list = new List<Bar>();
        private readonly DotNetBarManager owner;
        internal BarCollection(DotNetBarManager owner) { this.owner = owner; }
        public int Count => list.Count;
        public Bar this[int index] => list[index];
        public Bar this[string name] => list.FirstOrDefault(b => b.Name == name);
        public bool Contains(Bar bar) => list.Contains(bar);
        public int IndexOf(Bar bar) => list.IndexOf(bar);
        internal void AddDocked(Bar bar) { list.Add(bar); }
        public void Add(Bar bar) { bar.Manager = owner; owner.FillDockSite?.AddBar(bar, null, eDockSide.Right); if (!list.Contains(bar)) list.Add(bar); }
        public void Remove(Bar bar)
        {
            if (!list.Remove(bar)) return;
            foreach (DockSite s in owner.Sites) s.RemoveBar(bar);
        }
        public void RemoveAt(int index) { Remove(list[index]); }
        public IEnumerator<Bar> GetEnumerator() => list.ToList().GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Keeps the bars of a form's or user control's dock sites and raises their tab events.</summary>
    public class DotNetBarManager : Component
    {
        private DockSite fill;
        public DotNetBarManager() { Bars = new BarCollection(this); }
        public DotNetBarManager(IContainer container) : this() { container?.Add(this); }

        public BarCollection Bars { get; }
        public List<eShortcut> AutoDispatchShortcuts { get; } = new List<eShortcut>();
        public DockSite BottomDockSite { get; set; }
        public DockSite LeftDockSite { get; set; }
        public DockSite RightDockSite { get; set; }
        public DockSite TopDockSite { get; set; }
        public DockSite ToolbarBottomDockSite { get; set; }
        public DockSite ToolbarLeftDockSite { get; set; }
        public DockSite ToolbarRightDockSite { get; set; }
        public DockSite ToolbarTopDockSite { get; set; }
        public DockSite FillDockSite { get => fill; set { fill = value; if (value != null) value.Manager = this; } }
        public bool EnableFullSizeDock { get; set; }
        /// <summary>
        /// The key is stored and never checked in this stub, while DotNetBar uses it to license the
        /// component at run time.
        /// </summary>
        public string LicenseKey { get; set; }
        public Form ParentForm { get; set; }
        public UserControl ParentUserControl { get; set; }
        /// <summary>
        /// Stored only, so bars keep the plain ToolStrip look, whereas DotNetBar renders its bars
        /// and items in the chosen style.
        /// </summary>
        public eDotNetBarStyle Style { get; set; }

        internal IEnumerable<DockSite> Sites => new[] { fill, BottomDockSite, LeftDockSite, RightDockSite, TopDockSite }.Where(s => s != null);

        public event EventHandler BarDock;
        public event DockTabChangeEventHandler DockTabChange;
        public event DockTabClosingEventHandler DockTabClosing;
        public event DockTabClosingEventHandler DockTabClosed;

        internal void RaiseDockTabChange(Bar bar, DockTabChangeEventArgs e) => DockTabChange?.Invoke(bar, e);
        internal void RaiseDockTabClosing(Bar bar, DockTabClosingEventArgs e) => DockTabClosing?.Invoke(bar, e);
        internal void RaiseDockTabClosed(Bar bar, DockTabClosingEventArgs e) => DockTabClosed?.Invoke(bar, e);

        /// <summary>Writes the fill site's bars in order: name, orientation, size, and the text of each tab.</summary>
        public void SaveLayout(string fileName)
        {
            var root = new XElement("dotnetbarlayout");
            var dock = new XElement("dockcontainer", new XAttribute("w", fill?.Width ?? 0), new XAttribute("h", fill?.Height ?? 0));
            root.Add(dock);
            int order = 0;
            foreach (Bar b in fill == null ? Enumerable.Empty<Bar>() : fill.Bars)
                dock.Add(new XElement("barcontainer", new XAttribute("name", b.Name ?? ""), new XAttribute("order", order++),
                                      new XAttribute("w", b.Host.Width), new XAttribute("h", b.Host.Height),
                                      b.Items.OfType<DockContainerItem>().Select(i => new XElement("dockitem", new XAttribute("text", i.Text ?? "")))));
            root.Save(fileName);
        }

        /// <summary>Reads a layout written by SaveLayout: the bars it names are put on the fill site in that order.</summary>
        public void LoadLayout(string fileName)
        {
            if (fill == null || !System.IO.File.Exists(fileName)) return;
            XElement root = XElement.Load(fileName);
            foreach (XElement bc in root.Descendants("barcontainer"))
            {
                Bar b = Bars[(string)bc.Attribute("name")];
                if (b != null) { fill.RemoveBar(b); fill.AddBar(b, null, eDockSide.Right); BarDock?.Invoke(b, EventArgs.Empty); }
            }
        }
    }

    public class SuperTabStripSelectedTabChangedEventArgs : EventArgs
    {
        public SuperTabStripSelectedTabChangedEventArgs(BaseItem oldValue, BaseItem newValue) { OldValue = oldValue; NewValue = newValue; }
        public BaseItem OldValue { get; }
        public BaseItem NewValue { get; }
    }

    /// <summary>A page tab of a SuperTabStrip.</summary>
    public partial class SuperTabItem : BaseItem
    {
        public SuperTabItem() { DoubleClickEnabled = true; }
        public Font TabFont { get; set; }
        public Font SelectedTabFont { get; set; }
        public eTabItemColor PredefinedColor { get; set; }
        public new string Tooltip { get { return ToolTipText; } set { ToolTipText = value; } }
    }

    public class SuperTabControlBox : BaseItem
    {
        public BaseItem CloseBox { get; } = new BaseItem();
        public BaseItem MenuBox { get; } = new BaseItem();
    }

    /// <summary>The tabs of a SuperTabStrip, found by index or by name.</summary>
    public partial class SuperTabCollection : IEnumerable<BaseItem>
    {
        private readonly SuperTabStrip strip;
        internal SuperTabCollection(SuperTabStrip strip) { this.strip = strip; }
        private IEnumerable<BaseItem> Tabs => strip.Items.OfType<BaseItem>();
        public int Count => Tabs.Count();
        public BaseItem this[int index] => Tabs.ElementAt(index);
        public BaseItem this[string name] => Tabs.FirstOrDefault(t => t.Name == name);
        public bool Contains(string name) => Tabs.Any(t => t.Name == name);
        public bool Contains(BaseItem item) => Tabs.Contains(item);
        public int IndexOf(BaseItem item) => Tabs.ToList().IndexOf(item);
        public void Add(BaseItem item) { strip.AddTab(item); }
        public void Remove(BaseItem item) { strip.RemoveTab(item); }
        public IEnumerator<BaseItem> GetEnumerator() => Tabs.ToList().GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A strip of page tabs: one tab is selected; a tab's close item removes it.</summary>
    public class SuperTabStrip : ToolStrip, ISupportInitialize
    {
        private BaseItem selected;
        private bool closeButtons;

        public SuperTabStrip() { Tabs = new SuperTabCollection(this); GripStyle = ToolStripGripStyle.Hidden; }
        public void BeginInit() { }
        public void EndInit() { }

        public SuperTabCollection Tabs { get; }
        public bool AutoSelectAttachedControl { get; set; }
        /// <summary>
        /// Settings on this style are never used in painting here, whereas DotNetBar draws the
        /// strip's background from it.
        /// </summary>
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        public bool ReorderTabsEnabled { get; set; }
        public Font SelectedTabFont { get; set; }
        public Font TabFont { get; set; }
        public Image TabCloseButtonHot { get; set; }

        public event EventHandler ItemClick;
        public event EventHandler<ItemRemovedEventArgs> ItemRemoved;
        public event EventHandler<SuperTabStripSelectedTabChangedEventArgs> SelectedTabChanged;

        /// <summary>Close buttons: a right-click on a tab offers to close it.</summary>
        public bool CloseButtonOnTabsVisible { get => closeButtons; set => closeButtons = value; }

        public BaseItem SelectedTab
        {
            get { return selected; }
            set
            {
                if (value == selected) return;
                BaseItem old = selected;
                selected = value;
                foreach (BaseItem t in Tabs)
                {
                    t.Checked = t == value;
                    SetTabFont(t);
                }
                SelectedTabChanged?.Invoke(this, new SuperTabStripSelectedTabChangedEventArgs(old, value));
            }
        }

        public int SelectedTabIndex
        {
            get { return selected == null ? -1 : Tabs.IndexOf(selected); }
            set { SelectedTab = value < 0 || value >= Tabs.Count ? null : Tabs[value]; }
        }

        public BaseItem GetItem(string name) => Tabs[name];
        public void RecalcLayout() { PerformLayout(); }

        /// <summary>As high as the highest shown tab (the designer's height without one): Mono's horizontal tool strip
        /// gives its current height, so a strip docked 10 px high squeezed its tabs to boxes without text.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            Size size = base.GetPreferredSize(proposedSize);
            int tab = Items.OfType<BaseItem>().Where(t => t.Available).Select(t => t.GetPreferredSize(Size.Empty).Height + t.Margin.Vertical).DefaultIfEmpty(0).Max();
            return tab == 0 ? size : new Size(size.Width, tab + Padding.Vertical);
        }

        public bool SelectNextTab()
        {
            List<BaseItem> visible = Tabs.Where(t => t.Available).ToList();
            if (visible.Count == 0) return false;
            int i = visible.IndexOf(selected);
            SelectedTab = visible[(i + 1) % visible.Count];
            return true;
        }

        /// <summary>A tab in its tab font, the selected one in its selected font (when it is added, too).</summary>
        private void SetTabFont(BaseItem t)
        {
            if (t is SuperTabItem s && s.SelectedTabFont != null) t.Font = t == selected ? s.SelectedTabFont : s.TabFont ?? Font;
        }

        internal void AddTab(BaseItem item)
        {
            Items.Add(item);
            SetTabFont(item);
            item.Click += (s, e) => { SelectedTab = item; ItemClick?.Invoke(item, e); };
            item.MouseUp += (s, e) =>
            {
                if (e.Button != MouseButtons.Right || !closeButtons) return;
                var menu = new ContextMenuStrip();
                menu.Items.Add("Close", null, (a, b) => RemoveTab(item));
                menu.Show(this, PointToClient(Cursor.Position));
            };
        }

        internal void RemoveTab(BaseItem item)
        {
            if (!Items.Contains(item)) return;
            Items.Remove(item);
            if (selected == item) { selected = null; SelectedTab = Tabs.FirstOrDefault(t => t.Available); }
            ItemRemoved?.Invoke(item, new ItemRemovedEventArgs(null));
        }
    }
}
