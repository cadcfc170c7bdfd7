// The part's user settings: the names the code reads, with
// defaults taken from the code's own use (the first item of each list the form offers).
namespace PlaceBlockGroupCore.Properties
{
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// The single shared instance, created once when the class is first used; Synchronized
        /// wraps it so indexer reads and writes from several threads are serialized.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Callers reach every setting through this property, so a value written by one caller is
        /// seen by all others in the process; it outlives the session only once Save is called on
        /// this instance.
        /// </summary>
        public static Settings Default => defaultInstance;

        /// <summary>
        /// UserScopedSetting makes the value per user and writable at run time; the
        /// DefaultSettingValue text is converted to the property type when nothing is stored, so
        /// "500" reads back as the double 500.0.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("500")]
        public double cellWindowHeight
        {
            // The indexer key must match the property name exactly, because the settings base
            // registers each property under its own name; a mismatched key fails with
            // SettingsPropertyNotFoundException. The cast unboxes the stored object and throws
            // InvalidCastException if it is not a double.
            get { return (double)this["cellWindowHeight"]; }
            // Assigning through the indexer raises SettingChanging, which a handler can cancel,
            // and then PropertyChanged; the new value stays in memory until Save.
            set { this["cellWindowHeight"] = value; }
        }

        /// <summary>
        /// Same pattern with a default of 100; the four cellWindow values are separate keys, so
        /// nothing here keeps them consistent with one another or within any range.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("100")]
        public double cellWindowLeft
        {
            get { return (double)this["cellWindowLeft"]; }
            set { this["cellWindowLeft"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("100")]
        public double cellWindowTop
        {
            get { return (double)this["cellWindowTop"]; }
            set { this["cellWindowTop"] = value; }
        }

        /// <summary>
        /// Default 600; like its siblings the setter accepts any double, including zero, negatives,
        /// NaN and infinity, since it does no checking.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("600")]
        public double cellWindowWidth
        {
            get { return (double)this["cellWindowWidth"]; }
            set { this["cellWindowWidth"] = value; }
        }

        /// <summary>
        /// The four piddialog settings repeat the cellWindow pattern with defaults 450, 100, 100
        /// and 500; their names are all lower case and the key strings follow them letter for
        /// letter.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("450")]
        public double piddialogheight
        {
            get { return (double)this["piddialogheight"]; }
            set { this["piddialogheight"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("100")]
        public double piddialogleft
        {
            get { return (double)this["piddialogleft"]; }
            set { this["piddialogleft"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("100")]
        public double piddialogtop
        {
            get { return (double)this["piddialogtop"]; }
            set { this["piddialogtop"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("500")]
        public double piddialogwidth
        {
            get { return (double)this["piddialogwidth"]; }
            set { this["piddialogwidth"] = value; }
        }

        /// <summary>
        /// A string setting: the getter casts with (string), so any stored string passes through
        /// unchanged, while a stored value of another type would throw InvalidCastException.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userAECMergeDatabaseLocation
        {
            get { return (string)this["userAECMergeDatabaseLocation"]; }
            set { this["userAECMergeDatabaseLocation"] = value; }
        }

        /// <summary>
        /// Stored as a double; the default text "0" converts to 0.0, and nothing here fixes a unit
        /// or a range, so any double round-trips.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userAngle
        {
            get { return (double)this["userAngle"]; }
            set { this["userAngle"] = value; }
        }

        /// <summary>
        /// Default "Relative"; the type is free text, so the setter accepts any string, not only
        /// the words a caller may compare it with.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Relative")]
        public string userAngleType
        {
            get { return (string)this["userAngleType"]; }
            set { this["userAngleType"] = value; }
        }

        /// <summary>
        /// A bool setting: the text "False" converts to false when nothing is stored, and the
        /// (bool) cast unboxes whatever is.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userAssocAlignment
        {
            get { return (bool)this["userAssocAlignment"]; }
            set { this["userAssocAlignment"] = value; }
        }

        /// <summary>
        /// This buffer and userEndBuffer both default to 0.0 and are stored as separate keys, so
        /// nothing ties one to the other.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userBeginBuffer
        {
            get { return (double)this["userBeginBuffer"]; }
            set { this["userBeginBuffer"] = value; }
        }

        /// <summary>
        /// Held as text rather than as a point type, so whatever format a caller writes is kept
        /// exactly as written.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userBeginPoint
        {
            get { return (string)this["userBeginPoint"]; }
            set { this["userBeginPoint"] = value; }
        }

        /// <summary>
        /// The center entries (cell, display member, library, offset) are separate keys saved one
        /// by one, so writing one leaves the others as they were.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCenterCell
        {
            get { return (string)this["userCenterCell"]; }
            set { this["userCenterCell"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCenterDisplayMember
        {
            get { return (string)this["userCenterDisplayMember"]; }
            set { this["userCenterDisplayMember"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCenterLibrary
        {
            get { return (string)this["userCenterLibrary"]; }
            set { this["userCenterLibrary"] = value; }
        }

        /// <summary>
        /// Defaults to 0.0; the upstream and downstream offsets further down are distinct keys, so
        /// setting one does not change the others.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userCenterOffset
        {
            get { return (double)this["userCenterOffset"]; }
            set { this["userCenterOffset"] = value; }
        }

        /// <summary>
        /// The custom entries repeat for center, downstream and upstream: a cell name, a draw flag
        /// defaulting to false, a pay item description and number, and a unit string.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCellName
        {
            get { return (string)this["userCustomCellName"]; }
            set { this["userCustomCellName"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCenterCellName
        {
            get { return (string)this["userCustomCenterCellName"]; }
            set { this["userCustomCenterCellName"] = value; }
        }

        /// <summary>
        /// Reads false until a caller stores true, because the default text "False" is converted on
        /// first read.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userCustomCenterDraw
        {
            get { return (bool)this["userCustomCenterDraw"]; }
            set { this["userCustomCenterDraw"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCenterPayItemDesc
        {
            get { return (string)this["userCustomCenterPayItemDesc"]; }
            set { this["userCustomCenterPayItemDesc"] = value; }
        }

        /// <summary>
        /// Held as a string, so a value such as "0012" keeps its leading zeros exactly as written.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCenterPayItemNumber
        {
            get { return (string)this["userCustomCenterPayItemNumber"]; }
            set { this["userCustomCenterPayItemNumber"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCenterUOM
        {
            get { return (string)this["userCustomCenterUOM"]; }
            set { this["userCustomCenterUOM"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomDownstreamCellName
        {
            get { return (string)this["userCustomDownstreamCellName"]; }
            set { this["userCustomDownstreamCellName"] = value; }
        }

        /// <summary>
        /// Same bool pattern as the center draw flag; each of the three draw flags is saved
        /// independently.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userCustomDownstreamDraw
        {
            get { return (bool)this["userCustomDownstreamDraw"]; }
            set { this["userCustomDownstreamDraw"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomDownstreamPayItemDesc
        {
            get { return (string)this["userCustomDownstreamPayItemDesc"]; }
            set { this["userCustomDownstreamPayItemDesc"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomDownstreamPayItemNumber
        {
            get { return (string)this["userCustomDownstreamPayItemNumber"]; }
            set { this["userCustomDownstreamPayItemNumber"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomDownstreamUOM
        {
            get { return (string)this["userCustomDownstreamUOM"]; }
            set { this["userCustomDownstreamUOM"] = value; }
        }

        /// <summary>
        /// A single library entry for the custom group, distinct from the upstream, downstream and
        /// center library keys.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomLibrary
        {
            get { return (string)this["userCustomLibrary"]; }
            set { this["userCustomLibrary"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomUpstreamCellName
        {
            get { return (string)this["userCustomUpstreamCellName"]; }
            set { this["userCustomUpstreamCellName"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userCustomUpstreamDraw
        {
            get { return (bool)this["userCustomUpstreamDraw"]; }
            set { this["userCustomUpstreamDraw"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomUpstreamPayItemDesc
        {
            get { return (string)this["userCustomUpstreamPayItemDesc"]; }
            set { this["userCustomUpstreamPayItemDesc"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomUpstreamPayItemNumber
        {
            get { return (string)this["userCustomUpstreamPayItemNumber"]; }
            set { this["userCustomUpstreamPayItemNumber"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomUpstreamUOM
        {
            get { return (string)this["userCustomUpstreamUOM"]; }
            set { this["userCustomUpstreamUOM"] = value; }
        }

        /// <summary>
        /// The key and property spell DownStream with a capital S, unlike userDownstreamCell below;
        /// since keys are matched exactly, the two spellings are not interchangeable.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDownStreamLibrary
        {
            get { return (string)this["userDownStreamLibrary"]; }
            set { this["userDownStreamLibrary"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDownstreamCell
        {
            get { return (string)this["userDownstreamCell"]; }
            set { this["userDownstreamCell"] = value; }
        }

        /// <summary>
        /// Kept as a plain string; the setter checks nothing, so any text written here reads back
        /// unchanged.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDownstreamCellPlacement
        {
            get { return (string)this["userDownstreamCellPlacement"]; }
            set { this["userDownstreamCellPlacement"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDownstreamDisplayMember
        {
            get { return (string)this["userDownstreamDisplayMember"]; }
            set { this["userDownstreamDisplayMember"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userDownstreamOffset
        {
            get { return (double)this["userDownstreamOffset"]; }
            set { this["userDownstreamOffset"] = value; }
        }

        /// <summary>
        /// Reads back as 0.0 until a value is stored, so a caller stepping by it would get a step
        /// of zero.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userDownstreamSpacing
        {
            get { return (double)this["userDownstreamSpacing"]; }
            set { this["userDownstreamSpacing"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userElementId
        {
            get { return (string)this["userElementId"]; }
            set { this["userElementId"] = value; }
        }

        /// <summary>
        /// The three Enable flags (downstream, grouping, upstream) each default to false and are
        /// read and written independently.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userEnableDownstreamCell
        {
            get { return (bool)this["userEnableDownstreamCell"]; }
            set { this["userEnableDownstreamCell"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userEnableGrouping
        {
            get { return (bool)this["userEnableGrouping"]; }
            set { this["userEnableGrouping"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userEnableUpstreamCell
        {
            get { return (bool)this["userEnableUpstreamCell"]; }
            set { this["userEnableUpstreamCell"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userEndBuffer
        {
            get { return (double)this["userEndBuffer"]; }
            set { this["userEndBuffer"] = value; }
        }

        /// <summary>
        /// Like userBeginPoint, held as text and returned exactly as stored.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userEndPoint
        {
            get { return (string)this["userEndPoint"]; }
            set { this["userEndPoint"] = value; }
        }

        /// <summary>
        /// Default "Center Block", with a space, is returned until something else is stored; an
        /// ordinary string comparison against it needs the same spelling, space and case.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Center Block")]
        public string userJustificationCell
        {
            get { return (string)this["userJustificationCell"]; }
            set { this["userJustificationCell"] = value; }
        }

        /// <summary>
        /// Default "Origin" is returned until another value is stored; the setter accepts any text.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Origin")]
        public string userJustificationEdge
        {
            get { return (string)this["userJustificationEdge"]; }
            set { this["userJustificationEdge"] = value; }
        }

        /// <summary>
        /// Stored as is; nothing here checks that the text is a valid path.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userLogFileName
        {
            get { return (string)this["userLogFileName"]; }
            set { this["userLogFileName"] = value; }
        }

        /// <summary>
        /// Same for this location string: no existence or format check happens on read or write.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userPayItemDatabaseLocation
        {
            get { return (string)this["userPayItemDatabaseLocation"]; }
            set { this["userPayItemDatabaseLocation"] = value; }
        }

        /// <summary>
        /// Kept as a string; the stored text is all this class holds of the selection.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userSelectedAlignment
        {
            get { return (string)this["userSelectedAlignment"]; }
            set { this["userSelectedAlignment"] = value; }
        }

        /// <summary>
        /// Defaults to 0.0 and is independent of the upstream and downstream spacing keys.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userSpacing
        {
            get { return (double)this["userSpacing"]; }
            set { this["userSpacing"] = value; }
        }

        /// <summary>
        /// Default "Increment"; like the other text choices the setter accepts any string.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Increment")]
        public string userSpacingStyle
        {
            get { return (string)this["userSpacingStyle"]; }
            set { this["userSpacingStyle"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamCell
        {
            get { return (string)this["userUpstreamCell"]; }
            set { this["userUpstreamCell"] = value; }
        }

        /// <summary>
        /// Mirrors the downstream placement entry; both are plain strings with no link between
        /// them.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamCellPlacement
        {
            get { return (string)this["userUpstreamCellPlacement"]; }
            set { this["userUpstreamCellPlacement"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamDisplayMember
        {
            get { return (string)this["userUpstreamDisplayMember"]; }
            set { this["userUpstreamDisplayMember"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamLibrary
        {
            get { return (string)this["userUpstreamLibrary"]; }
            set { this["userUpstreamLibrary"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userUpstreamOffset
        {
            get { return (double)this["userUpstreamOffset"]; }
            set { this["userUpstreamOffset"] = value; }
        }

        /// <summary>
        /// Last of the upstream group, default 0.0; a new setting needs its own property with a
        /// scope attribute, since the settings base registers only properties marked that way.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userUpstreamSpacing
        {
            get { return (double)this["userUpstreamSpacing"]; }
            set { this["userUpstreamSpacing"] = value; }
        }
    }
}
