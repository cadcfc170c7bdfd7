using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy2ThroughPointsRadiusRule"/> instances.
    /// </summary>
    public class ECCircleBy2ThroughPointsRadiusRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy2ThroughPointsRadiusRule = "CircleBy2ThroughPointsRadiusRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy2ThroughPointsRadiusRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under CircleBy2ThroughPointsRule, so it inherits SideValue.
                    // The parent is built first through its Class getter. Create is the factory
                    // for new instances.
                    m_class = ModelLightweightClass.Create<CircleBy2ThroughPointsRadiusRule>
                        (CLASS_CircleBy2ThroughPointsRadiusRule,
                         ECCircleBy2ThroughPointsRuleBinder.Class,
                         CircleBy2ThroughPointsRadiusRule.Create);
                }

                return m_class;
            }
        }
    }
}
