/*
 * Abstract rule that owns one DirectionParameter target under a single tag, references geometric
 * entities through its base class, and leaves the value calculation to ConstructTarget in
 * subclasses.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class DirectionParameterRule : Bentley.RalmeNo.GeometryModel.GeometricEntityReferencingRule
        {
        private enum TargetTag : int
            {
            TargetParameter = 0
            }
        public abstract DirectionParameter ConstructTarget();
        internal DirectionParameterRule() { }
        public DirectionParameterRule(DirectionParameter targetDirectionParameter)
            {
            AddMandatoryTargetEntity ((uint) TargetTag.TargetParameter, targetDirectionParameter);
            }
        public DirectionParameter TargetDirectionParameter { get { return GetTargetEntity<DirectionParameter> ((int) TargetTag.TargetParameter); } }

        /// <summary>
        /// Swaps the current target for a new parameter holding the given value in one
        /// ReplaceTargetEntity call, rather than removing and re-adding it.
        /// </summary>
        public void SetTargetDirectionParameter (double distance)
            {
            ReplaceTargetEntity ((uint) TargetTag.TargetParameter, TargetDirectionParameter, new DirectionParameter(distance));
            }

        /// <summary>
        /// Changes the existing target's value in place and persists it via the object tracker.
        /// </summary>
        protected void SetDirectionParameter (Bentley.RalmeNo.Objects.IObjectTracker objectSpace, double direction)
            {
            TargetDirectionParameter.Direction = direction;
            objectSpace.PersistChanges (TargetDirectionParameter);
            }

        /// <summary>
        /// Logs an entry flagged true when no target parameter is stored.
        /// </summary>
        protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
            {
            if (TargetDirectionParameter == null)
                {
                report.AddLog (true, this, " : Missing TargetDirectionParameter.");
                }
            }
        } // DirectionParameterRule
    }
