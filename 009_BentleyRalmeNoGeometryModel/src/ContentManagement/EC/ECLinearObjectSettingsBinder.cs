/*
 * Describes LinearObjectSettings to the EC lightweight schema layer as a class derived from the
 * class built by ECLinearApplicationObjectSettingsBinder, with a single boolean property. The
 * Class getter builds this description once and records earlier class names so older stored data
 * still maps to it. It then wires the property to two static delegates that read and write
 * CreateTemplateGeometry on the instance.
 */
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// EC binder for class LinearObjectSettings.
    /// </summary>
    public class ECLinearObjectSettingsBinder
    {
        #region Class
        /// <summary>
        /// Cached class description: null until the first Class access, after which every access
        /// returns this same object.
        /// </summary>
        private static ModelLightweightClass s_class;

        private const string CLASS_LinearObjectSettings = "LinearObjectSettings";
        private const string PROP_AlignmentObjectSettingsCreateTemplateGeometry = "AlignmentObjectSettingsCreateTemplateGeometry";

        /// <summary>
        /// Gets the Lightweight SchemaHelpers.ModelLightweightClass
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The base class comes from its own lazy getter, so it is built first if
                    // needed; the lambda is handed over as the way to create new instances.
                    s_class = ModelLightweightClass.Create<LinearObjectSettings>(CLASS_LinearObjectSettings, ECLinearApplicationObjectSettingsBinder.Class, () => LinearObjectSettings.Create());
                    // Each call pairs an earlier class name with the schema it lived in, so
                    // instances stored under either name resolve to this class.
                    s_class.SetPreviousClassName("LinearFeatureDefinition", "Bentley_Civil__Model_Geometry_ContentManagement.03.01");
                    s_class.SetPreviousClassName("LinearEntity2dInPlanFeatureDefinition", "Bentley_Civil__Model_Geometry_ContentManagement.02.01");
                    // The PropertyIndex value given to the property comes back to the delegates as
                    // propertyData, which is how they tell properties apart.
                    LightweightBooleanType linearObjectSettingsBool = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    s_class.Add(new LightweightProperty(PROP_AlignmentObjectSettingsCreateTemplateGeometry, linearObjectSettingsBool, PropertyIndex.CreateTemplateGeometry));
                }
                return s_class;
            }
        }
        private enum PropertyIndex
        {
            CreateTemplateGeometry,
        };

        /// <summary>
        /// Returns false when instanceData is not a LinearObjectSettings or the index does not
        /// match, rather than throwing.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            LinearObjectSettings linearObjectSettings = instanceData as LinearObjectSettings;
            if (linearObjectSettings != null)
            {
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                if (propertyIndex == PropertyIndex.CreateTemplateGeometry)
                    return linearObjectSettings.CreateTemplateGeometry;
            }
            return false;
        }

        /// <summary>
        /// A wrong instance type or an unmatched index leaves the instance unchanged.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            LinearObjectSettings alignmentObjectSettings = instanceData as LinearObjectSettings;
            if (alignmentObjectSettings != null)
            {
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                if (propertyIndex == PropertyIndex.CreateTemplateGeometry)
                    alignmentObjectSettings.CreateTemplateGeometry = value;
            }

        }

        #endregion
    }
}
