namespace SheetInfo.Properties
{
    /// <summary>
    /// The library's user settings: the Professionals.xlsx path the user chose (SetProfessionalFilePath saves it,
    /// LoadProfessionals reads it first, ClearProfessionalFilePath empties it).
    /// </summary>
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ProfessionalFilePath
        {
            get { return (string)this["ProfessionalFilePath"]; }
            set { this["ProfessionalFilePath"] = value; }
        }
    }
}
