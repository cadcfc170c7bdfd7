/*
 * Defines an abstract lightweight EC class for LinearApplicationObjectSettings under the
 * application object settings class. The alignment binder uses it as its parent class, and it is
 * created once on first access.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// With no access modifier this class is internal to its assembly.
    /// </summary>
    class ECLinearApplicationObjectSettingsBinder
    {
        private static ModelLightweightClass s_class;
        private const string CLASS_LinearApplicationObjectSettings = "LinearApplicationObjectSettings";

        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The type argument replaces the factory delegate the concrete binders pass.
                    s_class = ModelLightweightClass.CreateAbstract<LinearApplicationObjectSettings> (CLASS_LinearApplicationObjectSettings, ECApplicationObjectSettingsBinder.Class );
                }
                return s_class;
            }
        }
    }
}
