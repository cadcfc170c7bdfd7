// The add-in's user settings (MSGeotechnicalTools.Properties.Settings), with exactly the names the report reads and
// writes; the defaults are the values its dialog and drawing start from.
namespace MSGeotechnicalTools.Properties
{
    /// <summary>
    /// Each property reads and writes through the inherited string indexer. The key must equal the
    /// property's own name, since the settings base class registers properties by name; a key that
    /// doesn't match throws SettingsPropertyNotFoundException rather than returning null.
    /// </summary>
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Created once when the type initializes; Synchronized wraps it so reads and writes
        /// through Default are serialized by one lock.
        /// </summary>
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            // Every caller shares this one instance, so a user-scoped value set anywhere is seen
            // everywhere and stays in memory until Save is called on it.
            get { return defaultInstance; }
        }

        /// <summary>Sheet sizes offered in the dialog: "label;HxL" entries joined by '|'.</summary>
        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("11 x 17;0.80x1.25|22 x 34;1.60x2.50")]
        public string SheetSizes
        {
            // No setter, because application-scoped values are read-only at run time. Going by the
            // summary's format, the default splits on '|' into two entries, and "22 x
            // 34;1.60x2.50" splits on ';' into the label "22 x 34" and the size "1.60x2.50".
            get { return (string)this["SheetSizes"]; }
        }

        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("1\"=30'")]
        public string Scale
        {
            get { return (string)this["Scale"]; }
            set { this["Scale"] = value; }
        }

        /// <summary>
        /// Kept as text, like Scale, VerticalExaggeration and PatternDensity, so whatever the
        /// dialog's text box holds is stored unchanged, and any reader that needs a number has to
        /// parse it; the default "3" parses to 3.
        /// </summary>
        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("3")]
        public string BorePerSheet
        {
            get { return (string)this["BorePerSheet"]; }
            set { this["BorePerSheet"] = value; }
        }

        /// <summary>Vertical exaggeration in percent (100 draws depths at true scale).</summary>
        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("100")]
        public string VerticalExaggeration
        {
            // At the default 100, depths are drawn true to scale; by the percent rule, a value of
            // 200 draws them twice as tall.
            get { return (string)this["VerticalExaggeration"]; }
            set { this["VerticalExaggeration"] = value; }
        }

        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("1")]
        public string PatternDensity
        {
            get { return (string)this["PatternDensity"]; }
            set { this["PatternDensity"] = value; }
        }

        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("False")]
        public bool SuppressLabTest
        {
            // The default text "False" is converted to a boolean when the setting loads, so the
            // cast unboxes a bool. SuppressLabTest and ReduceLabText start false, and
            // StructuralReport starts true.
            get { return (bool)this["SuppressLabTest"]; }
            set { this["SuppressLabTest"] = value; }
        }

        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("False")]
        public bool ReduceLabText
        {
            get { return (bool)this["ReduceLabText"]; }
            set { this["ReduceLabText"] = value; }
        }

        [System.Configuration.UserScopedSetting, System.Configuration.DefaultSettingValue("True")]
        public bool StructuralReport
        {
            get { return (bool)this["StructuralReport"]; }
            set { this["StructuralReport"] = value; }
        }

        /// <summary>Sizes in master units at annotation scale 1.</summary>
        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("0.01")]
        public double BoreHoleWidth
        {
            // Application-scoped like every setting from here down, so none of them can be changed
            // through Default; only the config file's applicationSettings section overrides the
            // default.
            get { return (double)this["BoreHoleWidth"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("0.01")]
        public double MajorTickLength
        {
            get { return (double)this["MajorTickLength"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("0.005")]
        public double MinorTickLength
        {
            // Half the major tick length: 0.005 against 0.01, which also equals BoreHoleWidth.
            get { return (double)this["MinorTickLength"]; }
        }

        /// <summary>Characters a soil description line holds before it wraps.</summary>
        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("30")]
        public int DescriptionLength
        {
            // The int cast unboxes the value converted from the default text "30".
            get { return (int)this["DescriptionLength"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("geotech.cel")]
        public string CellLibraryName
        {
            get { return (string)this["CellLibraryName"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("Soilboxes_dp")]
        public string SoilBoxLevel
        {
            get { return (string)this["SoilBoxLevel"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("TextGeotech")]
        public string TextLevel
        {
            get { return (string)this["TextLevel"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("GeotechMisc")]
        public string DimensionLevel
        {
            get { return (string)this["DimensionLevel"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("PELTELIN (Small)")]
        public string TextStyleName
        {
            get { return (string)this["TextStyleName"]; }
        }

        [System.Configuration.ApplicationScopedSetting, System.Configuration.DefaultSettingValue("PELTELIN_GeoLab")]
        public string DimensionStyleName
        {
            get { return (string)this["DimensionStyleName"]; }
        }
    }
}
