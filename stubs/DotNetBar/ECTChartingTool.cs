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
}
