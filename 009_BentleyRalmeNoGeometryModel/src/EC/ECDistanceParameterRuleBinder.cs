/*
 * Registers "DistanceParameterRule" as an abstract lightweight EC class under the
 * geometric-entity-referencing rule class, built once on the first read of Class and cached.
 */
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDistanceParameterRuleBinder
        {
        #region Class name: DistanceParameterRule
        private const string CLASS_DistanceParameterRule = "DistanceParameterRule";
        #endregion

        #region Accessors: DistanceParameterRule

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // CreateAbstract takes no factory, so no instances are made for this class
                    // itself; concrete rule classes such as DistanceParameterToPointEntity2dRule
                    // use it as their parent.
                    m_class = ModelLightweightClass.CreateAbstract<DistanceParameterRule> (CLASS_DistanceParameterRule,
                                                                ECGeometricEntityReferencingRuleBinder.Class);

                    }
                return m_class;
                }
            }
        #endregion

        }
    }
