/*
 * Describes the abstract lightweight EC class "ProfileCurve2ThroughPointsRule", built on
 * ECProfileCurveBaseRuleBinder.Class, with no instance factory and no properties of its own. The
 * Class getter builds it on first read and caches it. The VC-parameter, VPI and three-point curve
 * binders use it as their parent.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileCurve2ThroughPointsRuleBinder
        {
        static ModelLightweightClass m_class;
        const string CLASS_ProfileCurve2ThroughPointsRule = "ProfileCurve2ThroughPointsRule";

        public static ModelLightweightClass Class
            {
            get 
                {
                // Reading the parent here also builds ECProfileCurveBaseRuleBinder.Class if it
                // does not exist yet.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<ProfileCurve2ThroughPointsRule>
                                                    (
                                                    CLASS_ProfileCurve2ThroughPointsRule, 
                                                    ECProfileCurveBaseRuleBinder.Class
                                                    );
                    }
                return m_class;
                }
            }
        }
    }
