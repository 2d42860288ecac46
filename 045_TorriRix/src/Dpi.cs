using System.Runtime.InteropServices;

namespace TorriRix
{
    /// <summary>DPI awareness of the process.</summary>
    public static class Dpi
    {
        /// <summary>Marks the process DPI aware, so Windows does not scale its windows (Vista and later).</summary>
        [DllImport("user32.dll")]
        public static extern bool SetProcessDPIAware();
    }
}
