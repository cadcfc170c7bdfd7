/*
 * Registers the concrete lightweight EC class Pnt2dToPnt2dIdentityRule, with
 * Pnt2dToPnt2dIdentityRule.Create as factory. Its parent is the abstract class from
 * ECBasePnt2dHorizontalRuleBinder, so it adds no properties of its own and exposes ReverseStatus
 * and whatever that parent inherits.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// ECBinder of a Pnt2dToPnt2dIdentityRule.
    /// </summary>
    public class ECPnt2dToPnt2dIdentityRuleBinder
    {
        #region Property Name Constants

        private const string CLASS_Pnt2dToPnt2dIdentityRule = "Pnt2dToPnt2dIdentityRule";

        #endregion

        #region ECClass creation

        /// <summary>
        /// Built on the first read of Class, then returned unchanged.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the light weight class.
        /// </summary>
        /// <value>
        /// The class.
        /// </value>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Reading ECBasePnt2dHorizontalRuleBinder.Class here builds the abstract
                    // parent first.
                    m_class = ModelLightweightClass.Create<Pnt2dToPnt2dIdentityRule>(CLASS_Pnt2dToPnt2dIdentityRule, ECBasePnt2dHorizontalRuleBinder.Class, Pnt2dToPnt2dIdentityRule.Create);
                }

                return m_class;
            }
        }
        #endregion
    }
}
