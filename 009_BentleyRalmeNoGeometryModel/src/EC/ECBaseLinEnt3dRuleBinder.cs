using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="BaseLinEnt3dRule"/> to ECClass implementation.
    /// </summary>
    public class ECBaseLinEnt3dRuleBinder
    {
        /// <summary>
        /// Abstract class that adds no properties. It only places 3D linear element rules under the
        /// geometric rule class in the hierarchy.
        /// </summary>
        private const string CLASS_BaseLinEnt3dRule = "BaseLinEnt3dRule";

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// The ECClass Binder that defines the Element Rule class.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                // Built lazily once and cached. Derived binders reach this class through their own
                // Class getters, which fixes the order in which the classes are created.
                if (m_class == null)
                {
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<BaseLinEnt3dRule>(CLASS_BaseLinEnt3dRule, ECBaseGeometricRuleBinder.Class);
                }
                return m_class;
            }
        }
    }
}
