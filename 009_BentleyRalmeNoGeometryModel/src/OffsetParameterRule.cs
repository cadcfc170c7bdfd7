using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    ///<summary>
    ///<para>Base Abstract Class for Rules that drives a Distance Offset Parameter </para>
    ///</summary>
    public abstract class OffsetParameterRule : DistanceParameterRule
    {
        ///<summary>
        ///<para>Internal Constructor for Rules that drives a Distance Offset Parameter</para>
        ///</summary>
        internal OffsetParameterRule()
        {}

        ///<summary>
        ///<para>Public Constructor for Rules that drives a Distance Offset Parameter  </para>
        ///</summary>
        ///<param name="targetOffsetParameter">The Offset Parameter position to drive by the Rule</param>
        ///<param name="civilModel">The parent model containing the OffsetParameterRule</param>
        public OffsetParameterRule(OffsetParameter targetOffsetParameter, CivilModel civilModel) : base(targetOffsetParameter, civilModel)
        {}

        ///<summary>
        ///<para>Sets the target DistanceOffsetParameter of the rule and drives the distance by the specified distance</para>
        ///<para>If the rule's TargetDistanceParameter does not already exist it is created with the ParameterValue set by distance.</para>
        ///</summary>
        ///<param name="distance">The distance to drive the TargetOffsetParameter by the rule </param>
        public override void SetTargetDistanceParameter(double distance)
        {
            // The offset always lives in target slot 0, the same slot TargetOffsetParameter reads;
            // the first call creates it there with the given distance.
            if (null == TargetDistanceParameter)
            {
                AddMandatoryTargetEntity(0, new OffsetParameter(distance));
            }
            else
            {
                // Later calls reuse the entity already in slot 0 and change only its Distance, so
                // repeated calls keep a single target.
                TargetDistanceParameter.Distance = distance;
            }
        }

        ///<summary>
        /// Gets the OffsetParameter that is driven by this rule
        ///</summary>
        public OffsetParameter TargetOffsetParameter
        {
            // The index must stay 0 to match SetTargetDistanceParameter; a null result here is
            // what CheckIntegrity reports as missing.
            get { return GetTargetEntity<OffsetParameter>(0); }
        }

        ///<summary>
        ///<para> Checks Integrity of the model and reports exceptions to the ModelIntegrityReport </para>
        ///</summary>
        ///<param name="report">The report to add messages to </param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Base checks log first, so their messages come before the missing-offset message.
            base.CheckIntegrity(report);
            if (null == TargetOffsetParameter)
            {
                report.AddLog(true, this, " : Missing TargetOffsetParameter.");
            }
            if (null == report)
                throw new System.Exception("The method or operation is not implemented.");
        }
    }    
}
