// DevComponents DotNetBar stand-in (see SuperGrid.cs, MelriZa.cs): the members the charting control (002 ZentaRio)
// and its time-range selector call.
using System.Drawing;
using System.Linq;

namespace DevComponents.DotNetBar
{
    public partial class SuperTooltip
    {
        public Font DefaultFont { get; set; }
    }

    public partial class ExpandableSplitter
    {
        /// <summary>Whether the user may collapse the splitter.</summary>
        public bool Expandable { get; set; } = true;
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public partial class GridItemsCollection
    {
        /// <summary>Adds each row as Add does (joined to the panel and shown).</summary>
        public void AddRange(System.Collections.Generic.IEnumerable<GridRow> rows)
        {
            foreach (GridRow row in rows) Add(row);
        }
    }

    public partial class GridRow
    {
        /// <summary>A row holding one cell per value, in column order.</summary>
        public GridRow(params object[] values) : this()
        {
            foreach (object v in values) Cells.Add(new GridCell(v));
        }
    }

    /// <summary>A group of rows (grouping is not shown here: the grid holds no groups).</summary>
    public class GridGroup : GridContainer { }

    public class GridGroupByRow
    {
        public bool Visible { get; set; }
    }

    public partial class GridPanel
    {
        public GridGroupByRow GroupByRow { get; } = new GridGroupByRow();

        public void SelectAll()
        {
            foreach (GridRow row in Rows.OfType<GridRow>()) row.IsSelected = true;
        }
    }
}
