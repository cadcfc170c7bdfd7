/*
 * Defines a lightweight EC class named "PortalObjectSettings" under the application object
 * settings class, with no properties of its own. The class is created with the
 * PortalObjectSettings factory on the first read of Class and then cached.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    #region ECPortalObjectSettingsBinder
    public  class ECPortalObjectSettingsBinder
    {
        private static ModelLightweightClass sClass;
        private const string CLASS_PortalObjectSettings = "PortalObjectSettings";

        #region class PortalObjectSettings

        public static ModelLightweightClass Class
        {
            get
            {
                if (sClass == null)
                    sClass = ModelLightweightClass.Create(CLASS_PortalObjectSettings, ECApplicationObjectSettingsBinder.Class, PortalObjectSettings.Create);

                return sClass;
            }
        }

        #endregion
    }
    #endregion ECPortalObjectSettingsBinder
}
