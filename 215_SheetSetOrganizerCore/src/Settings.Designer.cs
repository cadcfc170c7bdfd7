namespace SheetSetOrganizerCore {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.9.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public Settings() {
        }
        
        private void SettingChangingEventHandler(object sender, global::System.Configuration.SettingChangingEventArgs e) {
        }

        private void SettingsSavingEventHandler(object sender, global::System.ComponentModel.CancelEventArgs e) {
        }

        public static Settings Default {
            get {
                return defaultInstance;
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Example Roads Agency")]
        public string MainWindowTitleBarText {
            get {
                return ((string)(this["MainWindowTitleBarText"]));
            }
        }
        
        /// <summary>
        ///Allowable values: Software\\PELTELIN\\PELTELIN2025.C3D\\SheetSetOrganizer\\ColumnDisplaySettings, Software\\PELTELIN\\PELTELIN2025c3d\\SheetSetOrganizer\\SheetColumnDisplay
        /// </summary>
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software\\\\PELTELIN\\\\PELTELIN2025.C3D\\\\SheetSetOrganizer\\\\SheetColumnDisplay")]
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
        
        /// <summary>
        ///Allowable values: Software\\PELTELIN\\PELTELIN2025.C3D\\SheetSetOrganizer\\OpenProjectPath, Software\\PELTELIN\\PELTELIN2025.C3D\\SheetSetOrganizer\\MRUProjectsList
        /// </summary>
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software\\\\PELTELIN\\\\PELTELIN2025.C3D\\\\SheetSetOrganizer\\\\MRUProjectsList")]
        public string UserRegistryMRUProjectList {
            get {
                return ((string)(this["UserRegistryMRUProjectList"]));
            }
            set {
                this["UserRegistryMRUProjectList"] = value;
            }
        }
        
        /// <summary>
        ///Specifies whether certain application processes can be restricted to certain CPU.
        ///Allowable values: True, False
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SetProcessorAffinity {
            get {
                return ((bool)(this["SetProcessorAffinity"]));
            }
        }
        
        /// <summary>
        ///Specifies the revision number.
        ///Allowable values: RevisionNumberIndex, RevisionNumberRow, RevisionNumberColumn
        /// </summary>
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
        
        /// <summary>
        ///Specifies whether the layout tabs are shown.
        ///Allowable values: True, False
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ShowLayoutTabs {
            get {
                return ((bool)(this["ShowLayoutTabs"]));
            }
        }
        
        /// <summary>
        /// Registry key for the directory of the last project file opened.
        /// </summary>
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software\\\\PELTELIN\\\\PELTELIN2025.C3D\\\\SheetSetOrganizer\\\\OpenProjectPath")]
        public string OpenProjectRegistryPath {
            get {
                return ((string)(this["OpenProjectRegistryPath"]));
            }
            set {
                this["OpenProjectRegistryPath"] = value;
            }
        }
        
        /// <summary>
        ///Specifies whether to prompt the user to sync project properties.
        /// </summary>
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
