using Bentley.RalmeNo.Objects.Utilities;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
    {
    /// <summary>
    ///     <para>
    ///         This class is responsible for binding the CIF ECSolidObjectSettings class to be
    ///         lightweight in the CIF.
    ///     </para>
    /// </summary>
    public class ECSolidObjectSettingsBinder
        {
        /// <summary>
        /// Built once on first access and then reused.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass s_class;

        private const string CLASS_SolidObjectSettings = "SolidObjectSettings";

        /// <summary>
        ///     <para>
        ///         Contains the static class binder for SolidObjectSettings.
        ///     </para>
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
            {
            get
                {
                // No properties or holder delegates are added. The class relies entirely on the
                // ECApplicationObjectSettingsBinder base.
                if (null == s_class)
                    s_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<SolidObjectSettings>(CLASS_SolidObjectSettings, Bentley.RalmeNo.Objects.ECClassBinder<ECApplicationObjectSettingsBinder>.Class, SolidObjectSettings.Create);

                return s_class;
                }
            }
        }
    }
