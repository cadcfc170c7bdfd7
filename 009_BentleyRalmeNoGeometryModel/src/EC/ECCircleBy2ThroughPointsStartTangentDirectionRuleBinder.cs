using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy2ThroughPointsStartTangentDirectionRule"/> instances.
    /// </summary>
    public class ECCircleBy2ThroughPointsStartTangentDirectionRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy2ThroughPointsStartTangentDirectionRule = "CircleBy2ThroughPointsStartTangentDirectionRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy2ThroughPointsStartTangentDirectionRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class derived directly from CircleRule, so it has no inherited
                    // SideValue property. The parent is built first through its Class getter.
                    // Create is the factory.
                    m_class = ModelLightweightClass.Create<CircleBy2ThroughPointsStartTangentDirectionRule>
                                        (CLASS_CircleBy2ThroughPointsStartTangentDirectionRule,
                                         ECCircleRuleBinder.Class,
                                         CircleBy2ThroughPointsStartTangentDirectionRule.Create);
                }

                return m_class;
            }
        }
    }
}
