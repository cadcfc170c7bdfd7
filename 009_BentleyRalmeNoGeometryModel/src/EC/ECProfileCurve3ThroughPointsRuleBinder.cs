/*
 * Describes the concrete lightweight EC class "ProfileCurve3ThroughPointsRule", created through
 * ProfileCurve3ThroughPointsRule.Create. Its parent is the two-point class from
 * ECProfileCurve2ThroughPointsRuleBinder.Class, not the curve base class directly. It adds no
 * properties. Class builds it on first read and caches it.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileCurve3ThroughPointsRuleBinder
        {
        static ModelLightweightClass m_class;
        const string CLASS_ProfileCurve3ThroughPointsRule = "ProfileCurve3ThroughPointsRule";

        public static ModelLightweightClass Class
            {
            get 
                {
                // The first read builds and caches the class; later reads return the same object.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<ProfileCurve3ThroughPointsRule>
                                                    (
                                                    CLASS_ProfileCurve3ThroughPointsRule, 
                                                    ECProfileCurve2ThroughPointsRuleBinder.Class,
                                                    ProfileCurve3ThroughPointsRule.Create
                                                    );
                    }
                return m_class;
                }
            }
        }
    }
