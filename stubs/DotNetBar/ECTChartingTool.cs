// DevComponents DotNetBar stand-in (see BarItems.cs): the members the charting tool's main form (025
// ECTChartingTool) calls.
using System;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public partial class BaseItem
    {
        /// <summary>Whether a click opens the item's sub-items (kept; the stand-in opens them on click anyway).</summary>
        public bool AutoExpandOnClick { get; set; }
        /// <summary>Whether a click toggles Checked.</summary>
        public bool AutoCheckOnClick { get { return CheckOnClick; } set { CheckOnClick = value; } }
    }

    /// <summary>
    /// A combo box item: keeps its items and the selected one (shown as its text) in a
    /// ToolStripComboBox; in a menu a click selects the next item (on a bar the box itself shows,
    /// see EvteLio.cs).
    /// </summary>
    public partial class ComboBoxItem : BaseItem
    {
        internal readonly ToolStripComboBox Box = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        public ComboBox.ObjectCollection Items => Box.Items;
        public int DropDownHeight { get => Box.DropDownHeight; set => Box.DropDownHeight = value; }
        public int ItemHeight { get; set; }
        public event EventHandler SelectedIndexChanged;

        public ComboBoxItem()
        {
            Box.SelectedIndexChanged += (s, e) =>
            {
                if (Box.SelectedItem != null) base.Text = Box.SelectedItem.ToString();
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            };
        }

        public int SelectedIndex
        {
            get { return Box.SelectedIndex; }
            set { if (value != Box.SelectedIndex && value < Items.Count) Box.SelectedIndex = value; }
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (Items.Count > 0) SelectedIndex = (SelectedIndex + 1) % Items.Count;
        }
    }
}
