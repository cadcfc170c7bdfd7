using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="LinEnt3dByPlanProfileRule"/> to ECClass implementation.
    /// </summary>
    public class ECLinEnt3dByPlanProfileRuleBinder
    {
        /// <summary>
        /// Concrete class with no properties of its own. Everything it exposes is inherited from
        /// the plan-and-profile base class.
        /// </summary>
        private const string CLASS_LinEnt3dByPlanProfileRule = "LinEnt3dByPlanProfileRule";

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// The ECClass Binder that defines the Element Rule class.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The factory registered here is what creates instances, since the base class
                    // is abstract.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<LinEnt3dByPlanProfileRule>(CLASS_LinEnt3dByPlanProfileRule, ECBaseLinEnt3dByPlanProfileRuleBinder.Class, LinEnt3dByPlanProfileRule.Create);
                }
                return m_class;
            }
        }
    }
}
