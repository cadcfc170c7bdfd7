/*
 * Supplies the EC framework with the lightweight class for Pnt2dToPnt2dAssociatorRule. The class
 * is created on the first read of Class from three things: its name, the parent class taken from
 * ECRuleAssociatorBaseBinder, and the rule's Create factory.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.Model.Wrapper;
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GeometryModel.Wrapper;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Provides a reflection of the Pnt2dToPnt2dAssociatorRule object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECPnt2dToPnt2dAssociatorRuleBinder
    {
        /// <summary>
        /// Stays null until the first Class read, and later reads return the cached class.
        /// </summary>
        private static ModelLightweightClass m_class;

        private const string CLASS_Pnt2dToPnt2dAssociatorRule = "Pnt2dToPnt2dAssociatorRule";

        /// <summary>
        /// The private constructor leaves the static Class property as the only way in, since no
        /// binder object can be made from outside.
        /// </summary>
        private ECPnt2dToPnt2dAssociatorRuleBinder()
        {
        }

        /// <summary>
        /// RTTI lightweight class describing the Pnt2dToPnt2dAssociatorRule.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent is read from ECRuleAssociatorBaseBinder.Class as an argument, so
                    // it is fetched before Create runs and the new class derives from it.
                    m_class =
                                ModelLightweightClass.Create
                                        (
                                        CLASS_Pnt2dToPnt2dAssociatorRule,
                                        ECRuleAssociatorBaseBinder.Class,
                                        Pnt2dToPnt2dAssociatorRule.Create
                                        );
                }
                return m_class;
            }
        }
    }
}
