/*
 * Holds a survey feature's code and zone, plus independent linear and point flags that are both
 * false until set.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class SurveyFeatureData
    {
        public virtual string FeatureCode { get; set; }
        public virtual string FeatureZone { get; set; }
        public virtual bool IsLinear { get; set; }
        public virtual bool IsPoint { get; set; }
    }
}
