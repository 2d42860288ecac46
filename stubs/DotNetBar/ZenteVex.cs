// Stand-in for DevComponents DotNetBar (continued), as the memory interface (024) uses it: the SuperGrid folder tree
// (rows made from their cell values, nested rows whose children are loaded when first expanded: BeforeExpand with
// RowsUnresolved; the active row), the grid panels' behaviour settings, the buttons' keyboard shortcuts and the
// menu bar's colours and drop-down items (a bar item's sub-items open as a menu).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public partial class ButtonItem
    {
        public eButtonColor ColorTable { get; set; }

        /// <summary>A bar item with sub-items drops them down as a menu; choosing one clicks it.</summary>
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (Parent == null || SubItems.Count == 0) return;
            var menu = new ContextMenuStrip();
            menu.Items.AddRange(MenuItems(SubItems));
            menu.Show(Parent, new Point(Bounds.Left, Bounds.Bottom));
        }

        private static ToolStripItem[] MenuItems(IEnumerable<BaseItem> items)
        {
            var shown = new List<ToolStripItem>();
            foreach (BaseItem item in items)
            {
                if (!item.Available) continue;
                if (!(item is ButtonItem)) { shown.Add(new ToolStripSeparator()); continue; }
                var entry = new ToolStripMenuItem(item.Text, item.Image) { Enabled = item.Enabled };
                if (item.SubItems.Count > 0) entry.DropDownItems.AddRange(MenuItems(item.SubItems));
                else entry.Click += (s, a) => item.PerformClick();
                shown.Add(entry);
            }
            return shown.ToArray();
        }
    }

    public partial class ButtonX
    {
        /// <summary>The keys that press the button (the first is shown in its text).</summary>
        public List<eShortcut> Shortcuts { get; } = new List<eShortcut>();

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (Enabled && Shortcuts.Contains((eShortcut)(int)keyData)) { PerformClick(); return true; }
            return base.ProcessCmdKey(ref msg, keyData);
        }
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum ExpandSource { Cell, Expand, ExpandButton, Code }
    public enum KeyboardEditMode { EditOnEntry, EditOnF2, EditOnKeystroke, EditOnKeystrokeOrF2, None }
    public enum RowDoubleClickBehavior { Activate, ExpandCollapse, Nothing }
    public enum RowDragBehavior { None, Move, GroupMove, Nothing = None }

    public class GridBeforeExpandEventArgs : GridEventArgs
    {
        public GridContainer GridContainer { get; }
        public ExpandSource ExpandSource { get; }
        public bool Cancel { get; set; }
        public GridBeforeExpandEventArgs(GridPanel panel, GridContainer container, ExpandSource source) : base(panel) { GridContainer = container; ExpandSource = source; }
    }

    public partial class CellVisualStyle
    {
        public Image Image { get; set; }
    }

    public abstract partial class GridElement
    {
        public SuperGridControl SuperGrid => GridPanel?.Grid;
    }

    public partial class GridContainer
    {
        private bool expanded;
        /// <summary>The children are not loaded yet: the grid's BeforeExpand loads them.</summary>
        public bool RowsUnresolved { get; set; }

        /// <summary>Expanding asks the grid's BeforeExpand first (which may load the children or refuse).</summary>
        public bool Expanded
        {
            get => expanded;
            set
            {
                if (value && !expanded && SuperGrid != null && !SuperGrid.OnBeforeExpand(this, ExpandSource.Code)) return;
                expanded = value;
            }
        }
    }

    public partial class GridRow
    {
        /// <summary>The row or panel the row is nested in.</summary>
        public GridContainer ParentContainer { get; internal set; }
        public bool IsActive => GridPanel != null && GridPanel.ActiveRow == this;
        public void SetActive() { GridPanel?.SetActiveRow(this); }
    }

    public partial class GridPanel
    {
        public bool EnableSelectionBuffering { get; set; }
        public bool EnterKeySelectsNextRow { get; set; }
        public KeyboardEditMode KeyboardEditMode { get; set; }
        public RowDoubleClickBehavior RowDoubleClickBehavior { get; set; }
        public RowDragBehavior RowDragBehavior { get; set; }
        public bool ShowColumnHeader { get => Grid == null || Grid.View.ColumnHeadersVisible; set { if (Grid != null) Grid.View.ColumnHeadersVisible = value; } }
        public bool UseAlternateColumnStyle { get; set; }
        public bool UseAlternateRowStyle { get; set; }
    }

    public partial class SuperGridControl
    {
        public event EventHandler<GridBeforeExpandEventArgs> BeforeExpand;

        internal bool OnBeforeExpand(GridContainer container, ExpandSource source)
        {
            var e = new GridBeforeExpandEventArgs(PrimaryGrid, container, source);
            BeforeExpand?.Invoke(this, e);
            return !e.Cancel;
        }

        /// <summary>While the view binds anew (its window made): the current cell it then makes activates no cell.</summary>
        internal bool Rebinding { get; private set; }

        protected override void OnBindingContextChanged(EventArgs e)
        {
            Rebinding = true;
            try { base.OnBindingContextChanged(e); }
            finally { Rebinding = false; }
        }
    }
}
