// The add-in's user settings (KeyMapPdf.Properties.Settings), with the names and types MainForm reads and saves.
namespace KeyMapPdf.Properties
{
    /// <summary>
    /// Typed properties over the settings indexer; each key string matches its property name.
    /// </summary>
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the single shared instance so that Default can be used from several
        /// threads.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        /// <summary>
        /// User-scoped settings are writable, and assigned values are kept per user only after Save
        /// is called on the instance.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string KeymapFile { get { return (string)this["KeymapFile"]; } set { this["KeymapFile"] = value; } }

        /// <summary>
        /// frmLeft and frmTop read as 0 until a value has been saved.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int frmLeft { get { return (int)this["frmLeft"]; } set { this["frmLeft"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int frmTop { get { return (int)this["frmTop"]; } set { this["frmTop"] = value; } }

        /// <summary>
        /// kmType is stored as an int and kmFF as a bool, and the stored value is cast back on each
        /// read.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int kmType { get { return (int)this["kmType"]; } set { this["kmType"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool kmFF { get { return (bool)this["kmFF"]; } set { this["kmFF"] = value; } }
    }
}
