/*
 * Describes SlopeTraceObjectSettings to the EC lightweight schema layer as a class derived from
 * the application object settings class obtained through ECClassBinder, with no properties or
 * relationship delegates added here.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// EC binder for class SlopeTraceObjectSettings.
    /// </summary>
    public class ECSlopeTraceObjectSettingsBinder
    {
        #region Class
        /// <summary>
        /// Cached class description: null until the first Class access, after which every access
        /// returns this same object.
        /// </summary>
        private static ModelLightweightClass s_class;

        private const string CLASS_SlopeTraceObjectSettings = "SlopeTraceObjectSettings";
        private const string PROP_SlopeTraceObjectSettingsCorridorTemplate = "SlopeTraceObjectSettingsCorridorTemplate";

        /// <summary>
        /// Gets the Lightweight SchemaHelpers.ModelLightweightClass
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // The lambda is handed over as the way to create new SlopeTraceObjectSettings
                    // instances; nothing further is registered on the class.
                    s_class = ModelLightweightClass.Create<SlopeTraceObjectSettings>(CLASS_SlopeTraceObjectSettings, ECClassBinder<ECApplicationObjectSettingsBinder>.Class, () => SlopeTraceObjectSettings.Create());
                }
                return s_class;
            }
        }
        #endregion
    }
}
