// Stand-in for DevComponents DotNetBar SuperGrid (continued): rows tagged by their callers, cells added to a
// row in column order, read-only panels and the header settings, as the ASAP3 server's tables use them. A panel
// nested in a row (a calibration item's values) keeps its rows and cells; the plain grid does not draw it.
using System.Collections.Generic;

namespace DevComponents.DotNetBar.SuperGrid
{
    public abstract partial class GridElement
    {
        public object Tag { get; set; }
    }

    public partial class GridCell
    {
        public GridCell() { }
        public GridCell(object value) { this.value = value; }
    }

    public partial class GridCellCollection
    {
        private readonly List<GridCell> added = new List<GridCell>();

        /// <summary>Adds the row's next cell: the n-th cell added is the cell of the n-th column.</summary>
        public void Add(GridCell cell) { cell.GridRow = row; added.Add(cell); }

        private GridCell Added(GridColumn column)
        {
            int i = column.ColumnIndex;
            if (i < 0 || i >= added.Count) return null;
            GridCell cell = added[i];
            cell.GridColumn = column; cell.GridPanel = row.GridPanel;
            return cell;
        }
    }

    public partial class GridHeaderSettings { public bool Visible { get; set; } = true; }

    public partial class GridPanel
    {
        private bool readOnly;

        /// <summary>A read-only panel's cells take no typed values.</summary>
        public bool ReadOnly { get => readOnly; set { readOnly = value; if (Grid != null) Grid.View.ReadOnly = value; } }
        public bool ShowTreeButtons { get; set; }
        public bool ShowTreeLines { get; set; }
        public bool AllowRowResize { get; set; }
        public bool AllowRowHeaderResize { get; set; }
        public GridHeaderSettings ColumnHeader { get; } = new GridHeaderSettings();
        public GridHeaderSettings Header { get; } = new GridHeaderSettings();
    }
}
