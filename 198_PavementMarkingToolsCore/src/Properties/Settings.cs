// The tool's user settings (the Settings designer file the project lacks): the user* values the forms and the
// drawing code read and write, saved per user by the framework's settings store.
namespace PavementMarkingToolsCore.Properties
{
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userAlignmentName { get => (string)this["userAlignmentName"]; set => this["userAlignmentName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeAlignmentName { get => (string)this["userDivergeAlignmentName"]; set => this["userDivergeAlignmentName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeElement1Id { get => (string)this["userDivergeElement1Id"]; set => this["userDivergeElement1Id"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeElement2Id { get => (string)this["userDivergeElement2Id"]; set => this["userDivergeElement2Id"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeEndPoint { get => (string)this["userDivergeEndPoint"]; set => this["userDivergeEndPoint"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeMode { get => (string)this["userDivergeMode"]; set => this["userDivergeMode"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeStartPoint { get => (string)this["userDivergeStartPoint"]; set => this["userDivergeStartPoint"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDivergeType { get => (string)this["userDivergeType"]; set => this["userDivergeType"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userDocumentLocation { get => (string)this["userDocumentLocation"]; set => this["userDocumentLocation"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userEndStation { get => (string)this["userEndStation"]; set => this["userEndStation"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Standard")]
        public string userLabelDimensionStyle { get => (string)this["userLabelDimensionStyle"]; set => this["userLabelDimensionStyle"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public string userLabelLevelName { get => (string)this["userLabelLevelName"]; set => this["userLabelLevelName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Standard")]
        public string userLabelTextStyle { get => (string)this["userLabelTextStyle"]; set => this["userLabelTextStyle"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userLogFileName { get => (string)this["userLogFileName"]; set => this["userLogFileName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userPayItemDatabaseLocation { get => (string)this["userPayItemDatabaseLocation"]; set => this["userPayItemDatabaseLocation"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationAlignmentName { get => (string)this["userSeparationAlignmentName"]; set => this["userSeparationAlignmentName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationElement1Id { get => (string)this["userSeparationElement1Id"]; set => this["userSeparationElement1Id"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationElement2Id { get => (string)this["userSeparationElement2Id"]; set => this["userSeparationElement2Id"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationEndPoint { get => (string)this["userSeparationEndPoint"]; set => this["userSeparationEndPoint"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationMode { get => (string)this["userSeparationMode"]; set => this["userSeparationMode"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSeparationStartPoint { get => (string)this["userSeparationStartPoint"]; set => this["userSeparationStartPoint"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Fixed")]
        public string userSeparationType { get => (string)this["userSeparationType"]; set => this["userSeparationType"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userStartStation { get => (string)this["userStartStation"]; set => this["userStartStation"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userStripeElementId { get => (string)this["userStripeElementId"]; set => this["userStripeElementId"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userStripeEndPoint { get => (string)this["userStripeEndPoint"]; set => this["userStripeEndPoint"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userStripeStartPoint { get => (string)this["userStripeStartPoint"]; set => this["userStripeStartPoint"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userStripingAlignmentName { get => (string)this["userStripingAlignmentName"]; set => this["userStripingAlignmentName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Alignment")]
        public string userStripingMethod { get => (string)this["userStripingMethod"]; set => this["userStripingMethod"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userMakeAllDistancesEqual { get => (bool)this["userMakeAllDistancesEqual"]; set => this["userMakeAllDistancesEqual"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userPointBuffer { get => (bool)this["userPointBuffer"]; set => this["userPointBuffer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userPointOffset { get => (bool)this["userPointOffset"]; set => this["userPointOffset"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe01 { get => (bool)this["userStripe01"]; set => this["userStripe01"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe02 { get => (bool)this["userStripe02"]; set => this["userStripe02"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe03 { get => (bool)this["userStripe03"]; set => this["userStripe03"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe04 { get => (bool)this["userStripe04"]; set => this["userStripe04"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userStripe05 { get => (bool)this["userStripe05"]; set => this["userStripe05"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("20")]
        public double userSeparationSpacing { get => (double)this["userSeparationSpacing"]; set => this["userSeparationSpacing"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userStripeEndBuffer { get => (double)this["userStripeEndBuffer"]; set => this["userStripeEndBuffer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userStripeEndOffset { get => (double)this["userStripeEndOffset"]; set => this["userStripeEndOffset"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userStripeStartBuffer { get => (double)this["userStripeStartBuffer"]; set => this["userStripeStartBuffer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userStripeStartOffset { get => (double)this["userStripeStartOffset"]; set => this["userStripeStartOffset"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public int userSeparationAngle { get => (int)this["userSeparationAngle"]; set => this["userSeparationAngle"] = value; }
    }
}
