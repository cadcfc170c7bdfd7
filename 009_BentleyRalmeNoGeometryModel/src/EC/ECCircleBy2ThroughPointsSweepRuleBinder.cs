using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy2ThroughPointsSweepRule"/> instances.
    /// </summary>
    public class ECCircleBy2ThroughPointsSweepRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy2ThroughPointsSweepRule = "CircleBy2ThroughPointsSweepRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy2ThroughPointsSweepRule in the EC schema.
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
                    m_class = ModelLightweightClass.Create<CircleBy2ThroughPointsSweepRule>
                        (CLASS_CircleBy2ThroughPointsSweepRule,
                         ECCircleBy2ThroughPointsRuleBinder.Class,
                         CircleBy2ThroughPointsSweepRule.Create);
                }

                return m_class;
            }
        }
    }
}
