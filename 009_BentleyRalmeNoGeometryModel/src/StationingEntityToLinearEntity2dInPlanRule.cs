/*
 * Ties a stationing entity to a start position on a plan linear entity. The rule stores a start
 * distance, a start station and the reference linear entity, and places a constrained point at
 * that distance along the entity. During evaluation it touches and persists that point's base
 * element. Its reported target changes add the held stationing entity as modified. The stationing
 * entity itself is not stored as a rule entry; it lives in an object holder that other code can
 * replace through StationingEntityHolder.
 */
using System.Collections.Generic;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// this rule will establish  a StationingEntity based on its position on a target LinearEntity2d
    /// </summary>
    public class StationingEntityToLinearEntity2dInPlanRule : BaseConstrainedPointOwnerRule
    {
        /// <summary>
        /// A fresh holder starts with no object, so TargetStationning is null until a holder with a
        /// StationingEntity is supplied.
        /// </summary>
        private IObjectHolder m_stationingEntityHolder = new ObjectHolder();

        /// <summary>
        /// A reference entity tag
        /// </summary>
        private enum ReferenceTag
        {
            /// <summary>
            /// These values are used as entry keys. They must stay in this order for rules created
            /// earlier to find the same entries.
            /// </summary>
            ReferenceStartDistanceEntry,
            ReferenceStartStationEntry,
            ReferenceLinearEntry,
        };

        /// <summary>
        /// A reference entity tag
        /// </summary>
        private enum TargetTag
        {
            /// <summary>
            /// A constricted point entity
            /// </summary>
            ConstrainedPoint = 1,
        };
        
        /// <summary>
        /// Default Constructor
        /// </summary>
        protected StationingEntityToLinearEntity2dInPlanRule()
        {

        }

        /// <summary>
        /// Creates a new rule
        /// </summary>
        /// <returns></returns>
        internal static StationingEntityToLinearEntity2dInPlanRule Create()
        {
            return new StationingEntityToLinearEntity2dInPlanRule();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="startStation"></param>
        /// <param name="referenceLinearEntity"></param>
        public StationingEntityToLinearEntity2dInPlanRule(DistanceAlongEntry startDistance, StationEntry startStation, LinearEntity2dInPlan referenceLinearEntity)
        {
            AddEntry((uint)ReferenceTag.ReferenceStartDistanceEntry, startDistance);
            AddEntry((uint)ReferenceTag.ReferenceStartStationEntry, startStation);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceLinearEntry, referenceLinearEntity);

            // The constrained point is created only when the reference lives in a PlanSpace.
            // Otherwise StartDistancePoint stays null, and Evaluate then does nothing but accept.
            PlanSpace space = referenceLinearEntity.GeometricSpace as PlanSpace;
            if (space != null)
            {
                // The point sits on the base geometry at the entry's distance with zero offset.
                // For example, a start distance of 25 gives the point 25 units along the reference
                // with no lateral shift.
                var targetPoint2d = referenceLinearEntity.BaseGeometry.GetPointAtDistanceOffset(startDistance.Value, 0).Coordinates;
                space.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint, this, referenceLinearEntity, targetPoint2d, false,  startDistance.Parameter);
            }
        }
        
        /// <summary>
        /// Accessor
        /// </summary>
        public DistanceAlongEntry StartDistanceEntry
        {
            get { return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceStartDistanceEntry); }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public StationEntry StartStationEntry
        {
            get { return (StationEntry)GetEntry((uint)ReferenceTag.ReferenceStartStationEntry); }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public LinearEntity2dInPlan ReferenceLinearEntity2dInPlan
        {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceLinearEntry); }
        }

        private ConstrainedPointEntity2d StartDistancePoint
        {
            get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint); }
        }

        /// <summary>
        /// Accessor/Mutator of the atart distance
        /// </summary>
        public double StartDistance
        {
            get
            {
                if (StartDistanceEntry != null)
                {
                    return StartDistanceEntry.Value;
                }
                else
                {
                    // A missing entry reads as distance 0 rather than failing.
                    return 0;
                }
            }
            set 
            {
                DistanceAlongEntry entry = (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceStartDistanceEntry);
                // If the entry is missing, the assignment is silently dropped. The setter changes
                // only the entry value; it does not move the constrained point here.
                if (null != entry)
                {
                    entry.Value = value;
                }
            }
        }

        private StationingEntity TargetStationning 
        {
            get 
            { 
                // The cast uses as, so a holder with no object or with another type yields null.
                return m_stationingEntityHolder.ObjectReference as StationingEntity; 
            }
        }

        /// <summary>
        /// <see cref="Bentley.RalmeNo.Model.RuleEvaluationProcedures.Evaluate"/>
        /// </summary>
        /// <param name="changeEvents"></param>
        /// <param name="info"></param>
        /// <returns></returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            if (StartDistancePoint != null)
            {
                // Touching and persisting the constrained point's base linear entity records it as
                // changed in the object space. The evaluation result is Accepted whether or not a
                // point or base element exists.
                LinearEntity2d TargetLinear = this.StartDistancePoint.BaseElement;
                if (TargetLinear!= null)
                {
                    TargetLinear.Touch();
                    objectSpace.PersistChanges(TargetLinear);
                }
            }
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        protected override bool IsEntryActive(Entry entry)
        {
            // Every entry is reported as inactive to the rule machinery, whichever entry is asked
            // about.
            return false;
        }

        /// <summary>
        /// Gets the base implementation for get target changes
        /// </summary>
        /// <returns></returns>
        private IEnumerable<Objects.RuleImpactOnTarget> BaseGetTargetChangesInternal()
        {
          // This wrapper lets the iterator below forward the base class's target impacts through a
          // plain private method call.
          return base.GetTargetChangesInternal();
        }

        /// <summary>
        /// <see cref="Bentley.RalmeNo.Model.Rule.GetTargetChangesInternal"/>
        /// </summary>
        /// <returns>IEnumerable of TargetUpdateMappings</returns>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            foreach (var impactOnTarget in BaseGetTargetChangesInternal())
            {
                yield return impactOnTarget;
            }

            // The base impacts are yielded first. The held stationing entity is always appended as
            // Modified after them, even when it is null.
            yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modified, TargetStationning);
        }

        /// <summary>
        /// Check complete state integrity of the rule.
        /// </summary>
        /// <param name="report">The report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Each missing piece is logged separately, so one report can list all three problems.
            if (StartDistanceEntry == null)
            {
                report.AddLog(true, this, " : Missing StartDistanceEntry.");
            }

            if (StartStationEntry == null)
            {
                report.AddLog(true, this, " : Missing StartStationEntry .");
            }

            if (ReferenceLinearEntity2dInPlan == null)
            {
                report.AddLog(true, this, " : Missing ReferenceLinearEntity2dInPlan.");
            }
        }

        /// <summary>
        /// The StationingEntityHolder property
        /// </summary>
        internal IObjectHolder StationingEntityHolder
        {
            get
            {
               return m_stationingEntityHolder;
            }
            // Replacing the holder changes which stationing entity later target-change
            // enumerations report.
            set 
            {
                m_stationingEntityHolder = value;
            }
        }
    }
}
