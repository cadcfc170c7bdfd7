using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds DTMPondAnalysisComponent, the sole entity of a pond analysis rule, as a class derived from the civil
    /// object class; it adds no properties of its own.
    /// </summary>
    public class ECDTMPondAnalysisComponentBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_DTMPondAnalysisComponent = "DTMPondAnalysisComponent";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<DTMPondAnalysisComponent>(CLASS_DTMPondAnalysisComponent,
                                ECCivilObjectBinder.Class, DTMPondAnalysisComponent.Create);
                }

                return m_class;
            }
        }
    }
}
