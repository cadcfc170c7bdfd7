// The add-in's user settings: the names 216's code reads, with
// the types its code gives them; defaults empty or 0, PayItemType -1 (no item chosen, as the place panel sets it), QuantityFactor 1.
// The AEC merge database location is the shared Common library's setting, which its PayItemDBUtility reads.
namespace Signals.Properties
{
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// A single instance, wrapped by ApplicationSettingsBase.Synchronized so its property
        /// access is locked.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Every form reads and writes this one instance. Values stay in memory until Save is
        /// called on it.
        /// </summary>
        public static Settings Default => defaultInstance;

        /// <summary>
        /// Not stored in this class: reads and writes go to the Common library's setting of the
        /// same name, so both see one value.
        /// </summary>
        public string userAECMergeDatabaseLocation
        {
            get { return global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation; }
            set { global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation = value; }
        }

        /// <summary>
        /// Written by the place panel's alignment selection and by Initialize from a pattern; empty
        /// when nothing is selected.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string AlignmentName
        {
            get { return (string)this["AlignmentName"]; }
            set { this["AlignmentName"] = value; }
        }

        /// <summary>
        /// Arm and column dimensions are kept as strings with a default of "0". The place panel
        /// copies them from the chosen cell and leaves them unchanged when no cell is selected.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string ArmLengthX
        {
            get { return (string)this["ArmLengthX"]; }
            set { this["ArmLengthX"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string ArmLengthY
        {
            get { return (string)this["ArmLengthY"]; }
            set { this["ArmLengthY"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string ArmRadiusX
        {
            get { return (string)this["ArmRadiusX"]; }
            set { this["ArmRadiusX"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string ArmRadiusY
        {
            get { return (string)this["ArmRadiusY"]; }
            set { this["ArmRadiusY"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string Category
        {
            get { return (string)this["Category"]; }
            set { this["Category"] = value; }
        }

        /// <summary>
        /// Cleared whenever the pay item type changes, and set again when a cell is picked or a
        /// pattern is loaded.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string CellName
        {
            get { return (string)this["CellName"]; }
            set { this["CellName"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string ColWidth
        {
            get { return (string)this["ColWidth"]; }
            set { this["ColWidth"] = value; }
        }

        /// <summary>
        /// A double. The place panel stores any text that parses, negative values included.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double ExtraLength
        {
            get { return (double)this["ExtraLength"]; }
            set { this["ExtraLength"] = value; }
        }

        /// <summary>
        /// Each getter casts the stored object to its declared type, so a value of another type
        /// under the same key throws InvalidCastException.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public uint LabelBorderStyle
        {
            get { return (uint)this["LabelBorderStyle"]; }
            set { this["LabelBorderStyle"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string LabelJustification
        {
            get { return (string)this["LabelJustification"]; }
            set { this["LabelJustification"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string LabelLayer
        {
            get { return (string)this["LabelLayer"]; }
            set { this["LabelLayer"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double LabelSpacing
        {
            get { return (double)this["LabelSpacing"]; }
            set { this["LabelSpacing"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string LabelTextStyleName
        {
            get { return (string)this["LabelTextStyleName"]; }
            set { this["LabelTextStyleName"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string LevelName
        {
            get { return (string)this["LevelName"]; }
            set { this["LevelName"] = value; }
        }

        /// <summary>
        /// Set by SelectSignalPatternForm's OK as the name of the chosen pattern.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string PatternName
        {
            get { return (string)this["PatternName"]; }
            set { this["PatternName"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string PayItemDatabaseLocation
        {
            get { return (string)this["PayItemDatabaseLocation"]; }
            set { this["PayItemDatabaseLocation"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string PayItemDescription
        {
            get { return (string)this["PayItemDescription"]; }
            set { this["PayItemDescription"] = value; }
        }

        /// <summary>
        /// The primary pay item's number, copied from the place panel's text on every field change.
        /// Additional pay items live only in the panel's list, not here.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string PayItemId
        {
            get { return (string)this["PayItemId"]; }
            set { this["PayItemId"] = value; }
        }

        /// <summary>
        /// -1 means no type chosen. The place panel stores the cast PayItemType value when the type
        /// selection changes.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("-1")]
        public int PayItemType
        {
            get { return (int)this["PayItemType"]; }
            set { this["PayItemType"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string PipeRadius
        {
            get { return (string)this["PipeRadius"]; }
            set { this["PipeRadius"] = value; }
        }

        /// <summary>
        /// Defaults to 1. The place panel writes only whole numbers above 0, so a field edited to 0
        /// keeps the last valid factor.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("1")]
        public int QuantityFactor
        {
            get { return (int)this["QuantityFactor"]; }
            set { this["QuantityFactor"] = value; }
        }

        /// <summary>
        /// Only written when the place panel's rotation text parses as a double.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double RotationAngle
        {
            get { return (double)this["RotationAngle"]; }
            set { this["RotationAngle"] = value; }
        }

        /// <summary>
        /// Written only when a pattern is loaded into the place panel; the panel has no field for
        /// it.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double RotationBetweenArms
        {
            get { return (double)this["RotationBetweenArms"]; }
            set { this["RotationBetweenArms"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string SignalDatabaseLocation
        {
            get { return (string)this["SignalDatabaseLocation"]; }
            set { this["SignalDatabaseLocation"] = value; }
        }

        /// <summary>
        /// Copied together with Category on every text change in the place panel.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string Subcategory
        {
            get { return (string)this["Subcategory"]; }
            set { this["Subcategory"] = value; }
        }
    }
}
