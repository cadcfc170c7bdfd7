using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds DTMSlopeTraceComponent, the component a slope trace rule fills with its trace lines, ponds and low
    /// points, as a graphic, 3D class derived from the geometric component class.
    /// </summary>
    public class ECDTMSlopeTraceComponentBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_DTMSlopeTraceComponent = "DTMSlopeTraceComponent";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<DTMSlopeTraceComponent>(CLASS_DTMSlopeTraceComponent,
                                ECClassBinder<ECGeometricComponentBinder>.Class, DTMSlopeTraceComponent.Create);
                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    ECHelpers.SetClassIsClass3dAttribute(m_class);
                }

                return m_class;
            }
        }
    }
}
