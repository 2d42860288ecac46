namespace ZentaRio.Properties
{
    /// <summary>The control's images (Properties/Resources.resx).</summary>
    internal class Resources
    {
        private static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager =>
            resourceMan ?? (resourceMan = new System.Resources.ResourceManager("ZentaRio.Properties.Resources", typeof(Resources).Assembly));

        internal static System.Globalization.CultureInfo Culture { get; set; }

        internal static System.Drawing.Bitmap bluebar24 => (System.Drawing.Bitmap)ResourceManager.GetObject("bluebar24", Culture);

        internal static System.Drawing.Bitmap downleft_18 => (System.Drawing.Bitmap)ResourceManager.GetObject("downleft_18", Culture);

        internal static System.Drawing.Bitmap upright_18 => (System.Drawing.Bitmap)ResourceManager.GetObject("upright_18", Culture);

        internal static System.Drawing.Bitmap find_1196_16 => (System.Drawing.Bitmap)ResourceManager.GetObject("find_1196_16", Culture);

        internal static System.Drawing.Bitmap memory_164_24 => (System.Drawing.Bitmap)ResourceManager.GetObject("memory_164_24", Culture);
    }
}
