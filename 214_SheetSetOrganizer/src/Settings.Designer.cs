namespace SheetSetOrganizer.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Contoso Highway Authority")]
        public string MainWindowTitleBarText {
            get {
                return ((string)(this["MainWindowTitleBarText"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software\\\\PELTELIN\\\\PELTELIN2017\\\\SheetSetOrganizer\\\\SheetColumnDisplay")]
        public string UserRegistrySheetColumnDisplay {
            get {
                return ((string)(this["UserRegistrySheetColumnDisplay"]));
            }
            set {
                this["UserRegistrySheetColumnDisplay"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("SelectedColumns")]
        public string SelectedColumnsRegistryName {
            get {
                return ((string)(this["SelectedColumnsRegistryName"]));
            }
            set {
                this["SelectedColumnsRegistryName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software\\\\PELTELIN\\\\PELTELIN2017\\\\SheetSetOrganizer\\\\MRUProjectsList")]
        public string UserRegistryMRUProjectList {
            get {
                return ((string)(this["UserRegistryMRUProjectList"]));
            }
            set {
                this["UserRegistryMRUProjectList"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SetProcessorAffinity {
            get {
                return ((bool)(this["SetProcessorAffinity"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("RevisionNumberIndex")]
        public string RevisionNumber {
            get {
                return ((string)(this["RevisionNumber"]));
            }
            set {
                this["RevisionNumber"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ShowLayoutTabs {
            get {
                return ((bool)(this["ShowLayoutTabs"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software\\\\PELTELIN\\\\PELTELIN2017\\\\SheetSetOrganizer\\\\OpenProjectPath")]
        public string OpenProjectRegistryPath {
            get {
                return ((string)(this["OpenProjectRegistryPath"]));
            }
            set {
                this["OpenProjectRegistryPath"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool PromptUser {
            get {
                return ((bool)(this["PromptUser"]));
            }
        }
    }
}
