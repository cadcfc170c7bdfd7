// The add-in's user settings: the five choices the create-file dialog last had (read by the key-in, written by the
// dialog's button handler, cleared by ClearSettings).
namespace CreateFileORD.Properties {

    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {

        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default {
            get {
                return defaultInstance;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeProjectList {
            get {
                return ((string)(this["activeProjectList"]));
            }
            set {
                this["activeProjectList"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeDiscipline {
            get {
                return ((string)(this["activeDiscipline"]));
            }
            set {
                this["activeDiscipline"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeFileGroup {
            get {
                return ((string)(this["activeFileGroup"]));
            }
            set {
                this["activeFileGroup"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeFileType {
            get {
                return ((string)(this["activeFileType"]));
            }
            set {
                this["activeFileType"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeCounty {
            get {
                return ((string)(this["activeCounty"]));
            }
            set {
                this["activeCounty"] = value;
            }
        }
    }
}
