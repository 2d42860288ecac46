// Stand-in for DevComponents AdvTree (Node, Cell) and the DotNetBar ComboTree that shows such nodes:
// plain data holders, the combo on a WinForms ComboBox.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public partial class ElementStyle
    {
        public Color TextColor { get; set; }
        public Font Font { get; set; }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>A drop-down of tree nodes: a ComboBox.</summary>
    public partial class ComboTree : ComboBox { }
}

namespace DevComponents.AdvTree
{
    public partial class Cell
    {
        public string Name { get; set; }
        private string text;
        // A changed text shows at once: the tree of the node that holds the cell is drawn anew.
        public string Text { get { return text; } set { if (text == value) return; text = value; Owner?.TreeView?.Invalidate(); } }
        internal Node Owner;
        public DevComponents.DotNetBar.ElementStyle StyleNormal { get; set; }
    }

    /// <summary>A tree node: its cells (the first one always there) and its style.</summary>
    public partial class Node
    {
        public Node() { Cells = new CellCollection(this) { new Cell() }; }
        public CellCollection Cells { get; }
        public DevComponents.DotNetBar.ElementStyle Style { get; set; }
        public override string ToString() => string.Join(" ", Cells.ConvertAll(c => c.Text));
    }
}
