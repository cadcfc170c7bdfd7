/*
 * Supplies the EC framework with the lightweight class for Pnt3dToPnt3dAssociatorRule. On the
 * first read of Class it is created from its name, the parent class from
 * ECRuleAssociatorBaseBinder and the rule's Create factory, and then cached.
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
    /// Provides a reflection of the Pnt3dToPnt3dAssociatorRule object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECPnt3dToPnt3dAssociatorRuleBinder
    {   
        /// <summary>
        /// Holds the cached class, which stays null until Class is first read.
        /// </summary>
        private static ModelLightweightClass m_class;
        
        private const string CLASS_Pnt3dToPnt3dAssociatorRule = "Pnt3dToPnt3dAssociatorRule";

        /// <summary>
        /// With the constructor private, callers use only the static Class property.
        /// </summary>
        private ECPnt3dToPnt3dAssociatorRuleBinder()
        {
        }

        /// <summary>
        /// RTTI lightweight class describing the Pnt3dToPnt3dAssociatorRule.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent argument is evaluated before Create is called, so the associator
                    // base class exists when this class is derived from it.
                    m_class =
                                ModelLightweightClass.Create
                                        (
                                        CLASS_Pnt3dToPnt3dAssociatorRule,
                                        ECRuleAssociatorBaseBinder.Class,
                                        Pnt3dToPnt3dAssociatorRule.Create
                                        );
                }
                return m_class;
            }
        }
    }
}
