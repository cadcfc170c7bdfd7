// The add-in's user settings: the names its code and forms
// read, typed as they are read here (numbers the code parses are text), with the defaults 198's copy of the tool gives
// them. The AEC merge database location is the shared Common library's setting, which its PayItemDBUtility reads.
namespace PavementMarkingTool.Properties
{
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the one instance so its settings can be read and written from more
        /// than one thread; every caller shares it through Default.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        /// <summary>
        /// All reads and writes go through this shared instance, as StripingControl does for
        /// userMakeAllDistancesEqual.
        /// </summary>
        public static Settings Default => defaultInstance;

        /// <summary>
        /// This property has no settings attribute, so it is not one of this class's stored
        /// settings and saving this instance does not write it. Reads and writes go straight to the
        /// Common library's settings, which store it.
        /// </summary>
        public string userAECMergeDatabaseLocation
        {
            get { return global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation; }
            // PropertyChanged is raised on this instance after the forwarded write, so anything
            // bound to this class sees the new value.
            set { global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation = value; OnPropertyChanged(this, new global::System.ComponentModel.PropertyChangedEventArgs(nameof(userAECMergeDatabaseLocation))); }
        }

        /// <summary>
        /// Each user-scoped value is kept per user. Until one is stored, the indexer returns the
        /// DefaultSettingValue text converted to the property's type, here an empty string.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userAlignmentName
        {
            // The indexer returns object, so each getter casts to the property's declared type.
            get { return (string)this["userAlignmentName"]; }
            // A setter only changes the value in memory; it persists once Save is called on this
            // instance.
            set { this["userAlignmentName"] = value; }
        }

        /// <summary>
        /// This id, like the other element ids, stations and points below, is plain text that
        /// callers convert.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeElement1Id
        {
            get { return (string)this["userDivergeElement1Id"]; }
            set { this["userDivergeElement1Id"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeElement2Id
        {
            get { return (string)this["userDivergeElement2Id"]; }
            set { this["userDivergeElement2Id"] = value; }
        }

        /// <summary>
        /// Both diverge end points start as empty text, as do the separation and stripe end points.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeEndPoint
        {
            get { return (string)this["userDivergeEndPoint"]; }
            set { this["userDivergeEndPoint"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeStartPoint
        {
            get { return (string)this["userDivergeStartPoint"]; }
            set { this["userDivergeStartPoint"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userDocumentLocation
        {
            get { return (string)this["userDocumentLocation"]; }
            set { this["userDocumentLocation"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userECPAlignmentName
        {
            get { return (string)this["userECPAlignmentName"]; }
            set { this["userECPAlignmentName"] = value; }
        }

        /// <summary>
        /// Stations are kept as text, so an empty default means no station has been stored yet.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userEndStation
        {
            get { return (string)this["userEndStation"]; }
            set { this["userEndStation"] = value; }
        }

        /// <summary>
        /// Defaults to the text Standard, as the label text style below also does.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Standard")]
        public string userLabelDimensionStyle
        {
            get { return (string)this["userLabelDimensionStyle"]; }
            set { this["userLabelDimensionStyle"] = value; }
        }

        /// <summary>
        /// The default is the text 0, held as a string rather than a number.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string userLabelLevelName
        {
            get { return (string)this["userLabelLevelName"]; }
            set { this["userLabelLevelName"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Standard")]
        public string userLabelTextStyle
        {
            get { return (string)this["userLabelTextStyle"]; }
            set { this["userLabelTextStyle"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userLogFileName
        {
            get { return (string)this["userLogFileName"]; }
            set { this["userLogFileName"] = value; }
        }

        /// <summary>
        /// Bool settings take their default from the text False, which converts to false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userMakeAllDistancesEqual
        {
            // When true, StripingControl gives stripes 2–6 the spacing typed for stripe 1 and
            // ignores their own boxes.
            get { return (bool)this["userMakeAllDistancesEqual"]; }
            set { this["userMakeAllDistancesEqual"] = value; }
        }

        /// <summary>
        /// Distances, angles, spacings and buffers are stored as text. A caller must parse them and
        /// choose what an unreadable value means, as StripingControl does by falling back to 0 for
        /// its spacing boxes.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string userOffsetDistance
        {
            get { return (string)this["userOffsetDistance"]; }
            set { this["userOffsetDistance"] = value; }
        }

        /// <summary>
        /// A flag that defaults to false, unlike the buffer distances, which are text.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userPointBuffer
        {
            get { return (bool)this["userPointBuffer"]; }
            set { this["userPointBuffer"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string userSeparationAngle
        {
            get { return (string)this["userSeparationAngle"]; }
            set { this["userSeparationAngle"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationElement1Id
        {
            get { return (string)this["userSeparationElement1Id"]; }
            set { this["userSeparationElement1Id"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationElement2Id
        {
            get { return (string)this["userSeparationElement2Id"]; }
            set { this["userSeparationElement2Id"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationEndPoint
        {
            get { return (string)this["userSeparationEndPoint"]; }
            set { this["userSeparationEndPoint"] = value; }
        }

        /// <summary>
        /// Unlike the other distances, this one defaults to the text 20 rather than 0.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("20")]
        public string userSeparationSpacing
        {
            get { return (string)this["userSeparationSpacing"]; }
            set { this["userSeparationSpacing"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationStartPoint
        {
            get { return (string)this["userSeparationStartPoint"]; }
            set { this["userSeparationStartPoint"] = value; }
        }

        /// <summary>
        /// Defaults to the text Fixed; the setter accepts any other text unchanged.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("Fixed")]
        public string userSeparationType
        {
            get { return (string)this["userSeparationType"]; }
            set { this["userSeparationType"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userStartStation
        {
            get { return (string)this["userStartStation"]; }
            set { this["userStartStation"] = value; }
        }

        /// <summary>
        /// Five flags, 01 to 05, each defaulting to false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe01
        {
            get { return (bool)this["userStripe01"]; }
            set { this["userStripe01"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe02
        {
            get { return (bool)this["userStripe02"]; }
            set { this["userStripe02"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe03
        {
            get { return (bool)this["userStripe03"]; }
            set { this["userStripe03"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe04
        {
            get { return (bool)this["userStripe04"]; }
            set { this["userStripe04"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe05
        {
            get { return (bool)this["userStripe05"]; }
            set { this["userStripe05"] = value; }
        }

        /// <summary>
        /// The stripe element and its start and end points are text, like the separation and
        /// diverge settings.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userStripeElementId
        {
            get { return (string)this["userStripeElementId"]; }
            set { this["userStripeElementId"] = value; }
        }

        /// <summary>
        /// The start and end buffers both default to the text 0 and must be parsed before use.
        /// </summary>
        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string userStripeEndBuffer
        {
            get { return (string)this["userStripeEndBuffer"]; }
            set { this["userStripeEndBuffer"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userStripeEndPoint
        {
            get { return (string)this["userStripeEndPoint"]; }
            set { this["userStripeEndPoint"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0")]
        public string userStripeStartBuffer
        {
            get { return (string)this["userStripeStartBuffer"]; }
            set { this["userStripeStartBuffer"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("")]
        public string userStripeStartPoint
        {
            get { return (string)this["userStripeStartPoint"]; }
            set { this["userStripeStartPoint"] = value; }
        }
    }
}
