using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleByThroughPointSweepLengthDirectionRule"/> instances.
    /// </summary>
    public class ECCircleByThroughPointSweepLengthDirectionRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleByThroughPointSweepLengthDirectionRule = "CircleByThroughPointSweepLengthDirectionRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleByThroughPointSweepLengthDirectionRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class derived from CircleRule. Reading the parent's Class here
                    // builds the parent first. Create is the factory for new instances. This class
                    // adds no properties, so every setting comes from the parent chain.
                    m_class = ModelLightweightClass.Create<CircleByThroughPointSweepLengthDirectionRule>
                        (CLASS_CircleByThroughPointSweepLengthDirectionRule,
                         ECCircleRuleBinder.Class,
                         CircleByThroughPointSweepLengthDirectionRule.Create);
                }

                return m_class;
            }
        }
    }
}
