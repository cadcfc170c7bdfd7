using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleRule"/> instances.
    /// </summary>
    public class ECCircleRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleRule = "CircleRule";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Abstract base for every circle rule binder here. No factory is passed and no
                    // properties are added. Subclasses call this getter, so it is built before any
                    // of them.
                    m_class = ModelLightweightClass.CreateAbstract<CircleRule>(CLASS_CircleRule, ECBaseGeometricRuleBinder.Class);
                }

                return m_class;
            }
        }
    }
}
