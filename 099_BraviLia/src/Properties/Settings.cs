// The sign add-in's user settings (the Settings designer file): the user* values its forms and
// element code read and write, saved per user by the framework's settings store (SignsApp.Run saves each change).
// Defaults follow the code's own use; the settings XML files overwrite them. The code names the class both
// Cadmanage.Properties.Settings and Dralelin.Properties.Settings: one store, the second derives from the first.
// The AEC merge database location is the shared Common library's setting (Common.PayItemDBUtility reads it).
namespace Cadmanage.Properties
{
    public partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// There is one shared instance, created when the class is first used.
        /// SettingsBase.Synchronized marks it so that reads and writes from several threads go
        /// through the store's lock.
        /// </summary>
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Every caller reading Default gets this same object. That includes
        /// Dralelin.Properties.Settings.Default, which inherits this static member.
        /// </summary>
        public static Settings Default => defaultInstance;

        /// <summary>
        /// This property has no settings attribute, so it is not one of this store's saved values.
        /// Reads and writes pass straight to Common's own store, and only that store's Save keeps a
        /// change; this store's Save does not.
        /// </summary>
        public string userAECMergeDatabaseLocation
        {
            // Each read goes to Common's Default instance, so a value set there by any other code
            // shows here too.
            get => global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation;
            set => global::Common.Properties.Settings.Default.userAECMergeDatabaseLocation = value;
        }

        /// <summary>
        /// Each attributed property below reads and writes the store through the indexer, using its
        /// name as a string. A name that does not match a declared property makes the indexer throw
        /// SettingsPropertyNotFoundException. When no saved value exists, the DefaultSettingValue
        /// text is converted to the property's type; here "" gives an empty string.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userActiveAlignmentName { get => (string)this["userActiveAlignmentName"]; set => this["userActiveAlignmentName"] = value; }

        /// <summary>
        /// Bool defaults are written as "False" or "True" and parse to the bool, so a fresh user
        /// gets false here.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userAddLabelShapes { get => (bool)this["userAddLabelShapes"]; set => this["userAddLabelShapes"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userAlignmentMove { get => (bool)this["userAlignmentMove"]; set => this["userAlignmentMove"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userAlignmentRemove { get => (bool)this["userAlignmentRemove"]; set => this["userAlignmentRemove"] = value; }

        /// <summary>
        /// Defaults to true, unlike the move and remove flags above it, which start false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("True")]
        public bool userAlignmentWarning { get => (bool)this["userAlignmentWarning"]; set => this["userAlignmentWarning"] = value; }

        /// <summary>
        /// The text "0" is converted to the double 0.0, since the property type is double. The unit
        /// is not fixed by this class.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userAngle { get => (double)this["userAngle"]; set => this["userAngle"] = value; }

        /// <summary>
        /// Like every string setting with a "" default, this reads as an empty string, not null,
        /// until something else is stored.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userAssemblyNamePrefix { get => (string)this["userAssemblyNamePrefix"]; set => this["userAssemblyNamePrefix"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userBrowse { get => (string)this["userBrowse"]; set => this["userBrowse"] = value; }

        /// <summary>
        /// A plain flag that starts false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userConnectOnPlace { get => (bool)this["userConnectOnPlace"]; set => this["userConnectOnPlace"] = value; }

