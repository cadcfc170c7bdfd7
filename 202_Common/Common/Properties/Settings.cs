namespace Common.Properties
{
    /// <summary>
    /// The user settings the shared pay-item utilities keep: where the pay-item database and the AEC merge database
    /// were last found.
    /// </summary>
    internal sealed partial class Settings : System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("")]
        public string userPayItemDatabaseLocation
        {
            get => (string)this[nameof(userPayItemDatabaseLocation)];
            set => this[nameof(userPayItemDatabaseLocation)] = value;
        }

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("")]
        public string userAECMergeDatabaseLocation
        {
            get => (string)this[nameof(userAECMergeDatabaseLocation)];
            set => this[nameof(userAECMergeDatabaseLocation)] = value;
        }
    }
}
