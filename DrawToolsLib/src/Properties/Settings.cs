namespace DrawToolsLib.Properties
{
    /// <summary>
    /// The settings of DrawToolsLib: the font family of every text the graphics draw.
    /// </summary>
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Arial")]
        public string DefaultFontFamily
        {
            get { return ((string)(this["DefaultFontFamily"])); }
        }
    }
}