        /// <summary>
        /// This layer name and the flag after it are separate values, stored and defaulted
        /// independently ("" and false).
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userConnectorLayer { get => (string)this["userConnectorLayer"]; set => this["userConnectorLayer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userConnectorLayerUsed { get => (bool)this["userConnectorLayerUsed"]; set => this["userConnectorLayerUsed"] = value; }

        /// <summary>
        /// Empty by default.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userCustomGuide { get => (string)this["userCustomGuide"]; set => this["userCustomGuide"] = value; }

        /// <summary>
        /// Starts false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userGroupPanels { get => (bool)this["userGroupPanels"]; set => this["userGroupPanels"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userHighlight { get => (bool)this["userHighlight"]; set => this["userHighlight"] = value; }

        /// <summary>
        /// Stored as free text; the store checks nothing against a list of values.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userJustification { get => (string)this["userJustification"]; set => this["userJustification"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userLabelDrag { get => (string)this["userLabelDrag"]; set => this["userLabelDrag"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userLabelJigLayer { get => (string)this["userLabelJigLayer"]; set => this["userLabelJigLayer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userLabelPanelJustification { get => (string)this["userLabelPanelJustification"]; set => this["userLabelPanelJustification"] = value; }

        /// <summary>
        /// The default "0" is kept as the string "0", because the property type is string. Callers
        /// get text, not a number.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public string userLabelPanelLayer { get => (string)this["userLabelPanelLayer"]; set => this["userLabelPanelLayer"] = value; }

        /// <summary>
        /// One of the label options; this one defaults to true.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("True")]
        public bool userLabelPanelName { get => (bool)this["userLabelPanelName"]; set => this["userLabelPanelName"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userLabelPanelSize { get => (bool)this["userLabelPanelSize"]; set => this["userLabelPanelSize"] = value; }

        /// <summary>
        /// A double spacing that starts at 0.0. The matching post spacing below starts the same.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userLabelPanelSpacing { get => (double)this["userLabelPanelSpacing"]; set => this["userLabelPanelSpacing"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userLabelPanelState { get => (bool)this["userLabelPanelState"]; set => this["userLabelPanelState"] = value; }

        /// <summary>
        /// Also string-typed with the text default "0", like the panel and post layer settings.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public string userLabelPostCountLayer { get => (string)this["userLabelPostCountLayer"]; set => this["userLabelPostCountLayer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userLabelPostJustification { get => (string)this["userLabelPostJustification"]; set => this["userLabelPostJustification"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public string userLabelPostLayer { get => (string)this["userLabelPostLayer"]; set => this["userLabelPostLayer"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userLabelPostPayItem { get => (bool)this["userLabelPostPayItem"]; set => this["userLabelPostPayItem"] = value; }

        /// <summary>
        /// Starts at 0.0, matching the panel spacing.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userLabelPostSpacing { get => (double)this["userLabelPostSpacing"]; set => this["userLabelPostSpacing"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userLabelPostState { get => (bool)this["userLabelPostState"]; set => this["userLabelPostState"] = value; }

        /// <summary>
        /// The station option defaults to true, while the post pay-item and state options default
        /// to false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("True")]
        public bool userLabelPostStation { get => (bool)this["userLabelPostStation"]; set => this["userLabelPostStation"] = value; }

        /// <summary>
        /// Defaults to the text "Standard". No check ties it to an existing style.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Standard")]
        public string userLabelTextStyle { get => (string)this["userLabelTextStyle"]; set => this["userLabelTextStyle"] = value; }

        /// <summary>
        /// Defaults to true, like the alignment warning.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("True")]
        public bool userLabelWarning { get => (bool)this["userLabelWarning"]; set => this["userLabelWarning"] = value; }

        /// <summary>
        /// Empty until a path is saved.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userOpenPath { get => (string)this["userOpenPath"]; set => this["userOpenPath"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userPanelBlockFolder { get => (string)this["userPanelBlockFolder"]; set => this["userPanelBlockFolder"] = value; }

        // The shared Common library's: what the pay-item window sets is what the library's database reads.
        public string userPayItemDatabaseLocation { get => global::Common.Properties.Settings.Default.userPayItemDatabaseLocation; set => global::Common.Properties.Settings.Default.userPayItemDatabaseLocation = value; }

        // The pay-item window's size (104's window reads them; defaults as 081's settings give them).
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("600")]
        public double PayItemDialogWidth { get => (double)this["PayItemDialogWidth"]; set => this["PayItemDialogWidth"] = value; }

        /// <summary>
        /// Together with the width, this gives a 600 by 450 default; both are doubles converted
        /// from the default text.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("450")]
        public double PayItemDialogHeight { get => (double)this["PayItemDialogHeight"]; set => this["PayItemDialogHeight"] = value; }

        /// <summary>
        /// Free text with an empty default.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userPlaceType { get => (string)this["userPlaceType"]; set => this["userPlaceType"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userPostBlockLib { get => (string)this["userPostBlockLib"]; set => this["userPostBlockLib"] = value; }

        /// <summary>
        /// Defaults to the text "Relative". Any other text is stored as given.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Relative")]
        public string userRotation { get => (string)this["userRotation"]; set => this["userRotation"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userSorting { get => (string)this["userSorting"]; set => this["userSorting"] = value; }

        /// <summary>
        /// Starts false.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userUpdateAlignmentAngle { get => (bool)this["userUpdateAlignmentAngle"]; set => this["userUpdateAlignmentAngle"] = value; }

        /// <summary>
        /// Converts "1" to 1.0. It is the only double here whose default is not 0, apart from the
        /// dialog size.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("1")]
        public double userZoom { get => (double)this["userZoom"]; set => this["userZoom"] = value; }

        /// <summary>
        /// A separate flag from the zoom value. It starts false, so the zoom value sits stored but
        /// off by default.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("False")]
        public bool userZoomUsed { get => (bool)this["userZoomUsed"]; set => this["userZoomUsed"] = value; }

        /// <summary>
        /// This name has no "user" prefix, yet it is user-scoped like the rest and is saved per
        /// user the same way.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string ORDOrganization { get => (string)this["ORDOrganization"]; set => this["ORDOrganization"] = value; }

        /// <summary>
        /// The three layout spacings are independent doubles, each starting at 0.0.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userAssemblyLayoutSpacingFrontBack { get => (double)this["userAssemblyLayoutSpacingFrontBack"]; set => this["userAssemblyLayoutSpacingFrontBack"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userAssemblyLayoutSpacingHorizontal { get => (double)this["userAssemblyLayoutSpacingHorizontal"]; set => this["userAssemblyLayoutSpacingHorizontal"] = value; }

        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0")]
        public double userAssemblyLayoutSpacingVertical { get => (double)this["userAssemblyLayoutSpacingVertical"]; set => this["userAssemblyLayoutSpacingVertical"] = value; }

        /// <summary>
        /// Defaults to true.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("True")]
        public bool userShowToolTips { get => (bool)this["userShowToolTips"]; set => this["userShowToolTips"] = value; }

        /// <summary>
        /// The default "0.00" is kept as text and returned as the string itself; nothing here
        /// parses it.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("0.00")]
        public string userStationPrecision { get => (string)this["userStationPrecision"]; set => this["userStationPrecision"] = value; }

        /// <summary>
        /// Defaults to the text "Left".
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("Left")]
        public string userTabAlignment { get => (string)this["userTabAlignment"]; set => this["userTabAlignment"] = value; }

        /// <summary>
        /// The last setting; empty by default.
        /// </summary>
        [global::System.Configuration.UserScopedSetting, global::System.Configuration.DefaultSettingValue("")]
        public string userZoomView { get => (string)this["userZoomView"]; set => this["userZoomView"] = value; }
    }
}

namespace Dralelin.Properties
{
    /// <summary>
    /// Adds nothing and inherits Default, which returns the base-typed Cadmanage instance. No
    /// object of this sealed type is created here, so casting Default to it would throw
    /// InvalidCastException.
    /// </summary>
    public sealed class Settings : global::Cadmanage.Properties.Settings
    {
    }
}
