// Stand-in for the DotNetBar controls of the device editor (020): CheckBoxX, LabelX, the tab control with its
// panels and items, DoubleInput, the DataGridViewX and its label column, CircularProgress and the bar's text and
// label items, each on the nearest WinForms control.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    [Flags] public enum eBorderSide { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8, All = 15 }
    public enum eTabLayoutType { FitContainer, FixedWithNavigationBox, MultilineNoNavigationBox, MultilineWithNavigationBox }

    public partial class ElementStyle
    {
        public eBorderSide BorderSide { get; set; }
    }

    /// <summary>A label drawing its text aligned as TextAlignment says.</summary>
    public class LabelX : Label
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public StringAlignment TextAlignment
        {
            get => TextAlign == ContentAlignment.MiddleCenter ? StringAlignment.Center : TextAlign == ContentAlignment.MiddleRight ? StringAlignment.Far : StringAlignment.Near;
            set => TextAlign = value == StringAlignment.Center ? ContentAlignment.MiddleCenter : value == StringAlignment.Far ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
        }
        public StringAlignment TextLineAlignment { get; set; }
        public bool WordWrap { get; set; }
    }

    /// <summary>The panel of one tab: a tab page, titled by its tab item.</summary>
    public class TabControlPanel : TabPage
    {
        public TabItem TabItem { get; set; }
        public Color DisabledBackColor { get; set; }
        public ElementStyle Style { get; } = new ElementStyle();
    }

    /// <summary>One tab of a TabControl: names the panel it shows (AttachedControl) and gives it its title.</summary>
    public class TabItem : Component
    {
        private string text;
        private bool visible = true;
        public TabItem() { }
        public TabItem(IContainer container) { container?.Add(this); }

        internal TabControl Owner;
        public Control AttachedControl { get; set; }
        public string Name { get; set; }
        public Image Image { get; set; }
        public string Tooltip { get; set; }
        public string Text { get => text; set { text = value; if (AttachedControl != null) AttachedControl.Text = value; } }

        /// <summary>A hidden tab's page leaves the tab control until it is shown again.</summary>
        public bool Visible { get => visible; set { visible = value; Owner?.ShowPages(); } }
    }

    /// <summary>The tabs of a TabControl, in the order they are shown, found by index or name.</summary>
    public class TabsCollection : List<TabItem>
    {
        private readonly TabControl owner;
        internal TabsCollection(TabControl owner) { this.owner = owner; }
        // Looked up by name ignoring case: the editor asks for "Bp2Band" where the designer names "Bp2band".
        public TabItem this[string name] => Find(t => string.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase));
        public new void Add(TabItem item) { item.Owner = owner; base.Add(item); owner.ShowPages(); }
        public new void Remove(TabItem item) { if (item == null) return; base.Remove(item); item.Owner = null; owner.ShowPages(); }
    }

    public class TabStripTabChangedEventArgs : EventArgs
    {
        public TabItem OldTab { get; }
        public TabItem NewTab { get; }
        public TabStripTabChangedEventArgs(TabItem oldTab, TabItem newTab) { OldTab = oldTab; NewTab = newTab; }
    }

    /// <summary>A tab control: the visible tab items' panels are its tab pages, in the tabs' order.</summary>
    public class TabControl : System.Windows.Forms.TabControl, ISupportInitialize
    {
        private TabItem current;
        private bool showing;
        public TabControl() { Tabs = new TabsCollection(this); }

        public TabsCollection Tabs { get; }
        public bool CanReorderTabs { get; set; }
        public bool CloseButtonOnTabsAlwaysDisplayed { get; set; }
        public Font SelectedTabFont { get; set; }
        public eTabLayoutType TabLayoutType { get; set; }
        public event EventHandler<TabStripTabChangedEventArgs> SelectedTabChanged;

        public void BeginInit() { }
        public void EndInit() { }

        public new TabItem SelectedTab
        {
            get => Tabs.FirstOrDefault(t => t.AttachedControl != null && t.AttachedControl == base.SelectedTab);
            set { if (value?.AttachedControl is TabPage page && TabPages.Contains(page)) base.SelectedTab = page; }
        }

        public int SelectedTabIndex { get => SelectedTab == null ? -1 : Tabs.IndexOf(SelectedTab); set { if (value >= 0 && value < Tabs.Count) SelectedTab = Tabs[value]; } }

        /// <summary>Lays the visible tabs' panels out as pages, titled by their items.</summary>
        internal void ShowPages()
        {
            TabItem selected = SelectedTab;
            showing = true;
            var pages = Tabs.Where(t => t.Visible && t.AttachedControl is TabPage).Select(t => (TabPage)t.AttachedControl).ToList();
            // A panel not yet tied to its tab stays: the designers add the tabs before they attach the panels, and the
            // controls' texts are looked up by walking the control's children right after (the panels were left out).
            foreach (TabPage page in TabPages.Cast<TabPage>().ToList())
                if (!pages.Contains(page) && page is TabControlPanel panel && panel.TabItem != null) TabPages.Remove(page);
            for (int i = 0; i < pages.Count; i++)
            {
                TabItem item = Tabs.First(t => t.AttachedControl == pages[i]);
                pages[i].Text = item.Text;
                if (TabPages.IndexOf(pages[i]) != i) { TabPages.Remove(pages[i]); TabPages.Insert(Math.Min(i, TabPages.Count), pages[i]); }
            }
            showing = false;
            if (selected != null) SelectedTab = selected;
            Changed();
        }

        private void Changed()
        {
            TabItem now = SelectedTab;
            if (now == current) return;
            TabItem old = current;
            current = now;
            SelectedTabChanged?.Invoke(this, new TabStripTabChangedEventArgs(old, now));
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (!showing) Changed();
        }
    }

    /// <summary>A text box in a bar: the bar shows its text box in its place.</summary>
    public partial class TextBoxItem : BaseItem
    {
        internal readonly ToolStripTextBox Box = new ToolStripTextBox();
        public TextBoxItem() { Box.KeyDown += (s, e) => KeyDown?.Invoke(this, e); Box.TextChanged += (s, e) => base.Text = Box.Text; }
        public new event KeyEventHandler KeyDown;
        public Color WatermarkColor { get; set; }
        public string Tooltip { get => Box.ToolTipText; set => Box.ToolTipText = value; }
        public int TextBoxWidth { get => Box.Width; set => Box.Width = value; }
        public override string Text { get => Box.Text; set => Box.Text = value; }
        public string WatermarkText { get; set; }
        public string ControlText { get => Text; set => Text = value; }
    }

    /// <summary>A label in a bar: its image or text.</summary>
    public class LabelItem : BaseItem
    {
        public LabelItem() { Enabled = false; }
    }

    public partial class Bar
    {
        public bool AntiAlias { get; set; }
        public new eDotNetBarStyle Style { get; set; }

        /// <summary>A text box item shows its text box in its own place.</summary>
        protected override void OnItemAdded(ToolStripItemEventArgs e)
        {
            base.OnItemAdded(e);
            if (e.Item is TextBoxItem t && !Items.Contains(t.Box))
            {
                t.Visible = false;
                Items.Insert(Items.IndexOf(t) + 1, t.Box);
            }
            else if (e.Item is DockContainerItem item)
            {
                item.Click += (s, a) => Select(item);
                if (selected == null) Select(item);
            }
        }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>A check box.</summary>
    public class CheckBoxX : CheckBox
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eCheckBoxPosition CheckBoxPosition { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public object CheckValue { get; set; }
    }

    /// <summary>A data grid view.</summary>
    public partial class DataGridViewX : DataGridView
    {
        public bool PaintEnhancedSelection { get; set; }
        public bool SelectAllSignVisible { get; set; }

        /// <summary>Mono's grid throws in its paint (RefreshScrollBars) while it has no column and is narrower than its
        /// row headers, and the exception ends the thread's message loops (Application.Exit closes every window): such a
        /// grid paints its background alone.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (ColumnCount == 0 && RowHeadersVisible && Width < RowHeadersWidth) e.Graphics.Clear(BackgroundColor);
            else base.OnPaint(e);
        }
    }

    /// <summary>A read-only text column of a data grid view.</summary>
    public class DataGridViewLabelXColumn : DataGridViewTextBoxColumn
    {
        public DataGridViewLabelXColumn() { ReadOnly = true; }
        public StringAlignment TextAlignment { get; set; }
    }

    /// <summary>A busy indicator: a turning arc while running, with the progress text in the middle when shown.</summary>
    public class CircularProgress : Control
    {
        private readonly Timer timer = new Timer();
        private int angle;
        private bool running;
        public CircularProgress()
        {
            DoubleBuffered = true;
            timer.Tick += (s, e) => { angle = (angle + 30) % 360; Invalidate(); };
        }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        public int AnimationSpeed { get; set; } = 100;
        public int Value { get; set; }
        public bool ProgressTextVisible { get; set; }
        public string ProgressText { get; set; }
        public Color ProgressTextColor { get; set; } = Color.Black;
        public bool IsRunning
        {
            get => running;
            set { running = value; timer.Interval = Math.Max(10, AnimationSpeed); timer.Enabled = value; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int size = Math.Max(4, Math.Min(Width, Height) - 8);
            var box = new Rectangle((Width - size) / 2, (Height - size) / 2, size, size);
            using (var pen = new Pen(SystemColors.Highlight, 3)) e.Graphics.DrawArc(pen, box, angle, running ? 270 : 360);
            if (ProgressTextVisible && !string.IsNullOrEmpty(ProgressText))
                TextRenderer.DrawText(e.Graphics, ProgressText, Font, box, ProgressTextColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }

        protected override void Dispose(bool disposing) { if (disposing) timer.Dispose(); base.Dispose(disposing); }
    }
}

namespace DevComponents.Editors
{
    using DevComponents.DotNetBar;

    /// <summary>A number input: a NumericUpDown of doubles shown with DisplayFormat's decimals.</summary>
    public class DoubleInput : NumericInputBase
    {
        private string displayFormat;
        public DoubleInput() { Minimum = decimal.MinValue; Maximum = decimal.MaxValue; DecimalPlaces = 2; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public InputButtonSettings ButtonFreeText { get; } = new InputButtonSettings();
        public bool ShowUpDown { get; set; } = true;
        public double MinValue { get => (double)Minimum; set => Minimum = (decimal)value; }
        public double MaxValue { get => (double)Maximum; set => Maximum = (decimal)value; }
        public new double Increment { get => (double)base.Increment; set => base.Increment = (decimal)value; }
        public new double Value { get => (double)base.Value; set => base.Value = Math.Max(Minimum, Math.Min(Maximum, (decimal)value)); }

        /// <summary>A format such as "0.000" shows that many decimals.</summary>
        public string DisplayFormat
        {
            get => displayFormat;
            set { displayFormat = value; int dot = (value ?? "").IndexOf('.'); DecimalPlaces = dot < 0 ? 0 : Math.Min(10, value.Length - dot - 1); }
        }
    }
}
