// The add-in's user settings (ClipPDF.Properties.Settings), with the names and types MainForm reads and saves.
namespace ClipPDF.Properties
{
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string KeymapFile { get { return (string)this["KeymapFile"]; } set { this["KeymapFile"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int frmLeft { get { return (int)this["frmLeft"]; } set { this["frmLeft"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int frmTop { get { return (int)this["frmTop"]; } set { this["frmTop"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int kmScale { get { return (int)this["kmScale"]; } set { this["kmScale"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int kmType { get { return (int)this["kmType"]; } set { this["kmType"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool kmFF { get { return (bool)this["kmFF"]; } set { this["kmFF"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.160")]
        public string kmWidth { get { return (string)this["kmWidth"]; } set { this["kmWidth"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.160")]
        public string kmHeight { get { return (string)this["kmHeight"]; } set { this["kmHeight"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.0")]
        public string kmLLX { get { return (string)this["kmLLX"]; } set { this["kmLLX"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.0")]
        public string kmLLY { get { return (string)this["kmLLY"]; } set { this["kmLLY"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.0")]
        public string kmTRX { get { return (string)this["kmTRX"]; } set { this["kmTRX"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.0")]
        public string kmTRY { get { return (string)this["kmTRY"]; } set { this["kmTRY"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool kmDownload { get { return (bool)this["kmDownload"]; } set { this["kmDownload"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool kmUseProxy { get { return (bool)this["kmUseProxy"]; } set { this["kmUseProxy"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string kmProxyAddress { get { return (string)this["kmProxyAddress"]; } set { this["kmProxyAddress"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string kmProxyUser { get { return (string)this["kmProxyUser"]; } set { this["kmProxyUser"] = value; } }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string kmProxyPW { get { return (string)this["kmProxyPW"]; } set { this["kmProxyPW"] = value; } }
    }
}
