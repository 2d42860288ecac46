namespace ZentaRio.Properties
{
    /// <summary>The control's user settings: the order of the channel grid's columns.</summary>
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("")]
        public string SeriesColumnOrder
        {
            get => (string)this["SeriesColumnOrder"];
            set => this["SeriesColumnOrder"] = value;
        }
    }
}
