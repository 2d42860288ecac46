// Stand-in for DevComponents DotNetBar's DesktopAlert: a small borderless window in a corner of the
// screen, in the given colour, closed after the given number of seconds.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eSymbolSet { Material, Awesome }

    public class MarkupLinkClickEventArgs : EventArgs
    {
        public string Name, HRef;
    }

    public delegate void MarkupLinkClickEventHandler(object sender, MarkupLinkClickEventArgs e);
}

namespace DevComponents.DotNetBar.Controls
{
    public enum eDesktopAlertColor { Default, DarkRed, LightYellow, Green, LightOrange, White }

    public enum eAlertPosition { TopLeft, TopRight, BottomRight, BottomLeft }

    public static class DesktopAlert
    {
        /// <summary>
        /// This stub ignores symbol, symbolSet, symbolColor and onclicklink and shows the text as a
        /// plain label, whereas DotNetBar's DesktopAlert draws the symbol and renders the text as
        /// markup whose links raise onclicklink.
        /// </summary>
        public static Form Show(string text, string symbol, eSymbolSet symbolSet, Color symbolColor, eDesktopAlertColor background,
                                eAlertPosition position, int timeoutSec, long toastTag, Action<object> toastExpiredAction,
                                MarkupLinkClickEventHandler onclicklink, Control parent)
        {
            var alert = new Form
            {
                FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, TopMost = true, Size = new Size(320, 90),
                StartPosition = FormStartPosition.Manual, Tag = toastTag,
                BackColor = new[] { SystemColors.Info, Color.DarkRed, Color.LightYellow, Color.Green, Color.FromArgb(255, 200, 120), Color.White }[(int)background],
            };
            if (background == eDesktopAlertColor.DarkRed || background == eDesktopAlertColor.Green) alert.ForeColor = Color.White;
            alert.Controls.Add(new Label { Text = text, Dock = DockStyle.Fill, Padding = new Padding(8) });
            Rectangle area = Screen.FromPoint(parent != null && parent.IsHandleCreated ? parent.PointToScreen(Point.Empty) : Point.Empty).WorkingArea;
            bool right = position == eAlertPosition.TopRight || position == eAlertPosition.BottomRight;
            bool bottom = position == eAlertPosition.BottomLeft || position == eAlertPosition.BottomRight;
            alert.Location = new Point(right ? area.Right - alert.Width : area.Left, bottom ? area.Bottom - alert.Height : area.Top);
            var timer = new Timer { Interval = Math.Max(1, timeoutSec) * 1000 };
            timer.Tick += (s, e) => { timer.Dispose(); alert.Close(); toastExpiredAction?.Invoke(toastTag); };
            alert.Show();
            timer.Start();
            return alert;
        }
    }
}
