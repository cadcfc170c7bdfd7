using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy2ThroughPointsLengthRule"/> instances.
    /// </summary>
    public class ECCircleBy2ThroughPointsLengthRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy2ThroughPointsLengthRule = "CircleBy2ThroughPointsLengthRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy2ThroughPointsLengthRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under CircleBy2ThroughPointsRule, so it inherits the
                    // SideValue option. The parent is built first through its Class getter. Create
                    // is the factory for new instances.
                    m_class = ModelLightweightClass.Create<CircleBy2ThroughPointsLengthRule>
                        (CLASS_CircleBy2ThroughPointsLengthRule,
                         ECCircleBy2ThroughPointsRuleBinder.Class,
                         CircleBy2ThroughPointsLengthRule.Create);
                }

                return m_class;
            }
        }
    }
}
