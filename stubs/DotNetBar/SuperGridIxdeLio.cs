// Stand-in for DevComponents DotNetBar SuperGrid (continued), as the device editor (020) uses its grids: a panel
// bound to a data source (a BindingSource, DataView or DataTable) shows one column per field and one row per item
// through the DataGridView inside, whose edits go to the data; the grid's edit, activation, mouse, rendering,
// column and binding events come from the DataGridView's.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum ColumnHeaderClickBehavior { None, Default, Select, SortAndReorder }
    public enum RelativeSelection { None, FirstCell, Cell, Row, LastCell, Nothing = None, First = FirstCell }
    public enum ImageVisibility { Auto, Never, Always, True = Always, False = Never }
    public enum FilterMatchType { None, RegularExpressions, Wildcards }
    public enum ColumnResizeMode { None, MoveFollowingElements, MaintainTotalWidth }

    public class GridFilter
    {
        public int RowHeight { get; set; }
        public bool ShowPanelFilterExpr { get; set; }
        public bool ShowToolTips { get; set; }
        public bool Visible { get; set; }
    }

    public class GridEditEventArgs : GridEventArgs
    {
        public GridCell GridCell { get; }
        public bool Cancel { get; set; }
        public GridEditEventArgs(GridPanel panel, GridCell cell) : base(panel) { GridCell = cell; }
    }

    public class GridCellMouseEventArgs : MouseEventArgs
    {
        public GridPanel GridPanel { get; }
        public GridCell GridCell { get; }
        public GridCellMouseEventArgs(GridPanel panel, GridCell cell, MouseEventArgs e) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { GridPanel = panel; GridCell = cell; }
    }

    public class GridCellActivatedEventArgs : GridEventArgs
    {
        public GridCell OldActiveCell { get; }
        public GridCell NewActiveCell { get; }
        public GridCellActivatedEventArgs(GridPanel panel, GridCell oldCell, GridCell newCell) : base(panel) { OldActiveCell = oldCell; NewActiveCell = newCell; }
    }

    public class GridDataBindingCompleteEventArgs : GridEventArgs
    {
        public GridDataBindingCompleteEventArgs(GridPanel panel) : base(panel) { }
    }

    public class GridDataFilteringCompleteEventArgs : GridEventArgs
    {
        public GridDataFilteringCompleteEventArgs(GridPanel panel) : base(panel) { }
    }

    public class GridColumnEventArgs : GridEventArgs
    {
        public GridColumn GridColumn { get; }
        public GridColumnEventArgs(GridPanel panel, GridColumn column) : base(panel) { GridColumn = column; }
    }

    public class GridColumnHeaderClickEventArgs : GridColumnEventArgs
    {
        public MouseEventArgs MouseEventArgs { get; }
        public bool Cancel { get; set; }
        public GridColumnHeaderClickEventArgs(GridPanel panel, GridColumn column, MouseEventArgs e) : base(panel, column) { MouseEventArgs = e; }
    }

    public class GridPreRenderCellEventArgs : GridEventArgs
    {
        public GridCell GridCell { get; }
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public bool Cancel { get; set; }
        public GridPreRenderCellEventArgs(GridPanel panel, GridCell cell, Graphics g, Rectangle bounds) : base(panel) { GridCell = cell; Graphics = g; Bounds = bounds; }
    }

    public class GridPostRenderCellEventArgs : GridEventArgs
    {
        public GridCell GridCell { get; }
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public GridPostRenderCellEventArgs(GridPanel panel, GridCell cell, Graphics g, Rectangle bounds) : base(panel) { GridCell = cell; Graphics = g; Bounds = bounds; }
    }

    public partial class GridHeaderSettings
    {
        public ImageVisibility FilterImageVisibility { get; set; }
        public bool ShowFilterToolTips { get; set; }
    }

    public partial class GridColumn
    {
        /// <summary>The field of the data source the column shows.</summary>
        public string DataPropertyName { get; set; }
        public bool ReadOnly { get => !AllowEdit; set => AllowEdit = !value; }
        /// <summary>
        /// Only None and MoveFollowingElements come back as set: MaintainTotalWidth just makes the
        /// view column resizable and then reads back as MoveFollowingElements, and with no view
        /// column any read gives MoveFollowingElements, unlike SuperGrid, which keeps the mode it
        /// was given.
        /// </summary>
        public ColumnResizeMode ResizeMode { get => View == null || View.Resizable != DataGridViewTriState.False ? ColumnResizeMode.MoveFollowingElements : ColumnResizeMode.None; set { if (View != null) View.Resizable = value == ColumnResizeMode.None ? DataGridViewTriState.False : DataGridViewTriState.True; } }
        public int DisplayIndex { get => View?.DisplayIndex ?? ColumnIndex; set { if (View != null) View.DisplayIndex = Math.Max(0, Math.Min(value, View.DataGridView.Columns.Count - 1)); } }
    }

    /// <summary>The text editor a column names by type.</summary>
    public class GridTextBoxXEditControl : TextBox { }

    public partial class GridCell
    {
        private CellVisualStyles cellStyles;
        private DataGridViewCell View => GridRow?.GridPanel?.Grid != null && RowIndex >= 0 && RowIndex < GridRow.GridPanel.Grid.View.Rows.Count && ColumnIndex >= 0
            ? GridRow.GridPanel.Grid.View.Rows[RowIndex].Cells[ColumnIndex] : null;

        /// <summary>The cell's own styles, shown on its view cell.</summary>
        public CellVisualStyles CellStyles => cellStyles ?? (cellStyles = new CellVisualStyles(() => View?.Style));
        public bool IsSelected { get => View?.Selected ?? false; set { if (View != null) View.Selected = value; } }
        /// <summary>
        /// Always false in this stub, even with EnableCellMerging on, unlike SuperGrid, which
        /// reports whether the cell is part of a merged block.
        /// </summary>
        public bool Merged => false;

        /// <summary>The editor of the cell's column: its EditorType, else a check box for a check-box column, else a text box.</summary>
        public Type EditorType => GridColumn?.EditorType ?? (GridColumn?.View is DataGridViewCheckBoxColumn ? typeof(GridCheckBoxXEditControl) : typeof(GridTextBoxXEditControl));
    }

    public partial class GridRow
    {
        public int Index => RowIndex;
        /// <summary>The data source's item the row shows (a DataRowView for a table).</summary>
        public object DataItem => GridPanel?.Grid != null && RowIndex >= 0 && RowIndex < GridPanel.Grid.View.Rows.Count ? GridPanel.Grid.View.Rows[RowIndex].DataBoundItem : null;
    }

    public partial class GridContainer
    {
        /// <summary>Scrolls to the last row.</summary>
        public void ScrollToBottom()
        {
            DataGridView view = GridPanel?.Grid?.View;
            if (view != null && view.Rows.Count > 0) view.FirstDisplayedScrollingRowIndex = view.Rows.Count - 1;
        }
    }

    public partial class GridPanel
    {
        private object dataSource;

        /// <summary>Binding a source makes one column per field and one row per item.</summary>
        public object DataSource { get => dataSource; set { dataSource = value; Grid?.Bind(value); } }
        /// <summary>
        /// The filter settings here and the EnableFiltering, EnableColumnFiltering and
        /// EnableRowFiltering switches below are only stored; this stub filters no rows, unlike
        /// SuperGrid, which hides the rows that fail the filter.
        /// </summary>
        public GridFilter Filter { get; } = new GridFilter();
        public FilterMatchType FilterMatchType { get; set; }
        public bool EnableCellMerging { get; set; }
        public bool EnableColumnFiltering { get; set; }
        public bool EnableFiltering { get; set; }
        public bool EnableRowFiltering { get; set; }
        public CellMergeMode CellMergeMode { get; set; }
        public ColumnHeaderClickBehavior ColumnHeaderClickBehavior { get; set; }
        /// <summary>
        /// Only stored: binding or showing the grid selects nothing because of this value, unlike
        /// SuperGrid, which makes the chosen initial selection.
        /// </summary>
        public RelativeSelection InitialSelection { get; set; }

        public SelectedElementCollection SelectedCells => new SelectedElementCollection(GetSelectedCells().Cast<GridElement>().ToList());
        public SelectedElementCollection SelectedRows => GetSelectedRows();
        public GridColumn FirstVisibleColumn => Columns.Where(c => c.Visible).OrderBy(c => c.DisplayIndex).FirstOrDefault();
        public GridColumn FirstOnScreenColumn => Grid == null || Grid.View.FirstDisplayedScrollingColumnIndex < 0 ? FirstVisibleColumn : Columns.ElementAtOrDefault(Grid.View.FirstDisplayedScrollingColumnIndex);
        public GridRow FirstOnScreenRow => Rows.ElementAtOrDefault(FirstOnScreenRowIndex) as GridRow;
    }

    public partial class SuperGridControl
    {
        private bool bound, hooked;
        private System.ComponentModel.IBindingList boundList;
        private GridCell active;

        public event EventHandler<GridEditEventArgs> BeginEdit;
        public event EventHandler<GridEditEventArgs> EndEdit;
        public event EventHandler<GridCellActivatedEventArgs> CellActivated;
        public event EventHandler<GridDataBindingCompleteEventArgs> DataBindingComplete;
        /// <summary>
        /// Nothing in this stub raises this event, since it does no filtering.
        /// </summary>
        public event EventHandler<GridDataFilteringCompleteEventArgs> DataFilteringComplete;
        public event EventHandler<GridColumnHeaderClickEventArgs> ColumnHeaderClick;
        public event EventHandler<GridCellMouseEventArgs> CellMouseDown;
        public event EventHandler<GridCellMouseEventArgs> CellMouseUp;
        public event EventHandler<GridPreRenderCellEventArgs> PreRenderCell;
        public event EventHandler<GridPostRenderCellEventArgs> PostRenderCell;
        public event EventHandler<GridColumnEventArgs> ColumnResized;

        public bool ShowCustomFilterHelp { get; set; }
        public GridCell ActiveCell => PrimaryGrid.ActiveCell;
        public GridRow ActiveRow => PrimaryGrid.ActiveCell?.GridRow ?? PrimaryGrid.ActiveRow;

        /// <summary>The value of a bound row's cell, from the data; null for a cell of an unbound row.</summary>
        internal object BoundValue(GridCell cell)
        {
            if (!bound || cell.GridRow == null || cell.GridColumn == null) return null;
            int r = cell.RowIndex, c = cell.ColumnIndex;
            if (r < 0 || r >= View.Rows.Count || c < 0 || c >= View.Columns.Count) return null;
            return View.Rows[r].Cells[c].Value;
        }

        private GridCell ViewCell(int row, int column)
        {
            if (row < 0 || column < 0 || row >= PrimaryGrid.Rows.Count || column >= PrimaryGrid.Columns.Count) return null;
            return ((GridRow)PrimaryGrid.Rows[row]).Cells[column];
        }

        /// <summary>Shows the source's fields and items; the view's own binding keeps them in step with the data.</summary>
        internal void Bind(object source)
        {
            Hook();
            bound = source != null;
            ((List<GridElement>)PrimaryGrid.Rows).Clear();
            ((List<GridColumn>)PrimaryGrid.Columns).Clear();
            View.DataSource = null;
            View.Columns.Clear();
            // Columns are always made from the source's fields here, whatever the panel's
            // AutoGenerateColumns says, and the columns defined before binding are cleared just
            // above, unlike SuperGrid, which with AutoGenerateColumns off shows only the columns
            // defined on the panel.
            View.AutoGenerateColumns = true;
            View.DataSource = source;
            if (bound && View.Columns.Count > 0) Rebuild();
            // Mono's view raises no RowsAdded for items added to a bound list: the grid follows the list itself,
            // after the view (which subscribed first) has taken the change.
            if (boundList != null) boundList.ListChanged -= OnBoundListChanged;
            boundList = source as System.ComponentModel.IBindingList;
            if (boundList != null) boundList.ListChanged += OnBoundListChanged;
        }

        private void OnBoundListChanged(object sender, System.ComponentModel.ListChangedEventArgs e)
        {
            if (bound && View.Columns.Count > 0) Rebuild();
        }

        /// <summary>One grid column per view column, one grid row per view row.</summary>
        private void Rebuild()
        {
            var columns = (List<GridColumn>)PrimaryGrid.Columns;
            if (columns.Count != View.Columns.Count || columns.Where((c, i) => c.View != View.Columns[i]).Any())
            {
                columns.Clear();
                foreach (DataGridViewColumn v in View.Columns)
                {
                    // Bound columns get no sorting: the view column is not sortable and
                    // ColumnSortMode None makes SortBy return at once on a header click, unlike
                    // SuperGrid, whose columns sort on header clicks by default.
                    v.SortMode = DataGridViewColumnSortMode.NotSortable;
                    columns.Add(new GridColumn { View = v, GridPanel = PrimaryGrid, DataPropertyName = v.DataPropertyName, ColumnSortMode = ColumnSortMode.None });
                    columns[columns.Count - 1].Name = v.Name;
                }
            }
            var rows = (List<GridElement>)PrimaryGrid.Rows;
            while (rows.Count > View.Rows.Count) rows.RemoveAt(rows.Count - 1);
            while (rows.Count < View.Rows.Count) rows.Add(new GridRow { GridPanel = PrimaryGrid });
        }

        private void Hook()
        {
            if (hooked) return;
            hooked = true;
            View.AllowUserToAddRows = false;
            View.DataBindingComplete += (s, e) =>
            {
                if (!bound) return;
                Rebuild();
                if (e.ListChangedType == System.ComponentModel.ListChangedType.Reset) DataBindingComplete?.Invoke(this, new GridDataBindingCompleteEventArgs(PrimaryGrid));
            };
            View.RowsAdded += (s, e) => { if (bound) Rebuild(); };
            View.RowsRemoved += (s, e) => { if (bound) Rebuild(); };
            View.CellBeginEdit += (s, e) =>
            {
                var args = new GridEditEventArgs(PrimaryGrid, ViewCell(e.RowIndex, e.ColumnIndex));
                BeginEdit?.Invoke(this, args);
                e.Cancel = args.Cancel;
            };
            View.CellEndEdit += (s, e) => EndEdit?.Invoke(this, new GridEditEventArgs(PrimaryGrid, ViewCell(e.RowIndex, e.ColumnIndex)));
            View.CurrentCellChanged += (s, e) =>
            {
                GridCell now = View.CurrentCell == null ? null : ViewCell(View.CurrentCell.RowIndex, View.CurrentCell.ColumnIndex);
                if (now == active || Rebinding) return;
                GridCell old = active;
                active = now;
                // a cell is activated; the view's current cell going away (rows cleared on a rebind) activates none
                if (now == null) return;
                PrimaryGrid.SetActiveCell(now);
                CellActivated?.Invoke(this, new GridCellActivatedEventArgs(PrimaryGrid, old, now));
            };
            View.ColumnHeaderMouseClick += (s, e) =>
            {
                if (e.ColumnIndex >= 0 && e.ColumnIndex < PrimaryGrid.Columns.Count)
                    ColumnHeaderClick?.Invoke(this, new GridColumnHeaderClickEventArgs(PrimaryGrid, PrimaryGrid.Columns[e.ColumnIndex], e));
            };
            View.CellMouseDown += (s, e) => CellMouseDown?.Invoke(this, new GridCellMouseEventArgs(PrimaryGrid, ViewCell(e.RowIndex, e.ColumnIndex), e));
            View.CellMouseUp += (s, e) => CellMouseUp?.Invoke(this, new GridCellMouseEventArgs(PrimaryGrid, ViewCell(e.RowIndex, e.ColumnIndex), e));
            View.CellPainting += (s, e) =>
            {
                GridCell cell = ViewCell(e.RowIndex, e.ColumnIndex);
                if (cell == null || (PreRenderCell == null && PostRenderCell == null)) return;
                var pre = new GridPreRenderCellEventArgs(PrimaryGrid, cell, e.Graphics, e.CellBounds);
                PreRenderCell?.Invoke(this, pre);
                if (pre.Cancel) { e.Handled = true; return; }
                e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
                PostRenderCell?.Invoke(this, new GridPostRenderCellEventArgs(PrimaryGrid, cell, e.Graphics, e.CellBounds));
                e.Handled = true;
            };
            View.ColumnWidthChanged += (s, e) =>
            {
                if (e.Column.Index < PrimaryGrid.Columns.Count) ColumnResized?.Invoke(this, new GridColumnEventArgs(PrimaryGrid, PrimaryGrid.Columns[e.Column.Index]));
            };
            View.KeyDown += (s, e) => OnKeyDown(e);
            View.MouseClick += (s, e) => OnMouseClick(e);
        }

        protected override void OnCreateControl() { base.OnCreateControl(); Hook(); }

        /// <summary>The view. A render event's handler may change the data shown (020 makes the bound table
        /// case-sensitive, which resets its views): the view then takes the rows anew while it paints them, and Mono
        /// goes on with the cells of a row it has let go. That pass is dropped and the new rows painted.</summary>
        private class GridView : DataGridView
        {
            private int removals;

            protected override void OnRowsRemoved(DataGridViewRowsRemovedEventArgs e) { removals++; base.OnRowsRemoved(e); }

            protected override void OnPaint(PaintEventArgs e)
            {
                int before = removals;
                try { base.OnPaint(e); }
                catch (InvalidOperationException) when (removals != before) { Invalidate(); }
            }
        }
    }
}
