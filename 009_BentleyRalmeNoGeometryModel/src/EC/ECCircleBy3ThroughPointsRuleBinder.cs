using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy3ThroughPointsRule"/> instances.
    /// </summary>
    public class ECCircleBy3ThroughPointsRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy3ThroughPointsRule = "CircleBy3ThroughPointsRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy3ThroughPointsRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under CircleRule. The parent is built first through its Class
                    // getter. Create is the factory for new instances. No properties are added
                    // here.
                    m_class = ModelLightweightClass.Create<CircleBy3ThroughPointsRule>
                        (CLASS_CircleBy3ThroughPointsRule,
                         ECCircleRuleBinder.Class,
                         CircleBy3ThroughPointsRule.Create);
                }

                return m_class;
            }
        }
    }
}
