/*
 * Keeps a signed distance parameter equal to the distance between two 2D point entities. The
 * abstract base owns the single mandatory target parameter and two ways of writing to it.
 * ConstructTarget creates or swaps in a fresh parameter object, while Evaluate changes the
 * existing one in place and persists it through the object tracker. CheckIntegrity logs each
 * missing target or reference entity to the model integrity report.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.EC.Persistence;
    using Bentley.EC.Persistence.Query;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.Units;
    using Bentley.ECObjects.XML;
    using Bentley.GeometryNET;
    using System.Collections.Generic;

	public abstract class DistanceParameterRule : GeometricEntityReferencingRule
	{
        /// <summary>
        /// The add, get and replace calls all use key 0, so they always address the same target
        /// slot.
        /// </summary>
        protected enum TargetTag
        {
            TargetParameter = 0
        }

	    public abstract SignedDistanceParameter ConstructTarget();

	    internal DistanceParameterRule()
        {
        }
        public DistanceParameterRule(SignedDistanceParameter targetDistanceParameter, CivilModel civilModel)
            : base(civilModel)
        {
            this.AddMandatoryTargetEntity((uint)TargetTag.TargetParameter, targetDistanceParameter);
        }

        public SignedDistanceParameter TargetDistanceParameter
        {
            get { return this.GetTargetEntity<SignedDistanceParameter>((uint)TargetTag.TargetParameter); }
        }

        /// <summary>
        /// The first call adds the mandatory target. Later calls replace it with a new parameter
        /// object instead of changing the current one, so holders of the old object no longer see
        /// updates.
        /// </summary>
        public virtual void SetTargetDistanceParameter(double distance)
        {
            if (this.TargetDistanceParameter == null)
            {
                this.AddMandatoryTargetEntity((uint)TargetTag.TargetParameter, new SignedDistanceParameter(distance));
            }
            else
            {
                this.ReplaceTargetEntity((uint)TargetTag.TargetParameter, this.TargetDistanceParameter, new SignedDistanceParameter(distance));
            }
        }

        /// <summary>
        /// Writes the value into the current target and persists that same object. Unlike
        /// SetTargetDistanceParameter, it never creates a target: it returns false and changes
        /// nothing when none is set.
        /// </summary>
        protected bool SetDistanceParameter(IObjectTracker objectSpace, double distance)
        {
            if (this.TargetDistanceParameter == null)
            {
                return false;
            }

            this.TargetDistanceParameter.Distance = distance;
            objectSpace.PersistChanges(this.TargetDistanceParameter);
            return true;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (this.TargetDistanceParameter == null)
            {
                report.AddLog(true, this, " : Missing TargetDistanceParameter.");
            }
        }
    }

	public class DistanceParameterToPointEntity2dRule : DistanceParameterRule
	{
        /// <summary>
        /// These keys number reference slots, kept apart from the target slot that also uses 0.
        /// </summary>
        private enum ReferenceTag
        {
            StartReferencedPointEntity2d = 0, 
            EndReferencedPointEntity2d = 1
        }

        protected DistanceParameterToPointEntity2dRule()
        {
        }
        internal static DistanceParameterToPointEntity2dRule Create()
        {
            return new DistanceParameterToPointEntity2dRule();
        }

        public DistanceParameterToPointEntity2dRule(PointEntity2d startReferencePnt2d, PointEntity2d endReferencePnt2d
			)
        {
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.StartReferencedPointEntity2d, startReferencePnt2d);
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.EndReferencedPointEntity2d, endReferencePnt2d);
		}
		
        /// <summary>
        /// Builds the target from the current point positions, creating it if absent or replacing
        /// it otherwise.
        /// </summary>
        public override SignedDistanceParameter ConstructTarget()
        {
            this.SetTargetDistanceParameter(this.ComputeDistance());
            return this.TargetDistanceParameter;
        }

        public PointEntity2d StartReferencePoint
        {
            get { return this.GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.StartReferencedPointEntity2d); }
        }

        public PointEntity2d EndReferencePoint
        {
            get { return this.GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.EndReferencedPointEntity2d); }
        }

        /// <summary>
        /// Both reference points must be set. For example, start (0,0,0) and end (3,4,0) give 5.
        /// </summary>
        private double ComputeDistance()
        {
            DPoint3d startPnt = this.StartReferencePoint.Coordinates;
            DPoint3d endPnt = this.EndReferencePoint.Coordinates;
            return startPnt.Distance(endPnt);
        }

        /// <summary>
        /// The base check runs first, so one report can list a missing target alongside missing
        /// points.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (this.StartReferencePoint == null)
            {
                report.AddLog(true, this, " : Missing StartReferencePoint.");
            }
            if (this.EndReferencePoint == null)
            {
                report.AddLog(true, this, " : Missing EndReferencePoint.");
            }
        }

        /// <summary>
        /// Runs on every evaluation, so the target follows point moves while keeping the same
        /// parameter object.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            this.SetDistanceParameter(objectSpace, ComputeDistance());
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
        }
	}
}
