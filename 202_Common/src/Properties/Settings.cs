// The add-in's user settings: the names 202's code and forms
// read, with the types and defaults 201's copy of the same tool gives them (the first item each list offers); the cell
// library, field and custom offset names only 202 has are text, numbers (0) and a flag (off). The pay-item and AEC merge
// database locations are the shared Common library's settings, which its PayItemDBUtility reads.
namespace PlaceBlockGroup.Properties
{
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// One shared instance, made when the class is first used.
        /// ApplicationSettingsBase.Synchronized wraps it so that reads and writes from several
        /// threads share one lock. Every caller of Default gets this same wrapped object, so a
        /// value set by one form is seen by every other form that reads Default.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Returns the stored field rather than building a new instance, so Default is not null
        /// once the type has been initialized.
        /// </summary>
        public static Settings Default => defaultInstance;

        /// <summary>
        /// A forwarding property with no setting attribute, so it is not one of this class's stored
        /// entries. Its value lives in the Common library's Settings.Default.
        /// </summary>
        public string userPayItemDatabaseLocation
        {
            // Reads straight through on each call. A change made through the Common library's own
            // settings object shows here at once, with no copy that could go stale.
            get { return global::Common.Properties.Settings.Default.userPayItemDatabaseLocation; }
            // Writes into the Common library's settings first, then raises PropertyChanged on this
            // object under this property's name so that bindings to this class refresh. Save on
            // this class stores only its attributed entries, so this path is kept across restarts
            // only when the Common library's settings are saved.
            set { global::Common.Properties.Settings.Default.userPayItemDatabaseLocation = value; OnPropertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(nameof(userPayItemDatabaseLocation))); }
        }

        /// <summary>
        /// Follows the same forwarding pattern as the pay-item location: the value is kept in the
        /// Common library's settings, and only the change notice comes from this class.
        /// </summary>
        public string userAECMergeDatabaseLocation
        {
            get { return global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation; }
            // The write goes to the Common library's object before the notice is raised, so a
            // handler reacting to the notice already reads the new path through the getter above.
            set { global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation = value; OnPropertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(nameof(userAECMergeDatabaseLocation))); }
        }

        /// <summary>
        /// Each attributed property is one value kept per user. The default text is converted to
        /// the property's type when it is first read, so "0" here becomes 0.0 until the user's file
        /// holds another value.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double customCenterOffset
        {
            // The indexer key must name a property of this class. A key with no matching property
            // makes the indexer throw instead of returning a default. The cast unboxes, so the
            // stored object has to be a double.
            get { return (double)this["customCenterOffset"]; }
            // Setting through the indexer raises SettingChanging and then PropertyChanged. A
            // SettingChanging handler that cancels leaves the old value in place, and the new
            // value reaches disk only when Save is called.
            set { this["customCenterOffset"] = value; }
        }

        /// <summary>
        /// The custom downstream offset and spacing, and the upstream pair below, are doubles that
        /// start at 0. They are separate from userDownstreamOffset, userDownstreamSpacing and their
        /// upstream twins, so writing one set leaves the other unchanged.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double customDownstreamOffset
        {
            get { return (double)this["customDownstreamOffset"]; }
            set { this["customDownstreamOffset"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double customDownstreamSpacing
        {
            get { return (double)this["customDownstreamSpacing"]; }
            set { this["customDownstreamSpacing"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double customUpstreamOffset
        {
            get { return (double)this["customUpstreamOffset"]; }
            set { this["customUpstreamOffset"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double customUpstreamSpacing
        {
            get { return (double)this["customUpstreamSpacing"]; }
            set { this["customUpstreamSpacing"] = value; }
        }

        /// <summary>
        /// A plain number that defaults to 0. Nothing here fixes its unit or range, so any double
        /// is stored as given, whether negative or larger than a full turn.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userAngle
        {
            get { return (double)this["userAngle"]; }
            set { this["userAngle"] = value; }
        }

        /// <summary>
        /// Stored as text rather than as an enum. The default is the word Relative, and any other
        /// string written here is kept without checking.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Relative")]
        public string userAngleType
        {
            get { return (string)this["userAngleType"]; }
            set { this["userAngleType"] = value; }
        }

        /// <summary>
        /// Like the Draw, Enable and Reverse flags below, this entry parses its default text False
        /// as false, so it starts off until it is set.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userAssocAlignment
        {
            get { return (bool)this["userAssocAlignment"]; }
            set { this["userAssocAlignment"] = value; }
        }

        /// <summary>
        /// A buffer length that defaults to 0, so a user with no saved value gets no buffer at the
        /// beginning.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userBeginBuffer
        {
            get { return (double)this["userBeginBuffer"]; }
            set { this["userBeginBuffer"] = value; }
        }

        /// <summary>
        /// The begin point, like the end point below, is kept as text rather than as coordinates
        /// and is empty until set. Any reader has to parse the string, and an empty string is the
        /// first-run state.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userBeginPoint
        {
            get { return (string)this["userBeginPoint"]; }
            set { this["userBeginPoint"] = value; }
        }

        /// <summary>
        /// Together, the four pid dialog entries give a default box 500 wide and 450 high, placed
        /// at left 100 and top 100. They are doubles, so fractional sizes survive a save and
        /// reload.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("450")]
        public double piddialogheight
        {
            get { return (double)this["piddialogheight"]; }
            set { this["piddialogheight"] = value; }
        }

        /// <summary>
        /// The left and top defaults are both 100, so a first-run dialog opens 100 units in from
        /// each edge of its reference corner.
        /// </summary>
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
        /// The center cell's name, display member and field are separate text entries, each empty
        /// by default. Setting one does not fill in the others.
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
        public string userCenterField
        {
            get { return (string)this["userCenterField"]; }
            set { this["userCenterField"] = value; }
        }

        /// <summary>
        /// userCenterLib and the userCenterLibrary entry below are two distinct entries. Writing
        /// one leaves the other as it was, so a reader must pick the one it means.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCenterLib
        {
            get { return (string)this["userCenterLib"]; }
            set { this["userCenterLib"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCenterLibrary
        {
            get { return (string)this["userCenterLibrary"]; }
            set { this["userCenterLibrary"] = value; }
        }

        /// <summary>
        /// The center offset defaults to 0 and is independent of customCenterOffset above.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userCenterOffset
        {
            get { return (double)this["userCenterOffset"]; }
            set { this["userCenterOffset"] = value; }
        }

        /// <summary>
        /// The custom cell name is a single text entry, empty by default, separate from the
        /// per-position custom cell names that follow.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCellName
        {
            get { return (string)this["userCustomCellName"]; }
            set { this["userCustomCellName"] = value; }
        }

        /// <summary>
        /// The custom center cell group has six entries: the cell name, the Draw flag, the library,
        /// and the pay-item description, number and unit. All of the text entries default to empty,
        /// and the flag defaults to false. The downstream and upstream groups below repeat the same
        /// shape.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCenterCellName
        {
            get { return (string)this["userCustomCenterCellName"]; }
            set { this["userCustomCenterCellName"] = value; }
        }

        /// <summary>
        /// The flag's default text False converts to false, so custom center drawing is off until
        /// it is turned on.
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
        public string userCustomCenterLib
        {
            get { return (string)this["userCustomCenterLib"]; }
            set { this["userCustomCenterLib"] = value; }
        }

        /// <summary>
        /// The pay-item description, number and unit of measure are three unrelated strings here.
        /// Nothing keeps them consistent with one another or with the pay-item database.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomCenterPayItemDesc
        {
            get { return (string)this["userCustomCenterPayItemDesc"]; }
            set { this["userCustomCenterPayItemDesc"] = value; }
        }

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

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userCustomDownstreamDraw
        {
            get { return (bool)this["userCustomDownstreamDraw"]; }
            set { this["userCustomDownstreamDraw"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomDownstreamLib
        {
            get { return (string)this["userCustomDownstreamLib"]; }
            set { this["userCustomDownstreamLib"] = value; }
        }

        /// <summary>
        /// The name has a lowercase p, while its upstream twin is userCustomUpstreamLibPath. Code
        /// naming either property must match its exact spelling.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomDownstreamLibpath
        {
            get { return (string)this["userCustomDownstreamLibpath"]; }
            set { this["userCustomDownstreamLibpath"] = value; }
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
        /// The custom library path and library name are separate text entries, each empty by
        /// default.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomLibPath
        {
            get { return (string)this["userCustomLibPath"]; }
            set { this["userCustomLibPath"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomLibrary
        {
            get { return (string)this["userCustomLibrary"]; }
            set { this["userCustomLibrary"] = value; }
        }

        /// <summary>
        /// A further library entry, kept apart from userCustomLibrary. Both are plain text, and
        /// neither is checked against the other here.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomLibraryPW
        {
            get { return (string)this["userCustomLibraryPW"]; }
            set { this["userCustomLibraryPW"] = value; }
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
        public string userCustomUpstreamLib
        {
            get { return (string)this["userCustomUpstreamLib"]; }
            set { this["userCustomUpstreamLib"] = value; }
        }

        /// <summary>
        /// The upstream library path mirrors the downstream one but uses a capital P in its name.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userCustomUpstreamLibPath
        {
            get { return (string)this["userCustomUpstreamLibPath"]; }
            set { this["userCustomUpstreamLibPath"] = value; }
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
        /// The name has a capital S. It is a separate entry from userDownstreamLib further down,
        /// and both default to empty.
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
        /// The downstream placement is text with an empty default. Any choice of placement is read
        /// from the string as stored.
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
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDownstreamField
        {
            get { return (string)this["userDownstreamField"]; }
            set { this["userDownstreamField"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDownstreamLib
        {
            get { return (string)this["userDownstreamLib"]; }
            set { this["userDownstreamLib"] = value; }
        }

        /// <summary>
        /// The downstream offset and spacing both default to 0, so on first use they hold no offset
        /// and no spacing until a value is saved.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userDownstreamOffset
        {
            get { return (double)this["userDownstreamOffset"]; }
            set { this["userDownstreamOffset"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userDownstreamSpacing
        {
            get { return (double)this["userDownstreamSpacing"]; }
            set { this["userDownstreamSpacing"] = value; }
        }

        /// <summary>
        /// The element id is held as text rather than as a number and is empty until set. A reader
        /// that needs a numeric id has to parse the string.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userElementId
        {
            get { return (string)this["userElementId"]; }
            set { this["userElementId"] = value; }
        }

        /// <summary>
        /// The downstream and upstream Enable flags both default to false, so neither end cell is
        /// switched on in a fresh settings file.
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
        public bool userEnableUpstreamCell
        {
            get { return (bool)this["userEnableUpstreamCell"]; }
            set { this["userEnableUpstreamCell"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userEndPoint
        {
            get { return (string)this["userEndPoint"]; }
            set { this["userEndPoint"] = value; }
        }

        /// <summary>
        /// The default contains a space, "Center Cell", and is stored exactly as written, including
        /// case and spacing.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Center Cell")]
        public string userJustificationCell
        {
            get { return (string)this["userJustificationCell"]; }
            set { this["userJustificationCell"] = value; }
        }

        /// <summary>
        /// The edge justification defaults to the word Origin, and like the other choice entries it
        /// is stored as unchecked text.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Origin")]
        public string userJustificationEdge
        {
            get { return (string)this["userJustificationEdge"]; }
            set { this["userJustificationEdge"] = value; }
        }

        /// <summary>
        /// The log file name is empty by default. An empty value is what a reader sees until a name
        /// is saved.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userLogFileName
        {
            get { return (string)this["userLogFileName"]; }
            set { this["userLogFileName"] = value; }
        }

        /// <summary>
        /// The new and old pay-item numbers are two independent strings. Setting the new one does
        /// not move the previous value into the old one.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userPayItemNumberNew
        {
            get { return (string)this["userPayItemNumberNew"]; }
            set { this["userPayItemNumberNew"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userPayItemNumberOld
        {
            get { return (string)this["userPayItemNumberOld"]; }
            set { this["userPayItemNumberOld"] = value; }
        }

        /// <summary>
        /// Reverse direction defaults to false, so until it is set the path is not flagged to run
        /// backwards.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userReverseDirection
        {
            get { return (bool)this["userReverseDirection"]; }
            set { this["userReverseDirection"] = value; }
        }

        /// <summary>
        /// The selected alignment is kept as text and is empty by default.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userSelectedAlignment
        {
            get { return (string)this["userSelectedAlignment"]; }
            set { this["userSelectedAlignment"] = value; }
        }

        /// <summary>
        /// The spacing defaults to 0, and the spacing style below defaults to the word Increment.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userSpacing
        {
            get { return (double)this["userSpacing"]; }
            set { this["userSpacing"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Increment")]
        public string userSpacingStyle
        {
            get { return (string)this["userSpacingStyle"]; }
            set { this["userSpacingStyle"] = value; }
        }

        /// <summary>
        /// The upstream cell, placement, display member, field and library entries mirror the
        /// downstream set. Each is empty text by default and is stored separately from its
        /// downstream twin.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamCell
        {
            get { return (string)this["userUpstreamCell"]; }
            set { this["userUpstreamCell"] = value; }
        }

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
        public string userUpstreamField
        {
            get { return (string)this["userUpstreamField"]; }
            set { this["userUpstreamField"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamLib
        {
            get { return (string)this["userUpstreamLib"]; }
            set { this["userUpstreamLib"] = value; }
        }

        /// <summary>
        /// userUpstreamLibrary and userUpstreamLib are two distinct entries, matching the pair on
        /// the downstream side.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userUpstreamLibrary
        {
            get { return (string)this["userUpstreamLibrary"]; }
            set { this["userUpstreamLibrary"] = value; }
        }

        /// <summary>
        /// The upstream offset and spacing both default to 0, independent of the custom upstream
        /// pair above.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userUpstreamOffset
        {
            get { return (double)this["userUpstreamOffset"]; }
            set { this["userUpstreamOffset"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public double userUpstreamSpacing
        {
            get { return (double)this["userUpstreamSpacing"]; }
            set { this["userUpstreamSpacing"] = value; }
        }
        /// <summary>
        /// The four cell window entries give a default box 600 wide and 500 high, placed at left
        /// 100 and top 100. This is larger than the pid dialog's 500 by 450.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("500")]
        public double cellWindowHeight
        {
            get { return (double)this["cellWindowHeight"]; }
            set { this["cellWindowHeight"] = value; }
        }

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

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("600")]
        public double cellWindowWidth
        {
            // Like the other window sizes, the width is a double, so a value saved from a resized
            // window is restored with its fractional part.
            get { return (double)this["cellWindowWidth"]; }
            set { this["cellWindowWidth"] = value; }
        }
    }
}
