// Stand-in for DevComponents DotNetBar SuperGrid (continued): row visibility, row selection and the
// active row, column styles and merge modes, as the device list (ECTDbClassLibrary) uses them.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.SuperGrid.Primitives
{
    public class CustomCollection<T> : List<T> { }
}

namespace DevComponents.DotNetBar.SuperGrid.Style
{
    public enum Tbool { NotSet, True, False }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum CellMergeMode { None, Contiguous, On, VisibleRows, All }

    /// <summary>An editor that shows the cell's image.</summary>
    public class GridImageEditControl : PictureBox { }

    public abstract partial class GridElement
    {
        public virtual bool Visible { get; set; } = true;
    }

    public partial class GridColumn
    {
        public CellMergeMode CellMergeMode { get; set; }
        public Style.Tbool EnableFiltering { get; set; }
        public int Width { get => View?.Width ?? 100; set { if (View != null) View.Width = value; } }
    }

    public partial class GridColumnCollection
    {
        public bool Contains(string name) => Exists(c => c.Name == name);
    }

    public partial class GridCellCollection : IEnumerable<GridCell>
    {
        public IEnumerator<GridCell> GetEnumerator() => row.GridPanel.Columns.Select(c => this[c]).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class GridRow
    {
        private bool visible = true;
        internal bool selected;

        public GridCell this[int columnIndex] => Cells[columnIndex];

        /// <summary>A hidden row stays in Rows but is not shown.</summary>
        public override bool Visible
        {
            get => visible;
            set
            {
                visible = value;
                DataGridView view = GridPanel?.Grid?.View;
                int r = RowIndex;
                if (view == null || r < 0 || r >= view.Rows.Count) return;
                if (!value && view.CurrentCell != null && view.CurrentCell.RowIndex == r) view.CurrentCell = null;
                view.Rows[r].Visible = value;
            }
        }

        public bool IsSelected
        {
            get => selected;
            set
            {
                selected = value;
                DataGridView view = GridPanel?.Grid?.View;
                int r = RowIndex;
                if (view != null && r >= 0 && r < view.Rows.Count) view.Rows[r].Selected = value;
            }
        }
    }

    public partial class GridPanel
    {
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        public GridRow ActiveRow { get; private set; }

        /// <summary>A hidden row can be neither the active row nor selected.</summary>
        public void SetActiveRow(GridRow row)
        {
            if (row != null && !row.Visible) return;
            ActiveRow = row;
            if (row != null && row.Cells.Count > 0) SetActiveCell(row.Cells.First(c => c.GridColumn.Visible));
        }

        public void Select(GridRow row) { if (row.Visible) row.IsSelected = true; }

        /// <summary>Selects (or clears) the rows startRow to startRow + rowCount - 1.</summary>
        public void SetSelectedCells(int startRow, int startColumn, int rowCount, int columnCount, bool selected)
        {
            foreach (GridRow row in Rows.Cast<GridRow>().Skip(startRow).Take(rowCount)) row.IsSelected = selected;
        }

        /// <summary>Rows selected in the view (by a click or the keys) are the selected rows.</summary>
        internal void TakeRowSelection()
        {
            for (int r = 0; r < Rows.Count && r < Grid.View.Rows.Count; r++) ((GridRow)Rows[r]).selected = Grid.View.Rows[r].Selected;
        }

        public int SelectedRowCount => Rows.Cast<GridRow>().Count(r => r.IsSelected);
        public SelectedElementCollection GetSelectedRows() => new SelectedElementCollection(Rows.Where(r => ((GridRow)r).IsSelected).ToList());
        public GridElement FirstVisibleRow => Rows.FirstOrDefault(r => r.Visible);

        /// <summary>The row shown at the top of the grid.</summary>
        public int FirstOnScreenRowIndex
        {
            get => Grid == null ? 0 : System.Math.Max(Grid.View.FirstDisplayedScrollingRowIndex, 0);
            set { if (Grid != null && value >= 0 && value < Grid.View.Rows.Count && Grid.View.Rows[value].Visible) Grid.View.FirstDisplayedScrollingRowIndex = value; }
        }

        /// <summary>Removes every row and column.</summary>
        public void ClearAll()
        {
            Rows.Clear();
            Columns.Clear();
            ActiveRow = null;
            Grid?.View.Columns.Clear();
        }
    }
}
