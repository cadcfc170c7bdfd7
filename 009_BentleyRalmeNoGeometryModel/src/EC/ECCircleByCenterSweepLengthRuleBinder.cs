using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleByCenterSweepLengthRule"/> instances.
    /// </summary>
    public class ECCircleByCenterSweepLengthRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleByCenterSweepLengthRule = "CircleByCenterSweepLengthRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleByCenterSweepLengthRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under CircleRule. The parent is built first through its Class
                    // getter. Create is the factory for new instances. No properties are added
                    // here; all settings are inherited from the parent chain.
                    m_class = ModelLightweightClass.Create<CircleByCenterSweepLengthRule>
                        (CLASS_CircleByCenterSweepLengthRule,
                         ECCircleRuleBinder.Class,
                         CircleByCenterSweepLengthRule.Create);
                }

                return m_class;
            }
        }
    }
}
