/*
 * Registers the concrete Pnt2dToPnt2dCoordinateTransitionRule with the lightweight EC layer as a
 * subclass of the class from ECBasePnt2dHorizontalRuleBinder. It adds no properties, so everything
 * it exposes comes from that parent.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Class that binds <see cref="Pnt2dToPnt2dCoordinateTransitionRule"/> to ECClass implementation.
    /// </summary>
    public class ECPnt2dToPnt2dCoordinateTransitionRuleBinder
    {
        private const string CLASS_Pnt2dToPnt2dCoordinateTransitionRule = "Pnt2dToPnt2dCoordinateTransitionRule";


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
                    // Built once, on the first read of Class. The parent class is obtained first,
                    // and Pnt2dToPnt2dCoordinateTransitionRule.Create is given as the factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<Pnt2dToPnt2dCoordinateTransitionRule>(CLASS_Pnt2dToPnt2dCoordinateTransitionRule, ECBasePnt2dHorizontalRuleBinder.Class, Pnt2dToPnt2dCoordinateTransitionRule.Create);
                }
                return m_class;
            }
        }
    }
}
