// Stand-in for DevComponents DotNetBar (not served): the members the oscilloscope (044 EvteLio) adds: the
// combo box item on a bar (its ToolStripComboBox standing in the item's place), the bar's circular progress item (a percentage
// label) and the SuperGrid's cell double click.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eCircularProgressType { Line, Dot, Pie, Spoke, Donut, Ring }

    /// <summary>A combo box item on a bar: its ToolStripComboBox stands next to the (hidden) item.</summary>
    public partial class ComboBoxItem
    {
        public int ComboWidth { get => Box.Width; set => Box.Width = value; }
        public int DropDownWidth { get => Box.DropDownWidth; set => Box.DropDownWidth = value; }
        public object SelectedItem { get => Box.SelectedItem; set => Box.SelectedItem = value; }

        /// <summary>The text selects the item of that text; no item has it, none is selected.</summary>
        public override string Text
        {
            get => base.Text;
            set
            {
                int i = -1;
                for (int k = 0; k < Box.Items.Count && i < 0; k++) if (Convert.ToString(Box.Items[k]) == value) i = k;
                Box.SelectedIndex = i;
                base.Text = value;
            }
        }

        public new bool Enabled { get => base.Enabled; set { base.Enabled = value; Box.Enabled = value; } }

        protected override void OnOwnerChanged(EventArgs e)
        {
            base.OnOwnerChanged(e);
            if (Owner is Bar && !Owner.Items.Contains(Box))
            {
                base.Visible = false;
                Owner.Items.Insert(Owner.Items.IndexOf(this) + 1, Box);
            }
        }
    }

    public partial class BaseItem
    {
        /// <summary>The symbol font's glyph (not drawn here: the item shows its text).</summary>
        public string Symbol { get; set; }
        public bool BeginGroup { get; set; }
    }

    public partial class Bar
    {
        public int DockLine { get; set; }
    }

    public partial class TextBoxItem
    {
        public int SelectionStart { get => Box.SelectionStart; set => Box.SelectionStart = value; }
        public bool Stretch { get; set; }
    }

    /// <summary>A circular progress in a bar: shows its value as a percentage.</summary>
    public class CircularProgressItem : BaseItem
    {
        private int value;
        public CircularProgressItem() { Enabled = false; }
        public int AnimationSpeed { get; set; }
        public Color PieBorderDark { get; set; }
        public eCircularProgressType ProgressBarType { get; set; }
        public Color ProgressColor { get => ForeColor; set => ForeColor = value; }
        public int Value { get => value; set { this.value = value; base.Text = value + "%"; } }
    }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    public partial class GridRow
    {
        /// <summary>The row's cell of the named column.</summary>
        public GridCell this[string columnName] => Cells[columnName];
    }

    public class GridCellDoubleClickEventArgs : GridCellMouseEventArgs
    {
        public GridCellDoubleClickEventArgs(GridPanel panel, GridCell cell, MouseEventArgs e) : base(panel, cell, e) { }
    }

    public partial class SuperGridControl
    {
        private EventHandler<GridCellDoubleClickEventArgs> cellDoubleClick;

        /// <summary>A double click on a cell of the view.</summary>
        public event EventHandler<GridCellDoubleClickEventArgs> CellDoubleClick
        {
            add
            {
                if (cellDoubleClick == null) View.CellMouseDoubleClick += OnViewCellDoubleClick;
                cellDoubleClick += value;
            }
            remove { cellDoubleClick -= value; }
        }

        private void OnViewCellDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            cellDoubleClick?.Invoke(this, new GridCellDoubleClickEventArgs(PrimaryGrid, ViewCell(e.RowIndex, e.ColumnIndex), e));
        }
    }
}
