/*
 * Describes the concrete lightweight EC class "ProfileCurve2ThroughPointsVPIRule", derived from
 * ECProfileCurve2ThroughPointsRuleBinder.Class. It uses ProfileCurve2ThroughPointsVPIRule.Create
 * as its instance factory and has no properties of its own. The Class getter builds it on first
 * read and returns the cached object afterwards.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfileCurve2ThroughPointsVPIRuleBinder
        {
        static ModelLightweightClass m_class;
        const string CLASS_ProfileCurve2ThroughPointsVPIRule = "ProfileCurve2ThroughPointsVPIRule";

        public static ModelLightweightClass Class
            {
            get 
                {
                // Reading the parent class here builds it, and its own parents, on first use.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<ProfileCurve2ThroughPointsVPIRule>
                                                    (
                                                    CLASS_ProfileCurve2ThroughPointsVPIRule,
                                                    ECProfileCurve2ThroughPointsRuleBinder.Class,
                                                    ProfileCurve2ThroughPointsVPIRule.Create
                                                    );
                    }
                return m_class;
                }
            }
        }
    }
