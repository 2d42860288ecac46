// Stand-in for the DevComponents types the calibration editor (034 DalmeTra) uses, each on the nearest WinForms type:
// AdvTree a TreeView whose nodes (AdvTree.Node) are TreeNodes with cells and a data key, the older TreeGX likewise,
// NavigationPane/SuperTabControl panels of controls, RadialMenuContainer/ComboBoxItem bar items.
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public partial class Bar
    {
        // A bar's own enabled state, as the tools read it back to restore it: a form disabled while a dialog of its is
        // open (Mono disables the owner form itself) does not count.
        private bool? ownEnabled;
        public new bool Enabled { get { return ownEnabled ?? base.Enabled; } set { ownEnabled = value; base.Enabled = value; } }
    }

    public partial class ColorScheme
    {
        public Color BarCaptionInactiveBackground { get; set; }
        public Color MenuSide2 { get; set; }
        public Color MenuUnusedBackground { get; set; }
    }

    public partial class SubItemsCollection
    {
        public BaseItem this[string name] => Find(i => string.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public partial class SuperTooltip
    {
        public bool PositionBelowControl { get; set; }
    }

    public partial class ComboBoxItem : BaseItem
    {
        public ComboBox ComboBoxEx { get; } = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        public ComboBox.ObjectCollection Items => ComboBoxEx.Items;
        public int SelectedIndex { get { return ComboBoxEx.SelectedIndex; } set { ComboBoxEx.SelectedIndex = value; } }
        public object SelectedItem { get { return ComboBoxEx.SelectedItem; } set { ComboBoxEx.SelectedItem = value; } }
        public int ComboWidth { get { return ComboBoxEx.Width; } set { ComboBoxEx.Width = value; } }
        public int ItemHeight { get; set; }
        public int DropDownHeight { get { return ComboBoxEx.DropDownHeight; } set { ComboBoxEx.DropDownHeight = value; } }
        public ComboBoxStyle DropDownStyle { get { return ComboBoxEx.DropDownStyle; } set { ComboBoxEx.DropDownStyle = value; } }
        public event EventHandler SelectedIndexChanged { add { ComboBoxEx.SelectedIndexChanged += value; } remove { ComboBoxEx.SelectedIndexChanged -= value; } }
    }

    public class RadialMenuContainer : BaseItem
    {
        public SubItemsCollection SubItems { get; } = new SubItemsCollection();
        public Point MenuLocation { get; set; }
        public int Diameter { get; set; }
        private bool expanded;
        private ContextMenuStrip menu;
        public bool Expanded
        {
            get { return expanded; }
            set
            {
                bool was = expanded;
                expanded = value;
                if (value && !was) ShowMenu();
                if (was && !value) { menu?.Close(); Closed?.Invoke(this, EventArgs.Empty); }
            }
        }
        public event EventHandler Closed;
        // Shown as a pop-up menu at MenuLocation (on the screen): each item with its image and tooltip (the spacers, with
        // neither, left out); a click on one runs its Click before the menu closes (Mono closes a menu before it raises
        // its item's click, and the container's closing is where its owner lets go of the items); the menu closing (an
        // item chosen, a click elsewhere, Esc) closes the container.
        private void ShowMenu()
        {
            menu = new ContextMenuStrip { ImageScalingSize = new Size(24, 24) };
            foreach (BaseItem item in SubItems)
            {
                if (item.Image == null && string.IsNullOrEmpty(item.Tooltip)) continue;
                menu.Items.Add(new ToolStripMenuItem(item.Tooltip, item.Image) { Enabled = item.Enabled, Tag = item });
            }
            menu.ItemClicked += (s, a) => ((BaseItem)a.ClickedItem.Tag).PerformClick();
            menu.Closed += (s, a) => { if (expanded) Expanded = false; };
            menu.Show(MenuLocation);
        }
    }

    public partial class ButtonItem
    {
        public string OptionGroup { get; set; }
    }

    public partial class SuperTabItem
    {
        public bool GlobalItem { get; set; }
        public Control AttachedControl { get; set; }
    }

    public partial class ElementStyle
    {
        public string Description { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingBottom { get; set; }
        public int MarginLeft { get; set; }
    }

    public class NavigationPanePanel : Panel
    {
        public Color DisabledBackColor { get; set; }
        public BaseItem ParentItem { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public ElementStyle Style { get; } = new ElementStyle();
        public bool CanvasColor { get; set; }
    }

    public class NavigationPane : Panel
    {
        public bool CanCollapse { get; set; }
        public bool ConfigureAddRemoveVisible { get; set; }
        public bool ConfigureItemVisible { get; set; }
        public bool ConfigureNavOptionsVisible { get; set; }
        public bool ConfigureShowHideVisible { get; set; }
        public int ItemPaddingBottom { get; set; }
        public int ItemPaddingTop { get; set; }
        public SubItemsCollection Items { get; } = new SubItemsCollection();
        public int NavigationBarHeight { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public PanelEx TitlePanel { get; } = new PanelEx();
        private bool expanded = true;
        public bool Expanded { get { return expanded; } set { if (expanded == value) return; expanded = value; ExpandedChanged?.Invoke(this, new ExpandedChangeEventArgs(eEventSource.Code, value)); } }
        public event ExpandChangeEventHandler ExpandedChanged;

        // The navigation bar at the pane's foot: one button per item, one above the other; a click checks its item (the
        // others unchecked) and the checked item's panel (the one whose ParentItem it is) comes to the front.
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            var bar = new ToolStrip { Dock = DockStyle.Bottom, GripStyle = ToolStripGripStyle.Hidden, LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow };
            foreach (BaseItem item in Items)
            {
                bar.Items.Add(item);
                item.Click += (s, e) => { foreach (BaseItem i in Items) i.Checked = i == s; };
                item.CheckedChanged += (s, e) => ShowPanel((BaseItem)s);
                ShowPanel(item);
            }
            Controls.Add(bar);
        }

        private void ShowPanel(BaseItem item)
        {
            if (item.Checked) Controls.OfType<NavigationPanePanel>().FirstOrDefault(p => p.ParentItem == item)?.BringToFront();
        }
    }

    public class SuperTabControlPanel : TabPage
    {
        public SuperTabItem TabItem { get; set; }
    }

    public class SuperTabControl : System.Windows.Forms.TabControl, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public SubItemsCollection Tabs { get; } = new SubItemsCollection();
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        public bool ReorderTabsEnabled { get; set; }
        public Font SelectedTabFont { get; set; }
        public int SelectedTabIndex { get { return SelectedIndex; } set { SelectedIndex = value; } }
        public Font TabFont { get; set; }
        public eTabStripStyle TabStyle { get; set; }
    }

    public enum eTabStripStyle { Office2007Document, Office2010BackstageBlue, VisualStudio2008Dock, Metro }
}

namespace DevComponents.AdvTree
{
    public enum eExpandButtonType { Triangle, Rectangle, Ellipse }

    /// <summary>An AdvTree node is a tree-view node with cells and a data key.</summary>
    public partial class Node : TreeNode
    {
        public Node(string text) : this() { Text = text; }
        internal string CellsText;
        public object DataKey { get; set; }
        public bool Expanded { get { return IsExpanded; } set { if (value) Expand(); else Collapse(); } }
        public new Node Parent => base.Parent as Node;
        public ColumnHeaderCollection NodesColumns { get; } = new ColumnHeaderCollection();
        public bool DragDropEnabled { get; set; } = true;
        public string Tooltip { get { return ToolTipText; } set { ToolTipText = value; } }
        public bool Visible { get; set; } = true;
        public void SetSelectedCell(Cell cell) { }
    }

    /// <summary>A node's cells, also found by their name (as the editor's tree reads its value and notes cells).</summary>
    public class CellCollection : List<Cell>
    {
        private readonly Node owner;
        public CellCollection(Node owner) { this.owner = owner; }
        public new void Add(Cell cell) { cell.Owner = owner; base.Add(cell); }
        public Cell this[string name] => Find(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public partial class Cell
    {
        public Cell(string text) : this() { Text = text; }
        public Cell() { }
        public string Tooltip { get; set; }
        public Rectangle Bounds { get; set; }
    }

    public class ColumnHeader : Component
    {
        public ColumnHeader() { }
        public ColumnHeader(string text) { Text = text; }
        public string Name { get; set; }
        public string Text { get; set; }
        public string DataFieldName { get; set; }
        public ColumnWidth Width { get; } = new ColumnWidth();
        public bool Visible { get; set; } = true;
        public bool SortingEnabled { get; set; }
        public int DisplayIndex { get; set; }
        public eSortDirection SortDirection { get; set; }
        public bool StretchToFill { get; set; }
        public bool Editable { get; set; }
        public void Sort() { }
        public void Sort(bool reverse) { }
        public System.Collections.IComparer SortComparer { get; set; }
        public System.Collections.IComparer SortComparerReverse { get; set; }
    }
    public enum eSortDirection { None, Ascending, Descending }

    public class ColumnWidth { public bool AutoSizeMinHeader { get; set; } public int Absolute { get; set; } public int Relative { get; set; } public bool AutoSize { get; set; } }

    public class ColumnHeaderCollection : List<ColumnHeader>
    {
        public ColumnHeader this[string name] => Find(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        public event SortEventHandler SortCells;
        public void OnSortCells(ColumnHeader column) { SortCells?.Invoke(this, new SortEventArgs(column)); }
    }
    public delegate void SortEventHandler(object sender, SortEventArgs e);


    public class NodeConnector : Component
    {
        public Color LineColor { get; set; }
        public int LineWidth { get; set; }
    }

    public class TreeNodeMouseEventArgs : MouseEventArgs
    {
        public TreeNodeMouseEventArgs(Node node, MouseButtons button, int clicks, int x, int y) : base(button, clicks, x, y, 0) { Node = node; }
        public Node Node { get; }
    }
    public delegate void TreeNodeMouseEventHandler(object sender, TreeNodeMouseEventArgs e);

    public class AdvTreeNodeEventArgs : EventArgs
    {
        public AdvTreeNodeEventArgs(eTreeAction action, Node node) { Action = action; Node = node; }
        public eTreeAction Action { get; }
        public Node Node { get; }
    }
    public delegate void AdvTreeNodeEventHandler(object sender, AdvTreeNodeEventArgs e);
    public enum eTreeAction { Code, Mouse, Keyboard, Expand, Collapse }

    public class SortEventArgs : CancelEventArgs
    {
        public SortEventArgs(ColumnHeader column) { Column = column; }
        public ColumnHeader ColumnHeader => Column;
        public ColumnHeader Column { get; }
    }

    /// <summary>The multi-column tree: a TreeView of Nodes with its column headers.</summary>
    public class AdvTree : TreeView, ISupportInitialize
    {
        // A node whose own text is empty shows its cells (the columns) side by side.
        public AdvTree() { DrawMode = TreeViewDrawMode.OwnerDrawText; }
        protected override void OnDrawNode(DrawTreeNodeEventArgs e)
        {
            string text = e.Node.Text;
            if (e.Node is Node n && (string.IsNullOrEmpty(text) || text == n.CellsText))
            {
                string shown = text;
                text = string.Join("   ", Shown(n).ConvertAll(c => c.Text));
                // Taken as the node's text, so the node can be clicked where it is shown; a cell changed later shows
                // when the node is drawn again.
                if (text.Length > 0 && text != shown)
                {
                    n.CellsText = text;
                    BeginInvoke((Action)(() => { if (n.Text == shown) n.Text = text; }));
                }
            }
            bool selected = (e.State & TreeNodeStates.Selected) != 0;
            var bounds = new Rectangle(e.Bounds.X, e.Bounds.Y, Math.Max(e.Bounds.Width, TextRenderer.MeasureText(text ?? "", Font).Width + 4), e.Bounds.Height);
            if (selected) e.Graphics.FillRectangle(SystemBrushes.Highlight, bounds);
            if (!selected && e.Node is Node cn && text == cn.CellsText)
            {
                // Each cell drawn on its own back colour (as the comparison marks the cells that differ).
                int x = bounds.X;
                foreach (var c in Shown(cn))
                {
                    var cb = new Rectangle(x, bounds.Y, TextRenderer.MeasureText(c.Text + "   ", Font).Width, bounds.Height);
                    if (c.StyleNormal != null && !c.StyleNormal.BackColor.IsEmpty)
                        using (var b = new SolidBrush(c.StyleNormal.BackColor)) e.Graphics.FillRectangle(b, cb);
                    TextRenderer.DrawText(e.Graphics, c.Text, Font, cb, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
                    x = cb.Right;
                }
            }
            else
                TextRenderer.DrawText(e.Graphics, text, Font, bounds, selected ? SystemColors.HighlightText : ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            base.OnDrawNode(e);
        }
        // The cells with text whose column (the parent's column of the same place) is not hidden.
        private static List<Cell> Shown(Node n)
        {
            var columns = (n.Parent as Node)?.NodesColumns;
            return n.Cells.FindAll(c => !string.IsNullOrEmpty(c.Text) && (columns == null || columns.Count <= n.Cells.IndexOf(c) || columns[n.Cells.IndexOf(c)].Visible));
        }
        public void BeginInit() { }
        public void EndInit() { }
        public ColumnHeaderCollection Columns { get; } = new ColumnHeaderCollection();
        public new Node SelectedNode { get { return base.SelectedNode as Node; } set { base.SelectedNode = value; } }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
        public NodeConnector NodesConnector { get; set; }
        public DevComponents.DotNetBar.ElementStyle NodeStyle { get; set; }
        public List<DevComponents.DotNetBar.ElementStyle> Styles { get; } = new List<DevComponents.DotNetBar.ElementStyle>();
        public eExpandButtonType ExpandButtonType { get; set; }
        public bool ColumnsVisible { get; set; } = true;
        public bool GridRowLines { get; set; }
        public bool GridColumnLines { get; set; }
        public bool DragDropEnabled { get; set; }
        public bool MultiSelect { get; set; }
        public DevComponents.DotNetBar.eDotNetBarStyle Style { get; set; }
        public string LicenseKey { get; set; }
        public bool DragDropNodeCopyEnabled { get; set; }
        public bool DeepSort { get; set; }
        public DevComponents.DotNetBar.ElementStyle NodeStyleSelected { get; set; }
        public List<Node> SelectedNodes => SelectedNode == null ? new List<Node>() : new List<Node> { SelectedNode };
        public void ClearAndDisposeAllNodes() { Nodes.Clear(); }

        public event AdvTreeNodeEventHandler AfterNodeSelect;
        public new event AdvTreeNodeEventHandler AfterExpand;
        public new event AdvTreeNodeEventHandler AfterCollapse;
        public event TreeNodeMouseEventHandler NodeClick;
        public event TreeNodeMouseEventHandler NodeDoubleClick;
        public event TreeNodeMouseEventHandler NodeMouseDown;
        public event EventHandler SelectionChanged;
        public event MouseEventHandler ColumnHeaderMouseDown;
        public event EventHandler<SortEventArgs> BeforeSort;

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            AfterNodeSelect?.Invoke(this, new AdvTreeNodeEventArgs(eTreeAction.Code, e.Node as Node));
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }
        protected override void OnAfterExpand(TreeViewEventArgs e)
        {
            base.OnAfterExpand(e);
            AfterExpand?.Invoke(this, new AdvTreeNodeEventArgs(eTreeAction.Expand, e.Node as Node));
        }
        protected override void OnAfterCollapse(TreeViewEventArgs e)
        {
            base.OnAfterCollapse(e);
            AfterCollapse?.Invoke(this, new AdvTreeNodeEventArgs(eTreeAction.Collapse, e.Node as Node));
        }
        protected override void OnNodeMouseClick(TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseClick(e);
            NodeClick?.Invoke(this, new TreeNodeMouseEventArgs(e.Node as Node, e.Button, e.Clicks, e.X, e.Y));
        }
        protected override void OnNodeMouseDoubleClick(TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseDoubleClick(e);
            NodeDoubleClick?.Invoke(this, new TreeNodeMouseEventArgs(e.Node as Node, e.Button, e.Clicks, e.X, e.Y));
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var n = GetNodeAt(e.X, e.Y) as Node;
            if (n != null) NodeMouseDown?.Invoke(this, new TreeNodeMouseEventArgs(n, e.Button, e.Clicks, e.X, e.Y));
        }
    }
}

namespace DevComponents.Tree
{
    public enum eStyleBorderType { None, Solid }
    public enum eCornerType { Square, Rounded }
    public enum eColorSchemePart { None, PanelBackground, PanelBackground2, PanelBorder, ButtonMouseOver }

    public class ElementStyle : Component
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public int BackColorGradientAngle { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public int BorderTopWidth { get; set; }
        public Color BorderColor { get; set; }
        public eCornerType CornerType { get; set; }
        public int CornerDiameter { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public Color TextColor { get; set; }
        // A style keeps the control font until one is set.
        public Font Font { get; set; } = Control.DefaultFont;
    }

    public class NodeConnector : Component
    {
        public Color LineColor { get; set; }
        public int LineWidth { get; set; }
    }

    /// <summary>A node of the map tree: the AdvTree node.</summary>
    public class Node : DevComponents.AdvTree.Node
    {
        public Node() { }
        public Node(string text) : base(text) { }
        public new ElementStyle Style { get; set; }
    }

    public class Cell : DevComponents.AdvTree.Cell
    {
        public Cell() { }
        public Cell(string text) : base(text) { }
    }

    /// <summary>The map tree: a TreeView of Nodes.</summary>
    public class TreeGX : TreeView, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public ElementStyle BackgroundStyle { get; set; } = new ElementStyle();
        public NodeConnector NodesConnector { get; set; }
        public NodeConnector RootConnector { get; set; }
        public NodeConnector LinkConnector { get; set; }
        public ElementStyle NodeStyle { get; set; }
        public List<ElementStyle> Styles { get; } = new List<ElementStyle>();
        public bool CommandBackColorGradientAngle { get; set; }
        public int CommandMouseOverBackColorGradientAngle { get; set; }
        public eColorSchemePart CommandMouseOverBackColor2SchemePart { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public string LicenseKey { get; set; }
        public float Zoom { get; set; } = 1;
        public bool SuspendPaint { get; set; }
        public Size AutoScrollMinSize { get; set; }
        public new Node SelectedNode { get { return base.SelectedNode as Node; } set { base.SelectedNode = value; } }
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public class GridRowActivatedEventArgs : GridEventArgs
    {
        public GridRowActivatedEventArgs(GridPanel panel, GridRow oldRow, GridRow newRow) : base(panel) { OldActiveRow = oldRow; NewActiveRow = newRow; }
        public GridRow OldActiveRow { get; }
        public GridRow NewActiveRow { get; }
    }

    /// <summary>A block of merged cells (rows and columns from start to end).</summary>
    public class CellRange
    {
        public int RowStart { get; set; }
        public int RowEnd { get; set; }
        public int ColumnStart { get; set; }
        public int ColumnEnd { get; set; }
    }

    public class GridUpdateCellDisplayRangesEventArgs : EventArgs
    {
        public GridUpdateCellDisplayRangesEventArgs(GridEventArgs args, List<CellRange> ranges) { GridEventArgs = args; CellRanges = ranges; }
        public GridEventArgs GridEventArgs { get; }
        public List<CellRange> CellRanges { get; }
    }

    public partial class SuperGridControl
    {
        /// <summary>Raised where merged cells are laid out; the plain grid shows every cell on its own (no merging).</summary>
        public event EventHandler<GridUpdateCellDisplayRangesEventArgs> UpdateCellDisplayRanges { add { } remove { } }

        private EventHandler<GridRowActivatedEventArgs> rowActivated;
        private bool rowActivatedHooked;
        /// <summary>Raised when the active cell moves to another row.</summary>
        public event EventHandler<GridRowActivatedEventArgs> RowActivated
        {
            add
            {
                rowActivated += value;
                if (rowActivatedHooked) return;
                rowActivatedHooked = true;
                CellActivated += (s, e) =>
                {
                    GridRow oldRow = e.OldActiveCell?.GridRow, newRow = e.NewActiveCell?.GridRow;
                    if (oldRow != newRow) rowActivated?.Invoke(this, new GridRowActivatedEventArgs(PrimaryGrid, oldRow, newRow));
                };
            }
            remove { rowActivated -= value; }
        }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    public partial class ComboTree
    {
        public DevComponents.AdvTree.ColumnHeaderCollection Columns { get; } = new DevComponents.AdvTree.ColumnHeaderCollection();
        public bool ColumnsVisible { get; set; }
    }

    public partial class DataGridViewX
    {
        // A double-click on a column or row header raises its header double-click event (the grid's breakpoint edit), as
        // the Windows grid does; Mono's grid raises none.
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            HitTestInfo hit = HitTest(e.X, e.Y);
            if (hit.Type == DataGridViewHitTestType.ColumnHeader)
                OnColumnHeaderMouseDoubleClick(new DataGridViewCellMouseEventArgs(hit.ColumnIndex, -1, e.X, e.Y, e));
            else if (hit.Type == DataGridViewHitTestType.RowHeader)
                OnRowHeaderMouseDoubleClick(new DataGridViewCellMouseEventArgs(-1, hit.RowIndex, e.X, e.Y, e));
        }

        // Once its visible columns fit, the grid is scrolled back to its start, as the Windows grid is. Mono's grid keeps
        // its horizontal scroll and paints from the column that scroll reached; a current cell set while the grid is
        // narrow (a map's grid while the map loads) scrolls it by the widths of the hidden columns before that cell too,
        // so a column shown again in front of it was not drawn, with no scroll bar to reach it.
        protected override void OnResize(EventArgs e)
        {
            if (Columns.GetColumnsWidth(DataGridViewElementStates.Visible) + (RowHeadersVisible ? RowHeadersWidth : 0) <= Width)
                HorizontalScrollBar.Value = 0;
            base.OnResize(e);
        }
    }
}

namespace DevComponents.Editors
{
    /// <summary>The common base of the numeric inputs.</summary>
    public class NumericInputBase : NumericUpDown
    {
        private string displayFormat = "";
        /// <summary>A number format such as "0.####": the decimals shown are the places after its point.</summary>
        public string DisplayFormat
        {
            get { return displayFormat; }
            set { displayFormat = value ?? ""; int p = displayFormat.IndexOf('.'); DecimalPlaces = p < 0 ? 0 : displayFormat.Length - p - 1; }
        }
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public partial class GridContainer
    {
        public int RowIndex => GridPanel == null ? -1 : GridPanel.Rows.IndexOf(this);
    }
}

// In the global namespace so every file of the editor sees these node members.
/// <summary>The node members the editor reaches through the tree view's plain node collections.</summary>
public static class TreeNodeExtensions
{
    public static bool Visible(this TreeNode n) => !(n is DevComponents.AdvTree.Node) || ((DevComponents.AdvTree.Node)n).Visible;
    public static object DataKey(this TreeNode n) => (n as DevComponents.AdvTree.Node)?.DataKey;
    public static DevComponents.AdvTree.Cell Cells(this TreeNode n, int index) => ((DevComponents.AdvTree.Node)n).Cells[index];
    public static DevComponents.AdvTree.Cell Cells(this TreeNode n, string columnName)
    {
        var node = (DevComponents.AdvTree.Node)n;
        int i = node.Parent == null ? -1 : node.Parent.NodesColumns.FindIndex(c => string.Equals(c.Name, columnName, System.StringComparison.OrdinalIgnoreCase));
        return i >= 0 && i < node.Cells.Count ? node.Cells[i] : node.Cells[0];
    }
    public static void SetSelectedCell(this TreeNode n, DevComponents.AdvTree.Cell cell, DevComponents.AdvTree.eTreeAction action) { if (n.TreeView != null) n.TreeView.SelectedNode = n; }
    public static void Sort(this TreeNodeCollection nodes)
    {
        var list = new System.Collections.Generic.List<TreeNode>();
        foreach (TreeNode t in nodes) list.Add(t);
        var sorted = new System.Collections.Generic.List<TreeNode>(list);
        sorted.Sort((a, b) => string.Compare(a.Text, b.Text, System.StringComparison.CurrentCulture));
        // Nodes already in order stay where they are (and keep their expanded state).
        if (sorted.SequenceEqual(list)) return;
        list = sorted;
        nodes.Clear();
        nodes.AddRange(list.ToArray());
    }
}
