/*
 * Describes the concrete lightweight EC class "ProfileCurveHighLowPointRule", derived from
 * ECProfileCurveBaseRuleBinder.Class and created through ProfileCurveHighLowPointRule.Create. It
 * inherits its only option property, CurveGeometry, from that parent and adds none. Class builds
 * it once and caches it.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileCurveHighLowPointRuleBinder
        {
        static ModelLightweightClass m_class;
        const string CLASS_ProfileCurveHighLowPointRule = "ProfileCurveHighLowPointRule";

        public static ModelLightweightClass Class
            {
            get 
                {
                // The first read also builds the curve base class and its geometric parent if they
                // do not exist yet.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<ProfileCurveHighLowPointRule>
                                                    (
                                                    CLASS_ProfileCurveHighLowPointRule, 
                                                    ECProfileCurveBaseRuleBinder.Class,
                                                    ProfileCurveHighLowPointRule.Create
                                                    );
                    }
                return m_class;
                }
            }
        }
    }
