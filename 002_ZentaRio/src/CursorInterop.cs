using System;
using System.Windows.Forms;

namespace ZentaRio.Interop
{
    /// <summary>
    /// Screen position of a point of a window, to put the mouse pointer on a cursor line the keyboard moved.
    /// </summary>
    public static class CursorInterop
    {
        public struct ScreenPoint
        {
            public int X;
            public int Y;
        }

        /// <summary>Turns a point of the window's client area into screen coordinates.</summary>
        public static bool ClientToScreen(IntPtr hWnd, ref ScreenPoint point)
        {
            Control c = Control.FromHandle(hWnd);
            if (c == null) return false;
            System.Drawing.Point p = c.PointToScreen(new System.Drawing.Point(point.X, point.Y));
            point.X = p.X;
            point.Y = p.Y;
            return true;
        }
    }
}
