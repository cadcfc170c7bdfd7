// The add-in's user settings (read by PayItemDatabaseWindow, saved on each change by Program): the pay-item database file
// the user last picked.
namespace DalvoLor.Properties
{
    internal sealed partial class Settings : System.Configuration.ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("")]
        public string userPayItemDatabaseLocation
        {
            get { return (string)this["userPayItemDatabaseLocation"]; }
            set { this["userPayItemDatabaseLocation"] = value; }
        }
    }
}
