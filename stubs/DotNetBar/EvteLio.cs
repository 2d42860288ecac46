// Stand-in for DevComponents DotNetBar (not served): the members the oscilloscope (044 EvteLio) adds: the
// combo box item on a bar (its combo box standing in the item's place), the bar's circular progress item (a percentage
// label), the width of a text box item on a bar (a stretched one takes the bar's free width) and the SuperGrid's
// cell double click.
using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eCircularProgressType { Line, Dot, Pie, Spoke, Donut, Ring }

    /// <summary>A combo box item on a bar: its combo box stands next to the (hidden) item.</summary>
    public partial class ComboBoxItem
    {
        private ToolStripControlHost host;

        public int DropDownWidth { get => ComboBoxEx.DropDownWidth; set => ComboBoxEx.DropDownWidth = value; }

        /// <summary>The selected item's text; setting it selects the item of that text (none has it, none is selected).</summary>
        public override string Text
        {
            get => ComboBoxEx.SelectedIndex >= 0 ? Convert.ToString(ComboBoxEx.SelectedItem) : base.Text;
            set
            {
                int i = -1;
                for (int k = 0; k < ComboBoxEx.Items.Count && i < 0; k++) if (Convert.ToString(ComboBoxEx.Items[k]) == value) i = k;
                ComboBoxEx.SelectedIndex = i;
                base.Text = value;
            }
        }

        public new bool Enabled { get => base.Enabled; set { base.Enabled = value; ComboBoxEx.Enabled = value; } }

        protected override void OnOwnerChanged(EventArgs e)
        {
            base.OnOwnerChanged(e);
            if (Owner is Bar && host == null)
            {
                host = new ToolStripControlHost(ComboBoxEx);
                base.Visible = false;
                // Mono gives an item its owner before it joins the owner's items: the host then goes last, where
                // the (hidden) item follows it.
                int at = Owner.Items.IndexOf(this);
                Owner.Items.Insert(at < 0 ? Owner.Items.Count : at + 1, host);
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

        /// <summary>A text box item keeps its width (Mono sizes a text box on a tool strip by its control, to no width
        /// unless the control's size is bounded); a stretched one takes the width the bar's other items leave.</summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            foreach (TextBoxItem t in Items.OfType<TextBoxItem>())
            {
                Control box = t.Box.Control;
                int width = box.MinimumSize.Width > 0 ? box.MinimumSize.Width : t.Box.Width;
                if (t.Stretch)
                    width = Math.Max(30, DisplayRectangle.Width - t.Box.Margin.Horizontal - 2
                        - Items.Cast<ToolStripItem>().Where(i => i != t.Box && i.Available).Sum(i => i.Width + i.Margin.Horizontal));
                if (box.MinimumSize.Width != width) box.MinimumSize = box.MaximumSize = new Size(width, 0);
            }
            base.OnLayout(e);
        }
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
