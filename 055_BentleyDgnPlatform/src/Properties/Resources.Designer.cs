namespace Bentley.DgnPlatform.Properties {
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Bentley.DgnPlatform.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Blue.
        /// </summary>
        public static string ItemLabel_Blue {
            get {
                return ResourceManager.GetString("ItemLabel_Blue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Green.
        /// </summary>
        public static string ItemLabel_Green {
            get {
                return ResourceManager.GetString("ItemLabel_Green", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to OK.
        /// </summary>
        public static string ItemLabel_OK {
            get {
                return ResourceManager.GetString("ItemLabel_OK", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pick a color from a grid.
        /// </summary>
        public static string ItemLabel_PickByGrid {
            get {
                return ResourceManager.GetString("ItemLabel_PickByGrid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pick a color from sliders.
        /// </summary>
        public static string ItemLabel_PickBySliders {
            get {
                return ResourceManager.GetString("ItemLabel_PickBySliders", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Red.
        /// </summary>
        public static string ItemLabel_Red {
            get {
                return ResourceManager.GetString("ItemLabel_Red", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to DesignFile:.
        /// </summary>
        public static string ProgressUIFileName {
            get {
                return ResourceManager.GetString("ProgressUIFileName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ModelName:.
        /// </summary>
        public static string ProgressUIModelName {
            get {
                return ResourceManager.GetString("ProgressUIModelName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &amp;Add.
        /// </summary>
        public static string SpellCheckAddToDictionary {
            get {
                return ResourceManager.GetString("SpellCheckAddToDictionary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Animate!.
        /// </summary>
        public static string SpellCheckAnimateTitle {
            get {
                return ResourceManager.GetString("SpellCheckAnimateTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Change A&amp;ll.
        /// </summary>
        public static string SpellCheckChangeAll {
            get {
                return ResourceManager.GetString("SpellCheckChangeAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Change.
        /// </summary>
        public static string SpellCheckChangeWord {
            get {
                return ResourceManager.GetString("SpellCheckChangeWord", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close.
        /// </summary>
        public static string SpellCheckClose {
            get {
                return ResourceManager.GetString("SpellCheckClose", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore A&amp;ll.
        /// </summary>
        public static string SpellCheckIgnoreAll {
            get {
                return ResourceManager.GetString("SpellCheckIgnoreAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore.
        /// </summary>
        public static string SpellCheckIgnoreWord {
            get {
                return ResourceManager.GetString("SpellCheckIgnoreWord", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &amp;Manage Dictionaries....
        /// </summary>
        public static string SpellCheckManageDictionary {
            get {
                return ResourceManager.GetString("SpellCheckManageDictionary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New:.
        /// </summary>
        public static string SpellCheckNewWord {
            get {
                return ResourceManager.GetString("SpellCheckNewWord", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to User dictionary not writable.
        /// </summary>
        public static string SpellCheckNoUserDictionary {
            get {
                return ResourceManager.GetString("SpellCheckNoUserDictionary", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rotate!.
        /// </summary>
        public static string SpellCheckRotateTitle {
            get {
                return ResourceManager.GetString("SpellCheckRotateTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Zoom!.
        /// </summary>
        public static string SpellCheckZoomTitle {
            get {
                return ResourceManager.GetString("SpellCheckZoomTitle", resourceCulture);
            }
        }
    }
}
