using Bentley.RalmeNo.Objects.Utilities;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
    {
    /// <summary>
    ///     <para>
    ///         This class is responsible for binding the CIF ECPointObjectSettings class to be
    ///         lightweight in the CIF.
    ///     </para>
    /// </summary>
    public class ECPointObjectSettingsBinder
        {
        /// <summary>
        /// Built once on the first read of Class.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass s_class;

        #region Class constant strings
        private const string CLASS_PointObjectSettings          = "PointObjectSettings";
        #endregion

        /// <summary>
        ///     <para>
        ///         Contains the static class binder for PointObjectSettings.
        ///     </para>
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
            {
            get
                {
                if (null == s_class)
                    {
                    // No properties are added here. Everything this class exposes comes from the
                    // ECApplicationObjectSettingsBinder base.
                    s_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<PointObjectSettings>(CLASS_PointObjectSettings, Bentley.RalmeNo.Objects.ECClassBinder<ECApplicationObjectSettingsBinder>.Class, PointObjectSettings.Create);
                    
                    // Add the previous class name since this class was previously called PointFeatureDefinition.
                    Bentley.RalmeNo.Objects.ECHelpers.SetPreviousClassName(s_class, "PointFeatureDefinition", "Bentley_Civil__Model_Geometry_ContentManagement.03.01");
                    }

                return s_class;
                }
            }
        }
    }
