using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleByThroughPointRadiusDirectionRule"/> instances.
    /// </summary>
    public class ECCircleByThroughPointRadiusDirectionRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleByThroughPointRadiusDirectionRule = "CircleByThroughPointRadiusDirectionRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleByThroughPointRadiusDirectionRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under CircleRule. The parent is built first through its Class
                    // getter. Create is the factory for new instances. No properties are added
                    // here; every setting comes from the parent chain.
                    m_class = ModelLightweightClass.Create<CircleByThroughPointRadiusDirectionRule>
                        (CLASS_CircleByThroughPointRadiusDirectionRule,
                         ECCircleRuleBinder.Class,
                         CircleByThroughPointRadiusDirectionRule.Create);
                }

                return m_class;
            }
        }
    }
}
