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
    /// A combo box item of a menu: keeps its items and the selected one (shown as its text); a
    /// click selects the next item.
    /// </summary>
    public class ComboBoxItem : BaseItem
    {
        private int selectedIndex = -1;
        public ComboBox.ObjectCollection Items { get; } = new ComboBox.ObjectCollection(new ComboBox());
        public int DropDownHeight { get; set; }
        public int ItemHeight { get; set; }
        public event EventHandler SelectedIndexChanged;

        public int SelectedIndex
        {
            get { return selectedIndex; }
            set
            {
                if (value == selectedIndex) return;
                selectedIndex = value;
                if (value >= 0 && value < Items.Count) Text = Items[value].ToString();
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (Items.Count > 0) SelectedIndex = (selectedIndex + 1) % Items.Count;
        }
    }
}
