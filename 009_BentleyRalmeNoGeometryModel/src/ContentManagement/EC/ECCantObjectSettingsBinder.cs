/*
 * Defines a lightweight EC class named "CantObjectSettings" under the application object settings
 * class. It adds no properties of its own, so it exposes only what the parent class defines, and
 * it is built lazily and cached.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    public class ECCantObjectSettingsBinder
    {
        private static ModelLightweightClass s_class;
        private const string CLASS_CantObjectSettings = "CantObjectSettings";
        private const string PROP_CantObjectSettingsCorridorTemplate = "CantObjectSettingsCorridorTemplate";

        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // No properties are added after creation.
                    s_class = ModelLightweightClass.Create (CLASS_CantObjectSettings, ECApplicationObjectSettingsBinder.Class, CantObjectSettings.Create);
                }
                return s_class;
            }
        }

    }
}
