namespace CONNECTRebar.Properties
{
    /// <summary>
    /// The add-in's settings: the text style of the schedule's text and the levels of its lines and text.
    /// </summary>
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("Rebar Schedule")]
        public string TextStyleName => (string)this["TextStyleName"];

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("Rebar Schedule Linework")]
        public string LineworkLevel => (string)this["LineworkLevel"];

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("Rebar Schedule Text")]
        public string TextLevel => (string)this["TextLevel"];
    }
}
