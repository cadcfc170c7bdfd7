/*
 * Links a plan point to a plan linear entity: the linear entity is the mandatory reference and the
 * point is the mandatory target. Evaluating the rule computes no geometry itself. It touches the
 * point and, when present, its active 3D point, and persists each one. SetLinearEntity lets the
 * reference be attached, dropped or swapped after construction.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;

namespace Bentley.RalmeNo.GeometryModel
    {
    internal class Pnt2dRelativeRotationRule : EnhancedRule
        {
        // Tags for instignated relationships
        private enum ReferenceTag : uint
            {
            ReferencedLinearElement = 0
            }
        private enum TargetTag : uint
            {
            TargetPoint = 0
            }

        // Constructors
        protected Pnt2dRelativeRotationRule()
            { }

        /// <summary>
        /// linearEntity2dInPlan must be non-null, because the base constructor reaches the civil
        /// model through its geometric space and geometric model.
        /// </summary>
        internal Pnt2dRelativeRotationRule(LinearEntity2dInPlan linearEntity2dInPlan, PointEntity2dInPlan point)
            : base(linearEntity2dInPlan.GeometricSpace.GeometricModel.CivilModel)
            {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, linearEntity2dInPlan);
            AddMandatoryTargetEntity((uint)TargetTag.TargetPoint, point);
            }

        /// <summary>
        /// Provides a new instance of a Pnt2dRelativeRotationRule
        /// </summary>
        /// <returns></returns>
        internal static Pnt2dRelativeRotationRule Create()
            {
            // The instance has no reference or target, since the protected constructor adds none.
            return new Pnt2dRelativeRotationRule();
            }

        // Public
        internal LinearEntity2dInPlan LinearEntity
            {
            get
                {
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferencedLinearElement);
                }
            }

        internal PointEntity2dInPlan PointEntity
            {
            get
                {
                return GetTargetEntity<PointEntity2dInPlan>((uint)TargetTag.TargetPoint);
                }
            }

        /// <summary>
        /// Picks add, remove or replace by comparing the argument with the current reference, and
        /// returns early when they are the same. Example: current null with argument A adds A;
        /// current A with null removes A; current A with B replaces A with B.
        /// </summary>
        internal void SetLinearEntity(LinearEntity2dInPlan linearEntity2dInPlan)
            {
            LinearEntity2dInPlan oldEntity = LinearEntity;
            if (oldEntity == linearEntity2dInPlan) return;
            if (oldEntity == null)
                {
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, linearEntity2dInPlan);
                }
            else if (linearEntity2dInPlan == null)
                {
                RemoveReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, oldEntity);
                }
            else
                {
                ReplaceReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, oldEntity, linearEntity2dInPlan);
                }
            }

        // Protected
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Returns Failure without persisting anything when the target point is missing.
            if (PointEntity == null) return new RuleEvaluationReport(RuleProcessingStatus.Failure);
            PointEntity.Touch();
            objectSpace.PersistChanges(PointEntity);

            // The 3D point is optional; when it is absent, only the 2D point is touched and
            // persisted.
            if (PointEntity.ActivePointEntity3d != null)
                {
                PointEntity.ActivePointEntity3d.Touch();
                objectSpace.PersistChanges(PointEntity.ActivePointEntity3d);
                }

            return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Only a missing target point is logged; a missing linear entity is not checked here.
            if (PointEntity == null)
                {
                report.AddLog(true, this, " : Missing PointEntity2dInPlan");
                }
            }

        private IEnumerable<RuleImpactOnTarget> GetImpactOnTargets()
            {
            yield return new RuleImpactOnTarget(ChangeSetElementState.Modified, PointEntity, true, false);
            }
        }
    }
