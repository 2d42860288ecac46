// Stand-in for DevComponents DotNetBar SuperGrid: a grid of the given columns and rows kept in GridPanel,
// shown and edited through a WinForms DataGridView.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum ColumnAutoSizeMode { NotSet, None, ColumnHeader, Fill, AllCells, AllCellsExceptHeader, DisplayedCells }
    public enum ColumnSortMode { None, Single, Multiple }
    /// <summary>The dialogs' default 0 reads as ascending (rows from bit 0 up, read back bottom up).</summary>
    public enum SortDirection { Ascending, Descending, None }
    public enum TabSelection { Cell, CurrentElement, Row, Grid }

    public class GridEventArgs : EventArgs
    {
        public GridPanel GridPanel { get; }
        public GridEventArgs(GridPanel panel) { GridPanel = panel; }
    }

    public class GridCellValueChangedEventArgs : GridEventArgs
    {
        public GridCell GridCell { get; }
        public object OldValue { get; }
        public object NewValue { get; }
        public GridCellValueChangedEventArgs(GridPanel panel, GridCell cell, object oldValue, object newValue) : base(panel)
        { GridCell = cell; OldValue = oldValue; NewValue = newValue; }
    }

    /// <summary>Edit controls a column names by type.</summary>
    public class GridLabelXEditControl : Label { }
    public class GridNumericUpDownEditControl : NumericUpDown { }

    public class FilterExprColors { public Color SysFunction { get; set; } }

    /// <summary>A style whose font is applied to the grid's view when set.</summary>
    public partial class CellVisualStyle
    {
        private Font font;
        internal Func<DataGridViewCellStyle> Target;
        public Font Font { get => font; set { font = value; DataGridViewCellStyle t = Target?.Invoke(); if (t != null) t.Font = value; } }
    }

    public class CellVisualStyles
    {
        public CellVisualStyle Default { get; }
        internal CellVisualStyles(Func<DataGridViewCellStyle> target) { Default = new CellVisualStyle { Target = target }; }
    }

    public abstract partial class GridElement
    {
        public GridPanel GridPanel { get; internal set; }
    }

    public partial class GridColumn : GridElement
    {
        private string name, headerText;
        private bool visible = true, allowEdit = true;
        private ColumnAutoSizeMode autoSizeMode;
        private int fillWeight = 100;
        private Type editorType;
        private Control editControl;
        internal DataGridViewColumn View;

        public GridColumn()
        {
            CellStyles = new CellVisualStyles(() => View?.DefaultCellStyle);
            HeaderStyles = new CellVisualStyles(() => View?.HeaderCell.Style);
        }
        public GridColumn(string name) : this() { Name = name; }

        public string Name { get => name; set { name = value; Sync(); } }
        public string HeaderText { get => headerText ?? Name; set { headerText = value; Sync(); } }
        public bool Visible { get => visible; set { visible = value; Sync(); } }
        public bool AllowEdit { get => allowEdit; set { allowEdit = value; Sync(); } }
        public bool AllowSelection { get; set; } = true;
        public ColumnAutoSizeMode AutoSizeMode { get => autoSizeMode; set { autoSizeMode = value; Sync(); } }
        public int FillWeight { get => fillWeight; set { fillWeight = value; Sync(); } }
        public Type EditorType { get => editorType; set { editorType = value; editControl = null; Sync(); } }
        /// <summary>
        /// RenderType is only stored here: AddViewColumn gives every column a text box view column
        /// whatever is set, unlike SuperGrid, which draws the column's cells with the control its
        /// RenderType names.
        /// </summary>
        public Type RenderType { get; set; }
        public ColumnSortMode ColumnSortMode { get; set; } = ColumnSortMode.Single;
        public SortDirection SortDirection { get; set; }
        public CellVisualStyles CellStyles { get; }
        public CellVisualStyles HeaderStyles { get; }
        public int ColumnIndex => GridPanel == null ? -1 : GridPanel.Columns.IndexOf(this);

        /// <summary>The control of the column's EditorType, which sets how typed values are taken.</summary>
        public Control EditControl => editControl ?? (editControl = EditorType == null ? null : (Control)Activator.CreateInstance(EditorType));

        /// <summary>Shows the column's settings on its view column.</summary>
        internal void Sync()
        {
            if (View == null) return;
            View.Name = Name; View.HeaderText = HeaderText; View.Visible = Visible; View.FillWeight = Math.Max(1, FillWeight);
            View.ReadOnly = !AllowEdit || EditorType == typeof(GridLabelXEditControl);
            // Only Fill reaches the view; every other mode, AllCells and DisplayedCells included,
            // sizes the column to its header text in this stub, unlike SuperGrid, where those
            // modes size the column to the cells' contents.
            View.AutoSizeMode = AutoSizeMode == ColumnAutoSizeMode.Fill ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.ColumnHeader;
        }
    }

    public partial class GridColumnCollection : List<GridColumn>
    {
        private readonly GridPanel panel;
        internal GridColumnCollection(GridPanel panel) { this.panel = panel; }

        public GridColumn this[string name] => Find(c => c.Name == name);

        public new int Add(GridColumn column)
        {
            column.GridPanel = panel;
            base.Add(column);
            panel.Grid?.AddViewColumn(column);
            return Count - 1;
        }
    }

    public partial class GridCell : GridElement
    {
        private object value;
        public GridRow GridRow { get; internal set; }
        public GridColumn GridColumn { get; internal set; }
        public int RowIndex => GridRow.RowIndex;
        public int ColumnIndex => GridColumn.ColumnIndex;

        public object Value
        {
            get => GridRow?.GridPanel?.Grid?.BoundValue(this) ?? value;
            set
            {
                object old = this.value;
                this.value = value;
                if (GridRow?.GridPanel?.Grid != null) GridRow.GridPanel.Grid.CellChanged(this, old);
            }
        }
    }

    public partial class GridCellCollection
    {
        private readonly GridRow row;
        internal GridCellCollection(GridRow row) { this.row = row; }
        internal readonly Dictionary<GridColumn, GridCell> Cells = new Dictionary<GridColumn, GridCell>();

        public GridCell this[string name] => this[row.GridPanel.Columns[name]];
        public GridCell this[int index] => row.GridPanel == null && index < added.Count ? added[index] : this[row.GridPanel.Columns[index]];

        public GridCell this[GridColumn column]
        {
            get
            {
                if (!Cells.TryGetValue(column, out GridCell cell))
                    Cells[column] = cell = Added(column) ?? new GridCell { GridRow = row, GridColumn = column, GridPanel = row.GridPanel };
                return cell;
            }
        }

        public int Count => row.GridPanel.Columns.Count;
    }

    public partial class GridContainer : GridElement
    {
        public GridItemsCollection Rows { get; }
        public GridContainer() { Rows = new GridItemsCollection(this); }
    }

    public partial class GridRow : GridContainer
    {
        public GridCellCollection Cells { get; }
        public int RowHeight { get; set; }
        public int RowIndex => GridPanel == null ? -1 : GridPanel.Rows.IndexOf(this);
        public GridRow() { Cells = new GridCellCollection(this); }
    }

    public partial class GridItemsCollection : Primitives.CustomCollection<GridElement>
    {
        private readonly GridContainer owner;
        internal GridItemsCollection(GridContainer owner) { this.owner = owner; }

        public new void Add(GridElement item)
        {
            base.Add(item);
            if (owner is GridPanel panel) { item.GridPanel = panel; panel.Grid?.AddViewRow((GridRow)item); }
            else if (item is GridRow child) { child.GridPanel = owner.GridPanel; child.ParentContainer = owner; }
        }

        public new void Clear()
        {
            base.Clear();
            if (owner is GridPanel panel) panel.Grid?.View.Rows.Clear();
        }
    }

    public partial class GridPanel : GridContainer
    {
        internal SuperGridControl Grid;
        private readonly List<GridCell> selected = new List<GridCell>();

        public GridPanel()
        {
            Columns = new GridColumnCollection(this); GridPanel = this;
            CellStyles = new CellVisualStyles(() => Grid?.View.DefaultCellStyle);
        }

        public GridColumnCollection Columns { get; }
        public CellVisualStyles CellStyles { get; }
        public bool ShowRowHeaders { get => Grid == null || Grid.View.RowHeadersVisible; set { if (Grid != null) Grid.View.RowHeadersVisible = value; } }
        public bool AllowNullCellMerge { get; set; }
        public bool AutoHideDeletedRows { get; set; }
        /// <summary>
        /// DefaultRowHeight, like RowHeight on a row, is only stored in this stub and does not set
        /// the height of the view's rows, unlike SuperGrid, which lays rows out at that height.
        /// </summary>
        public int DefaultRowHeight { get; set; } = 20;
        public GridCell ActiveCell { get; private set; }

        public GridRow NewRow() { var row = new GridRow { GridPanel = this }; return row; }

        public bool SetActiveCell(GridCell cell)
        {
            ActiveCell = cell;
            // The active cell's row is the active row.
            if (cell?.GridRow != null) ActiveRow = cell.GridRow;
            Grid?.ShowActive(cell);
            return true;
        }

        public void ClearSelectedCells() { selected.Clear(); Grid?.View.ClearSelection(); }

        public void Select(GridCell cell)
        {
            selected.Add(cell);
            Grid?.ShowSelected(cell);
        }

        public int SelectedCellCount => selected.Count;
        public List<GridCell> GetSelectedCells() { return new List<GridCell>(selected); }

        internal void TakeSelection(IEnumerable<GridCell> cells) { selected.Clear(); selected.AddRange(cells); }
    }

    /// <summary>The grid control: its PrimaryGrid holds the data, a DataGridView inside shows and edits it.</summary>
    public partial class SuperGridControl : Control
    {
        internal readonly DataGridView View = new GridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AllowUserToResizeRows = false,
            SelectionMode = DataGridViewSelectionMode.CellSelect,
        };
        private bool syncing;

        public event EventHandler<GridEventArgs> SelectionChanged;
        public event EventHandler<GridCellValueChangedEventArgs> CellValueChanged;
        public event EventHandler<GridEventArgs> SortChanged;

        public SuperGridControl()
        {
            PrimaryGrid = new GridPanel { Grid = this };
            Controls.Add(View);
            View.CellValueChanged += (s, e) =>
            {
                if (syncing || e.RowIndex < 0) return;
                GridCell cell = CellAt(e.RowIndex, e.ColumnIndex);
                cell.Value = Taken(cell.GridColumn, View.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
            };
            View.SelectionChanged += (s, e) =>
            {
                if (syncing) return;
                // (a bound view selects the rows added to its list before the grid's rows follow them)
                PrimaryGrid.TakeSelection(View.SelectedCells.Cast<DataGridViewCell>().Where(c => c.RowIndex < PrimaryGrid.Rows.Count).Select(c => CellAt(c.RowIndex, c.ColumnIndex)));
                if (View.SelectionMode == DataGridViewSelectionMode.FullRowSelect) PrimaryGrid.TakeRowSelection();
                SelectionChanged?.Invoke(this, new GridEventArgs(PrimaryGrid));
            };
            View.ColumnHeaderMouseClick += (s, e) => SortBy(PrimaryGrid.Columns[e.ColumnIndex]);
        }

        public GridPanel PrimaryGrid { get; }
        public string LicenseKey { get; set; }
        /// <summary>
        /// Only stored: the Tab key moves as the DataGridView's own does whatever is set here,
        /// unlike SuperGrid, where this setting chooses whether Tab moves by cell, row or grid.
        /// </summary>
        public TabSelection TabSelection { get; set; }
        public FilterExprColors FilterExprColors { get; } = new FilterExprColors();

        private GridCell CellAt(int row, int column) { return ((GridRow)PrimaryGrid.Rows[row]).Cells[column]; }

        /// <summary>A typed value as the column's edit control takes it: a number within its limits.</summary>
        private static object Taken(GridColumn column, object typed)
        {
            if (column.EditControl is NumericUpDown limits && decimal.TryParse(Convert.ToString(typed), out decimal d))
                return Math.Round(Math.Max(limits.Minimum, Math.Min(limits.Maximum, d)), limits.DecimalPlaces).ToString();
            return typed;
        }

        internal void AddViewColumn(GridColumn column)
        {
            column.View = new DataGridViewTextBoxColumn { SortMode = DataGridViewColumnSortMode.Programmatic };
            column.Sync();
            View.Columns.Add(column.View);
        }

        internal void AddViewRow(GridRow row)
        {
            syncing = true;
            View.Rows.Add(PrimaryGrid.Columns.Select(c => row.Cells[c.Name].Value).ToArray());
            row.ApplyStyles();
            syncing = false;
        }

        internal void CellChanged(GridCell cell, object old)
        {
            int r = cell.RowIndex;
            if (r < 0 || r >= View.Rows.Count) return;
            syncing = true;
            View.Rows[r].Cells[cell.ColumnIndex].Value = cell.Value;
            syncing = false;
            if (!Equals(old, cell.Value)) CellValueChanged?.Invoke(this, new GridCellValueChangedEventArgs(PrimaryGrid, cell, old, cell.Value));
        }

        /// <summary>Moving the current cell within a selected row changes no selection (the view clears and selects the row again).</summary>
        internal void ShowActive(GridCell cell)
        {
            if (cell.RowIndex < 0) return;
            bool was = syncing;
            syncing = was || View.Rows[cell.RowIndex].Selected;
            View.CurrentCell = View.Rows[cell.RowIndex].Cells[cell.ColumnIndex];
            syncing = was;
        }
        internal void ShowSelected(GridCell cell) { if (cell.RowIndex >= 0) View.Rows[cell.RowIndex].Cells[cell.ColumnIndex].Selected = true; }

        /// <summary>A header click turns the column's sort None/Descending to Ascending, Ascending to Descending.</summary>
        private void SortBy(GridColumn column)
        {
            if (column.ColumnSortMode == ColumnSortMode.None) return;
            column.SortDirection = column.SortDirection == SortDirection.Ascending ? SortDirection.Descending : SortDirection.Ascending;
            var rows = PrimaryGrid.Rows.Cast<GridRow>().OrderBy(r => r.Cells[column.Name].Value as IComparable).ToList();
            if (column.SortDirection == SortDirection.Descending) rows.Reverse();
            PrimaryGrid.Rows.Clear();
            foreach (GridRow row in rows) PrimaryGrid.Rows.Add(row);
            SortChanged?.Invoke(this, new GridEventArgs(PrimaryGrid));
        }
    }
}
