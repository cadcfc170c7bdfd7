using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleByStartPointSweepLengthThroughPointRule"/> instances.
    /// </summary>
    public class ECCircleByStartPointSweepLengthThroughPointRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleByStartPointSweepLengthThroughPointRule = "CircleByStartPointSweepLengthThroughPointRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleByStartPointSweepLengthThroughPointRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class derived from CircleBy2ThroughPointsRule. Reading the parent's
                    // Class builds the parent first, so the inherited SideValue property exists.
                    // Create is the factory used for new instances. No properties of its own are
                    // added.
                    m_class = ModelLightweightClass.Create<CircleByStartPointSweepLengthThroughPointRule>
                        (CLASS_CircleByStartPointSweepLengthThroughPointRule,
                         ECCircleBy2ThroughPointsRuleBinder.Class,
                         CircleByStartPointSweepLengthThroughPointRule.Create);
                }

                return m_class;
            }
        }
    }
}
