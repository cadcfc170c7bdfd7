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
    /// Provides a reflection of the Pnt3dToDTMElementAssociatorRule object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECPnt3dToDTMEntityAssociatorRuleBinder
    {
        /// <summary>
        /// The private constructor blocks instances; the class only serves its static Class
        /// property.
        /// </summary>
        private ECPnt3dToDTMEntityAssociatorRuleBinder()
        {
        }

        private static ModelLightweightClass m_class;

        /// <summary>
        /// The schema name says Entity while the constant and summary say Element; the string is
        /// what gets stored.
        /// </summary>
        private const string CLASS_Pnt3dToDTMElementAssociatorRule = "Pnt3dToDTMEntityAssociatorRule";

        /// <summary>
        /// RTTI lightweight class describing the Pnt3dToDTMElementAssociatorRule.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The rule is described as a child of the rule-associator base class, with
                    // Create used to build instances on read.
                    m_class = ModelLightweightClass.Create(CLASS_Pnt3dToDTMElementAssociatorRule, ECRuleAssociatorBaseBinder.Class, Pnt3dToDTMEntityAssociatorRule.Create);
                }
                return m_class;
            }
        }
    }
}
