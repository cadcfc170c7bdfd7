/*
 * Defines a lightweight EC class named "SightVisibilitySectionObjectSettings" under the
 * application object settings class. It adds no properties, and Class builds it once with the
 * SightVisibilitySectionObjectSettings factory and then returns the cached instance.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    #region ECSightVisibilitySectionObjectSettingsBinder
    public class ECSightVisibilitySectionObjectSettingsBinder
    {
        private static ModelLightweightClass s_class;

        private const string CLASS_SightVisibilitySectionObjectSettings = "SightVisibilitySectionObjectSettings";
        #region class SightVisibilitySectionObjectSettings
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The parent's Class getter runs first, so the parent class exists before this
                    // one is created.
                    s_class = ModelLightweightClass.Create (CLASS_SightVisibilitySectionObjectSettings, ECApplicationObjectSettingsBinder.Class, SightVisibilitySectionObjectSettings.Create);
                }
                return s_class;
            }
        }
        #endregion
    }
    #endregion ECSightVisibilitySectionObjectSettingsBinder

}
