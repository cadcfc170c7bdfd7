/*
 * Registers the concrete "DistanceParameterToPointEntity2dRule" EC class, built once on the first
 * read of Class and then cached.
 */
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDistanceParameterToPointEntity2dRuleBinder
        {
        #region Class name: DistanceParameterToPointEntity2dRule
        private const string CLASS_DistanceParameterToPointEntity2dRule = "DistanceParameterToPointEntity2dRule";
        #endregion

        #region Accessors: DistanceParameterToPointEntity2dRule

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The parent comes from ECDistanceParameterRuleBinder.Class, which builds the
                    // abstract rule class first if needed, and the lambda creates new rule
                    // instances.
                    m_class = ModelLightweightClass.Create<DistanceParameterToPointEntity2dRule> (CLASS_DistanceParameterToPointEntity2dRule,
                                                                ECDistanceParameterRuleBinder.Class, ()=>DistanceParameterToPointEntity2dRule.Create());
                    }
                return m_class;
                }
            }
        #endregion
        }
    }
