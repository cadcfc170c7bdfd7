/*
 * Abstract rule whose single mandatory target is an AngleParameter kept under one tag; subclasses
 * build the value with ConstructTarget and write it back through SetAngleParameter.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class AngleParameterRule : Bentley.RalmeNo.Model.EnhancedRule
        {
        private enum TargetTag : int
            {
            TargetParameter = 0
            }
        public abstract AngleParameter ConstructTarget();
        internal AngleParameterRule() { }
        public AngleParameterRule(AngleParameter targetAngleParameter)
            {
            AddMandatoryTargetEntity ((uint) TargetTag.TargetParameter, targetAngleParameter);
            }
        public AngleParameter TargetAngleParameter { get { return GetTargetEntity<AngleParameter> ((int) TargetTag.TargetParameter); } }

        /// <summary>
        /// Drops whatever target is stored under the tag before adding a fresh parameter, so the
        /// rule keeps one target instead of two.
        /// </summary>
        public void SetTargetAngleParameter (double distance)
            {
            RemoveTargetEntities ((uint) TargetTag.TargetParameter);
            AddMandatoryTargetEntity ((uint) TargetTag.TargetParameter, new AngleParameter(distance));
            }

        /// <summary>
        /// Mutates the existing target in place and then persists it through the tracker; a target
        /// must already be present.
        /// </summary>
        protected void SetAngleParameter (Bentley.RalmeNo.Objects.IObjectTracker objectSpace, double angle)
            {
            TargetAngleParameter.Angle = angle;
            objectSpace.PersistChanges (TargetAngleParameter);
            }

        protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
            {
            if (TargetAngleParameter == null)
                {
                report.AddLog (true, this, " : Missing TargetAngleParameter.");
                }
            }
        } // AngleParameterRule
    }
