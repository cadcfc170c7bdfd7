using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy2ThroughPointsEndTangentDirectionRule"/> instances.
    /// </summary>
    public class ECCircleBy2ThroughPointsEndTangentDirectionRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy2ThroughPointsEndTangentDirectionRule = "CircleBy2ThroughPointsEndTangentDirectionRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy2ThroughPointEndTangentDirectionRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class derived directly from CircleRule, not from
                    // CircleBy2ThroughPointsRule, so it has no SideValue property. Create is the
                    // factory for new instances.
                    m_class = ModelLightweightClass.Create<CircleBy2ThroughPointsEndTangentDirectionRule>
                                        (CLASS_CircleBy2ThroughPointsEndTangentDirectionRule,
                                         ECCircleRuleBinder.Class,
                                         CircleBy2ThroughPointsEndTangentDirectionRule.Create);
                }

                return m_class;
            }
        }
    }
}
