using System.Drawing;
using System.Windows.Forms;

namespace TorriRix
{
    public static class ScreenInfo
    {
        /// <summary>The scale of the screen the control is shown on (its DPI over 96); 1 without a control.</summary>
        public static float GetScreenBasedMultiplier(Control owner)
        {
            if (owner == null) return 1f;
            using (Graphics g = owner.CreateGraphics()) return g.DpiX / 96f;
        }
    }
}
