namespace StructuresPayItemStandardBuilder.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.2.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("2023?https://standards.example/sitefinity/docs/default-source/design/standardplans/2024/idx/;" +
            "2022?https://standards.example/sitefinity/docs/default-source/design/standardplans/2023/idx/;" +
            "2021?https://standards.example/sitefinity/docs/default-source/design/standardplans/2022/idx/;" +
            "2020?https://standards.example/sitefinity/docs/default-source/design/standardplans/2021/idx/;" +
            "2019?https://standards.example/sitefinity/docs/default-source/design/standardplans/2020/idx/;" +
            "2018?https://standards.example/sitefinity/docs/default-source/design/standardplans/2019/idx;")]
        public string uri {
            get {
                return ((string)(this["uri"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("consolas")]
        public string fontfamily {
            get {
                return ((string)(this["fontfamily"]));
            }
            set {
                this["fontfamily"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("12")]
        public int fontsize {
            get {
                return ((int)(this["fontsize"]));
            }
            set {
                this["fontsize"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://standards.example/sitefinity/docs/default-source/desi" +
            "gn/standardplans/2019/crosswalk.pdf")]
        public string autoIncludeFrontPDFFilename {
            get {
                return ((string)(this["autoIncludeFrontPDFFilename"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string autoIncludeBackPDFFilename {
            get {
                return ((string)(this["autoIncludeBackPDFFilename"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("2017-09-01")]
        public global::System.DateTime ReleaseDate {
            get {
                return ((global::System.DateTime)(this["ReleaseDate"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://cadd.example/cadd/downloads/documentation/SS4/StructuresStandardsPackager" +
            ".shtm")]
        public string HelpFilePath {
            get {
                return ((string)(this["HelpFilePath"]));
            }
        }
    }
}
