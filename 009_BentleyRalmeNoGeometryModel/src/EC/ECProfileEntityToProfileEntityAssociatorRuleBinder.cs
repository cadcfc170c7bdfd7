/*
 * Supplies the EC framework with the lightweight class for
 * ProfileEntityToProfileEntityAssociatorRule. On the first read of Class it is built from its
 * name, the parent class from ECRuleAssociatorBaseBinder and the rule's Create factory, and it is
 * cached so later reads share one instance.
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
    /// Provides a reflection of the ProfileEntityToProfileEntityAssociatorRule object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECProfileEntityToProfileEntityAssociatorRuleBinder
    {   
        /// <summary>
        /// Holds the cached class, which stays null until Class is first read.
        /// </summary>
        private static ModelLightweightClass m_class;
        
        private const string CLASS_ProfileEntityToProfileEntityAssociatorRule = "ProfileEntityToProfileEntityAssociatorRule";

        /// <summary>
        /// The private constructor keeps the binder static-only, with Class as its one entry point.
        /// </summary>
        private ECProfileEntityToProfileEntityAssociatorRuleBinder()
        {
        }

        /// <summary>
        /// RTTI lightweight class describing the ProfileEntityToProfileEntityAssociatorRule.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The parent comes from ECRuleAssociatorBaseBinder.Class and is evaluated
                    // before Create, so this class is derived from the associator base.
                    m_class =
                                ModelLightweightClass.Create
                                        (
                                        CLASS_ProfileEntityToProfileEntityAssociatorRule,
                                        ECRuleAssociatorBaseBinder.Class,
                                        ProfileEntityToProfileEntityAssociatorRule.Create
                                        );
                }
                return m_class;
            }
        }
    }
}
