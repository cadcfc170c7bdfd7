using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel 
{
    ///<summary>
    ///<para>Base Abstract Class for Rules that drives a DistanceAlongParameter </para>
    ///</summary>
    public abstract class DistanceAlongParameterRule : DistanceParameterRule
    { 
        ///<summary>
        ///<para>Internal Constructor for Rules that drives a DistanceAlongParameter  </para>
        ///</summary>
        internal DistanceAlongParameterRule()
        {}

        ///<summary>
        ///<para>Public Constructor for Rules that drives a DistanceAlongParameter </para>
        ///</summary>
        ///<param name="targetDistanceAlongParameter">The Distance Along Parameter position to drive by the Rule</param>
        ///<param name="civilModel">The parent model containing the DistanceAlongParameterRule</param>
        public DistanceAlongParameterRule(DistanceAlongParameter targetDistanceAlongParameter, CivilModel civilModel) : base(targetDistanceAlongParameter, civilModel)
        {}

        ///<summary>
        ///<para>Sets the target DistanceAlongParameter of the rule and drives the measure by the specified distance</para>
        ///<para>If the rule's TargetDistanceParameter does not already exist it is created with the ParameterValue set by distance.</para>
        ///</summary>
        ///<param name="distance">The distance to drive the TargetDistanceAlongParameter by the rule </param>
        public override void SetTargetDistanceParameter(double distance)
        {
            // The target always lives in target slot 0, the same slot TargetDistanceAlongParameter
            // reads; the first call creates it there with the given distance.
            if (null == TargetDistanceParameter)
            {
                AddMandatoryTargetEntity(0, new DistanceAlongParameter(distance));
            }
            else
            {
                // Later calls reuse the entity already in slot 0 and change only its Distance, so
                // repeated calls keep a single target.
                TargetDistanceParameter.Distance = distance;
            }
        }

        ///<summary>
        /// Gets the DistanceAlongParameter that is driven by this rule
        ///</summary>
        public DistanceAlongParameter TargetDistanceAlongParameter
        {
            // The index must stay 0 to match SetTargetDistanceParameter; a null result here is
            // what CheckIntegrity reports as missing.
            get { return GetTargetEntity<DistanceAlongParameter>(0); }
        }

        ///<summary>
        ///<para> Checks Integrity of the model and reports exceptions to the ModelIntegrityReport </para>
        ///</summary>
        ///<param name="report">The report to add messages to </param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Base checks log first, so their messages come before the missing-target message.
            base.CheckIntegrity(report);
            if (null == TargetDistanceAlongParameter)
            {
                report.AddLog(true, this, " : Missing TargetDistanceParameter.");
            }
        }
    }
}
