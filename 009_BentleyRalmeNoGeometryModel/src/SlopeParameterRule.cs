/*
 * Abstract rule owning a single mandatory SlopeParameter target under one tag; subclasses compute
 * the value in ConstructTarget and write it back with SetSlopeParameter.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class SlopeParameterRule : GeometricEntityReferencingRule
        {
        private enum TargetTag : int
            {
            TargetParameter = 0
            }
        public abstract SlopeParameter ConstructTarget();
        internal SlopeParameterRule() { }
        public SlopeParameterRule(SlopeParameter targetSlopeParameter)
            {
            AddMandatoryTargetEntity ((uint) TargetTag.TargetParameter, targetSlopeParameter);
            }
        public SlopeParameter TargetSlopeParameter { get { return GetTargetEntity<SlopeParameter> ((int) TargetTag.TargetParameter); } }

        /// <summary>
        /// Changes the stored target in place and then persists it through the tracker, so a target
        /// must already exist.
        /// </summary>
        protected void SetSlopeParameter(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, double slope)
        {
            TargetSlopeParameter.Slope = slope;
            objectSpace.PersistChanges(TargetSlopeParameter);
        }

        /// <summary>
        /// Logs an entry flagged true when no target is stored.
        /// </summary>
        protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
            {
            if (TargetSlopeParameter == null)
                {
                report.AddLog (true, this, " : Missing TargetSlopeParameter.");
                }
            }
        } // SlopeParameterRule
    }
