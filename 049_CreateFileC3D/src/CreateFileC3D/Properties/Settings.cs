/*
 * Holds the user-scoped settings that the commands read and write through the shared Default
 * instance. Five string values remember the dialog's last project list, discipline, file group,
 * file type and county. A sixth names the registry key searched for the shortcut folder root.
 * Changed values persist for the user only after Save is called.
 */
namespace CreateFileC3D.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.2.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Synchronized returns a thread-safe wrapper, so the command and the handler both go
        /// through one shared instance.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("C:\\Projects\\11111111111|C:\\Projects\\22049555201|C:\\Projects\\24991119901")]
        public string activeProjectList {
            get {
                return ((string)(this["activeProjectList"]));
            }
            set {
                this["activeProjectList"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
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
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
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
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeFileType {
            // Holds the first cell of the grid's current row from the last button push.
            get {
                return ((string)(this["activeFileType"]));
            }
            set {
                this["activeFileType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string activeCounty {
            get {
                return ((string)(this["activeCounty"]));
            }
            set {
                this["activeCounty"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("SOFTWARE\\Autodesk\\AutoCAD\\R24.2\\ACAD-6100:409")]
        public string DSShortcutRegistryPath {
            get {
                return ((string)(this["DSShortcutRegistryPath"]));
            }
            set {
                this["DSShortcutRegistryPath"] = value;
            }
        }
    }
}
