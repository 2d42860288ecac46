// Stand-in for AdvancedDataGridView's TreeGridView: a DataGridView whose rows are the shown nodes of a
// tree. Root nodes are always shown, the children of a node while it is expanded; a node keeps its cell
// values while it is hidden. A click on the tree column's cell expands or collapses a node.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace AdvancedDataGridView
{
    public class CollapsingEventArgs : CancelEventArgs
    {
        public TreeGridNode Node { get; }
        public CollapsingEventArgs(TreeGridNode node) { Node = node; }
    }

    public class CollapsedEventArgs : EventArgs
    {
        public TreeGridNode Node { get; }
        public CollapsedEventArgs(TreeGridNode node) { Node = node; }
    }

    /// <summary>The column that shows the tree: indented by level, clicked to expand or collapse.</summary>
    public class TreeGridColumn : DataGridViewTextBoxColumn { }

    public class TreeGridNodeCollection : IEnumerable<TreeGridNode>
    {
        private readonly List<TreeGridNode> nodes = new List<TreeGridNode>();
        private readonly TreeGridView grid;
        private readonly TreeGridNode owner;

        internal TreeGridNodeCollection(TreeGridView grid, TreeGridNode owner) { this.grid = grid; this.owner = owner; }

        internal TreeGridView Grid => grid ?? owner?.Grid;
        public int Count => nodes.Count;
        public TreeGridNode this[int index] => nodes[index];

        public TreeGridNode Add(TreeGridNode node)
        {
            node.Parent = owner;
            nodes.Add(node);
            if (Grid != null) node.Attach(Grid);
            return node;
        }

        public bool Remove(TreeGridNode node)
        {
            if (!nodes.Contains(node)) return false;
            node.Hide();
            nodes.Remove(node);
            node.Parent = null;
            return true;
        }

        public void Clear()
        {
            foreach (TreeGridNode node in nodes.ToArray()) Remove(node);
        }

        public IEnumerator<TreeGridNode> GetEnumerator() => nodes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TreeGridNode
    {
        private DataGridViewRow storage;

        public TreeGridNode() { Nodes = new TreeGridNodeCollection(null, this); }

        public TreeGridNodeCollection Nodes { get; }
        public TreeGridNode Parent { get; internal set; }
        public bool IsExpanded { get; private set; }
        internal TreeGridView Grid { get; private set; }

        public int Level => Parent == null ? 0 : Parent.Level + 1;

        /// <summary>The node's grid row while it is shown, -1 while it is hidden.</summary>
        public int RowIndex => Grid == null ? -1 : Grid.Shown.IndexOf(this);

        /// <summary>The node's cells: those of its row while shown, kept aside while hidden.</summary>
        public DataGridViewCellCollection Cells
        {
            get
            {
                int row = RowIndex;
                if (row >= 0) return Grid.Rows[row].Cells;
                if (storage == null)
                {
                    storage = new DataGridViewRow();
                    if (Grid != null) storage.CreateCells(Grid);
                }
                return storage.Cells;
            }
        }

        /// <summary>Joins the tree of a grid; a root, or the child of a shown expanded node, is shown.</summary>
        internal void Attach(TreeGridView grid)
        {
            Grid = grid;
            if (storage == null) { storage = new DataGridViewRow(); storage.CreateCells(grid); }
            foreach (TreeGridNode child in Nodes) child.Attach(grid);
            if (Parent == null || (Parent.IsExpanded && Parent.RowIndex >= 0)) Show(Grid.EndOfShownBranch(Parent));
        }

        private void Show(int row)
        {
            if (row >= Grid.Rows.Count) Grid.Rows.Add(); else Grid.Rows.Insert(row, 1);
            Grid.Shown.Insert(row, this);
            for (int c = 0; c < storage.Cells.Count && c < Grid.Columns.Count; c++)
            {
                Grid.Rows[row].Cells[c].Value = storage.Cells[c].Value;
                Grid.Rows[row].Cells[c].Style = storage.Cells[c].Style;
            }
            if (Grid.TreeColumn != null) Grid.Rows[row].Cells[Grid.TreeColumn.Index].Style.Padding = new Padding(Level * 16, 0, 0, 0);
            if (IsExpanded) foreach (TreeGridNode child in Nodes) child.Show(Grid.EndOfShownBranch(this));
        }

        /// <summary>Takes the node and its shown descendants out of the grid, keeping their values.</summary>
        internal void Hide()
        {
            int row = RowIndex;
            if (row < 0) return;
            foreach (TreeGridNode child in Nodes) child.Hide();
            for (int c = 0; c < storage.Cells.Count && c < Grid.Columns.Count; c++)
            {
                storage.Cells[c].Value = Grid.Rows[row].Cells[c].Value;
                storage.Cells[c].Style = Grid.Rows[row].Cells[c].Style;
            }
            Grid.Shown.RemoveAt(row);
            Grid.Rows.RemoveAt(row);
        }

        public bool Expand()
        {
            if (IsExpanded) return true;
            IsExpanded = true;
            if (RowIndex >= 0) foreach (TreeGridNode child in Nodes) child.Show(Grid.EndOfShownBranch(this));
            return true;
        }

        public bool Collapse()
        {
            if (!IsExpanded) return true;
            var collapsing = new CollapsingEventArgs(this);
            Grid?.RaiseNodeCollapsing(collapsing);
            if (collapsing.Cancel) return false;
            foreach (TreeGridNode child in Nodes) child.Hide();
            IsExpanded = false;
            Grid?.RaiseNodeCollapsed(new CollapsedEventArgs(this));
            return true;
        }
    }

    public class TreeGridView : DataGridView
    {
        internal readonly List<TreeGridNode> Shown = new List<TreeGridNode>();

        public TreeGridView()
        {
            Nodes = new TreeGridNodeCollection(this, null);
            AllowUserToAddRows = false;
        }

        public TreeGridNodeCollection Nodes { get; }
        public ImageList ImageList { get; set; }

        public event EventHandler<CollapsingEventArgs> NodeCollapsing;
        public event EventHandler<CollapsedEventArgs> NodeCollapsed;

        internal TreeGridColumn TreeColumn
        {
            get
            {
                foreach (DataGridViewColumn column in Columns) if (column is TreeGridColumn tree) return tree;
                return null;
            }
        }

        public TreeGridNode GetNodeForRow(DataGridViewRow row) => row == null || row.Index < 0 || row.Index >= Shown.Count ? null : Shown[row.Index];

        internal void RaiseNodeCollapsing(CollapsingEventArgs e) => NodeCollapsing?.Invoke(this, e);
        internal void RaiseNodeCollapsed(CollapsedEventArgs e) => NodeCollapsed?.Invoke(this, e);

        /// <summary>The grid row after the last shown row of a node's branch (after all rows for the roots).</summary>
        internal int EndOfShownBranch(TreeGridNode node)
        {
            if (node == null) return Shown.Count;
            int end = node.RowIndex + 1;
            while (end < Shown.Count && IsBelow(Shown[end], node)) end++;
            return end;
        }

        private static bool IsBelow(TreeGridNode node, TreeGridNode ancestor)
        {
            for (TreeGridNode p = node.Parent; p != null; p = p.Parent) if (p == ancestor) return true;
            return false;
        }

        /// <summary>Rows removed other than through the nodes (Rows.Clear) leave the tree too.</summary>
        protected override void OnRowsRemoved(DataGridViewRowsRemovedEventArgs e)
        {
            if (Rows.Count == 0) Shown.Clear();
            base.OnRowsRemoved(e);
        }

        protected override void OnCellMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseClick(e);
            if (e.RowIndex < 0 || e.RowIndex >= Shown.Count || !(Columns[e.ColumnIndex] is TreeGridColumn)) return;
            TreeGridNode node = Shown[e.RowIndex];
            if (node.Nodes.Count == 0) return;
            if (node.IsExpanded) node.Collapse(); else node.Expand();
        }
    }
}
