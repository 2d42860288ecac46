// Stand-in for DevComponents DotNetBar SuperGrid (continued), as the two-database compare tool (GallaDor, 014)
// uses its table lists: the Scroll event, the rows on screen and bringing a row into view, row selection by
// index, row styles (font, background colour), the active cell, sort indicators and check-box columns.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.SuperGrid
{
    public class GridScrollEventArgs : EventArgs
    {
        public GridPanel GridPanel { get; }
        public ScrollEventType ScrollEventType { get; }
        public int NewValue { get; }
        public GridScrollEventArgs(GridPanel panel, ScrollEventArgs e) { GridPanel = panel; ScrollEventType = e.Type; NewValue = e.NewValue; }
    }

    public partial class SuperGridControl
    {
        private bool scrollHooked;
        private EventHandler<GridScrollEventArgs> scroll;

        /// <summary>Raised when the rows are scrolled.</summary>
        public event EventHandler<GridScrollEventArgs> Scroll
        {
            add
            {
                if (!scrollHooked) { scrollHooked = true; View.Scroll += (s, e) => scroll?.Invoke(this, new GridScrollEventArgs(PrimaryGrid, e)); }
                scroll += value;
            }
            remove { scroll -= value; }
        }
    }

    public partial class GridPanel
    {
        /// <summary>The last row shown whole in the grid.</summary>
        public int LastOnScreenRowIndex => Grid == null ? 0 : Math.Max(FirstOnScreenRowIndex + Grid.View.DisplayedRowCount(false) - 1, 0);
    }

    public abstract partial class GridElement
    {
        /// <summary>Scrolls the grid so that the row is on screen.</summary>
        public void EnsureVisible()
        {
            if (!(this is GridRow row) || GridPanel?.Grid == null) return;
            DataGridView view = GridPanel.Grid.View;
            int r = row.RowIndex;
            if (r < 0 || r >= view.Rows.Count || !view.Rows[r].Visible) return;
            if (r < view.FirstDisplayedScrollingRowIndex) view.FirstDisplayedScrollingRowIndex = r;
            else if (r >= view.FirstDisplayedScrollingRowIndex + view.DisplayedRowCount(false)) view.FirstDisplayedScrollingRowIndex = Math.Max(r - view.DisplayedRowCount(false) + 1, 0);
        }
    }

    public enum SortIndicator { None, Ascending, Descending, Auto }
    public enum SelectionGranularity { Cell, Row, RowWithCellHighlight }

    /// <summary>A check-box editor a column names by type.</summary>
    public class GridCheckBoxXEditControl : CheckBox { }

    /// <summary>The selected rows.</summary>
    public class SelectedElementCollection : System.Collections.ObjectModel.Collection<GridElement>
    {
        public SelectedElementCollection(IList<GridElement> rows) : base(rows) { }
    }

    public partial class GridColumn
    {
        public SortIndicator SortIndicator { get; set; }
    }

    public partial class GridCell
    {
        /// <summary>Makes the cell the panel's active cell.</summary>
        public bool SetActive() => GridPanel != null && GridPanel.SetActiveCell(this);
    }

    /// <summary>A background of two gradient colours; the plain grid fills with the first.</summary>
    public class Background
    {
        private Color color1, color2;
        internal Action<Color> Apply;
        public Color Color1 { get => color1; set { color1 = value; Apply?.Invoke(value); } }
        public Color Color2 { get => color2; set => color2 = value; }
    }

    public partial class CellVisualStyle
    {
        private Background background;
        public Background Background => background ?? (background = new Background { Apply = c => { DataGridViewCellStyle t = Target?.Invoke(); if (t != null) t.BackColor = c; } });

        /// <summary>Puts the style's font and background on the view's style.</summary>
        internal void ApplyTo(DataGridViewCellStyle style)
        {
            if (Font != null) style.Font = Font;
            if (background != null && !background.Color1.IsEmpty) style.BackColor = background.Color1;
        }
    }

    public partial class GridRow
    {
        private CellVisualStyles cellStyles;
        private DataGridViewRow View => GridPanel?.Grid != null && RowIndex >= 0 && RowIndex < GridPanel.Grid.View.Rows.Count ? GridPanel.Grid.View.Rows[RowIndex] : null;

        /// <summary>The row's cell styles, shown once the row is in the grid.</summary>
        public CellVisualStyles CellStyles => cellStyles ?? (cellStyles = new CellVisualStyles(() => View?.DefaultCellStyle));

        internal void ApplyStyles() { if (cellStyles != null && View != null) cellStyles.Default.ApplyTo(View.DefaultCellStyle); }
    }

    public partial class GridPanel
    {
        public bool AllowEdit { get => !ReadOnly; set => ReadOnly = !value; }
        public bool AutoGenerateColumns { get; set; }
        public bool MultiSelect { get => Grid == null || Grid.View.MultiSelect; set { if (Grid != null) Grid.View.MultiSelect = value; } }
        public SelectionGranularity SelectionGranularity
        {
            get => Grid != null && Grid.View.SelectionMode == DataGridViewSelectionMode.FullRowSelect ? SelectionGranularity.Row : SelectionGranularity.Cell;
            set { if (Grid != null) Grid.View.SelectionMode = value == SelectionGranularity.Cell ? DataGridViewSelectionMode.CellSelect : DataGridViewSelectionMode.FullRowSelect; }
        }

        /// <summary>A new row, added at the end of the panel when insertRow is set.</summary>
        public GridRow NewRow(bool insertRow)
        {
            GridRow row = NewRow();
            if (insertRow) Rows.Add(row);
            return row;
        }

        public void ClearSelectedRows() { foreach (GridRow row in Rows.Cast<GridRow>()) row.IsSelected = false; }

        /// <summary>Selects (or clears) the rows startRow to startRow + rowCount - 1.</summary>
        public void SetSelectedRows(int startRow, int rowCount, bool selected) => SetSelectedCells(startRow, 0, rowCount, 0, selected);
    }
}
