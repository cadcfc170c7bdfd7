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
    /// Provides a reflection of the Pnt2dToLinElemAssociatorRule object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECPnt2dToLinElemAssociatorRuleBinder
    {
        /// <summary>
        /// The private constructor blocks instances; the class only serves its static Class
        /// property.
        /// </summary>
        private ECPnt2dToLinElemAssociatorRuleBinder()
        {
        }

        private static ModelLightweightClass m_class;

        private const string CLASS_Pnt2dToLinElemAssociatorRule = "Pnt2dToLinElemAssociatorRule";

        /// <summary>
        /// RTTI lightweight class describing the Pnt2dToLinElemAssociatorRule.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The rule is described as a child of the rule-associator base class, and
                    // Create builds new instances when records are read.
                    m_class = ModelLightweightClass.Create(CLASS_Pnt2dToLinElemAssociatorRule, ECRuleAssociatorBaseBinder.Class, Pnt2dToLinElemAssociatorRule.Create);
                }
                return m_class;
            }
        }
    }
}
