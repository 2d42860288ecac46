using System;
using System.Windows.Forms;

namespace TorriRix
{
    /// <summary>A window handle as an IWin32Window, to own dialogs by a handle.</summary>
    public class WindowWrapper : IWin32Window
    {
        public WindowWrapper(IntPtr handle) { Handle = handle; }

        public IntPtr Handle { get; }
    }
}
