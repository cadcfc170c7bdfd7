// The settings the pay-item window reads (104_BelneVel's PayItemDatabaseWindow, linked: the one copy with the
// (selection type) constructor 216 calls): its size (defaults as 081's sign settings give them) and the pay-item
// database location, which is the shared Common library's. The window names its settings `Dralelin.Properties`.
namespace Signals.Properties
{
    internal sealed partial class Settings
    {
        public string userPayItemDatabaseLocation
        {
            get { return global::Common.Properties.Settings.Default.userPayItemDatabaseLocation; }
            set { global::Common.Properties.Settings.Default.userPayItemDatabaseLocation = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("600")]
        public double PayItemDialogWidth
        {
            get { return (double)this["PayItemDialogWidth"]; }
            set { this["PayItemDialogWidth"] = value; }
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("450")]
        public double PayItemDialogHeight
        {
            get { return (double)this["PayItemDialogHeight"]; }
            set { this["PayItemDialogHeight"] = value; }
        }
    }
}

namespace Dralelin.Properties
{
    internal static class Settings
    {
        public static global::Signals.Properties.Settings Default => global::Signals.Properties.Settings.Default;
    }
}
