/*
 * Two rules keep 3D points at a fixed elevation above plan points: one drives the 3D point group
 * of an ordered list of plan points, the other drives the single 3D point of one plan point. Each
 * rule stores an elevation and an object holder that references its plan entity, and both getters
 * reach the 3D target through that plan entity. The static builders create the initial 3D target
 * and mark it as the representation of the plan entity. The rule engine then filters changes
 * through HasImpact and calls Evaluate. Evaluate deletes the rule once the active 3D target is
 * gone and otherwise reapplies the elevation.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;
using Bentley.ECObjects;
using Bentley.GeometryNET;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {

    /// <internal />
    internal class Active3dsByPlanElevationRule : IModelRule
        {
        protected Active3dsByPlanElevationRule() : base() { }
        /// <summary>
        /// Returns a rule whose elevation is 0 and whose holder is empty. ParentPointOrderedList
        /// must be set before Evaluate, GetImpactOnTargets or GetInterests run, because they
        /// dereference PlanEntity without a null check.
        /// </summary>
        internal static Active3dsByPlanElevationRule Create()
            {
            return new Active3dsByPlanElevationRule();
            }

        internal Active3dsByPlanElevationRule(double elevation)
            {
            m_elevation = elevation;
            }

        /// <summary>
        /// Returns whatever active 3D point the plan point holds once its active elevation has been
        /// set.
        /// </summary>
        private static PointEntity3d Create3dFor2d(PointEntity2dInPlan point, double elevation)
            {
            point.SetActiveElevation(elevation);
            return point.ActivePointEntity3d;
            }

        private void Create3dFor2d(PointEntity2dInPlan point)
            {
            Create3dFor2d(point, m_elevation);
            }

        /// <summary>
        /// Builds one 3D point per plan point, in the list's order and at the rule's elevation. It
        /// then wraps the points in a single group from the 3D space's factory and installs that
        /// group as the list's active group and as its representation.
        /// </summary>
        internal static void ConstructPointEntity3ds(PointOrderedList poList, Active3dsByPlanElevationRule rule)
            {
            IPointGroupFactory factory = poList.GeometricSpace.GeometricModel.ThreeDSpace.GetPointGroupFactory();
            IList<PointEntity3d> active3dList = new List<PointEntity3d>();

            foreach (PointEntity2dInPlan point in poList.PointEntities)
                {
                active3dList.Add(Create3dFor2d(point, rule.m_elevation));
                }

            PointGroup targetPointGroup = factory.CreatePointGroup(active3dList);
            targetPointGroup.SetRepresentionOf(poList);
            poList.Active3dPointGroup = targetPointGroup;
            }

        internal void SetActiveElevation(double elevation)
            {
            m_elevation = elevation;
            }

        /// <summary>
        /// This is null while the holder is empty or when it references something other than a
        /// PointOrderedList.
        /// </summary>
        internal PointOrderedList PlanEntity
            {
            get { return m_pointListHolder.ObjectReference as PointOrderedList; }
            }

        internal double ActiveElevation
            {
            get { return m_elevation; }
            }

        /// <summary>
        /// No separate reference to the group is stored, so this always reflects the list's current
        /// active group.
        /// </summary>
        internal PointGroup TargetPointGroup
            {
            get { return PlanEntity.Active3dPointGroup; }
            }

        public string InstanceId
            {
            get { return m_instanceId; }
            }

        internal void SetInstanceId(string instanceId)
            {
            m_instanceId = instanceId;
            }

        ISynchronizableRule IRule.AsSynchronizable => null;

        /// <summary>
        /// Once the list has lost its active point group, the rule has nothing to drive, so it
        /// marks itself for deletion and persists that. The report returned is always the default
        /// value.
        /// </summary>
        RuleEvaluationReport IModelRule.Evaluate(
            IObjectTracker objectTracker,
            IEnumerable<ObjectChangeInfo> changeEvents,
            DependencyCycleInfo transactionInfo)
            {
            if (PlanEntity.Active3dPointGroup == null)
                {
                objectTracker.MarkForDeletion(this);
                objectTracker.PersistChanges(this);
                }
            else
                {
                EvaluateTarget(objectTracker);
                }

            return default(RuleEvaluationReport);
            }

        EvaluationMode IRule.EvaluationMode => EvaluationMode.ImmediateEvaluate;

        /// <summary>
        /// Yields the list's active point group, tagged Deleted, as the only target, and yields
        /// nothing when the list has none.
        /// </summary>
        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
            {
            if (PlanEntity.Active3dPointGroup != null)
                yield return new RuleImpactOnTarget(ChangeSetElementState.Deleted, PlanEntity.Active3dPointGroup, false, false);
            }

        /// <summary>
        /// Accepts four kinds of change: a relationship change on this rule type, application-data
        /// or embedded changes on a PointOrderedList, the deletion of the target of the list's
        /// active point group relationship, and application-data changes on this rule type. For
        /// example, a relationship change on a PointOrderedList under any other relationship class
        /// name returns false.
        /// </summary>
        bool IRule.HasImpact(ObjectChangeInfo changeInfo)
            {
            if (changeInfo.IsOnRelationship && (changeInfo.ObjectType == typeof(Active3dsByPlanElevationRule)))
                return true;

            else if (changeInfo.ObjectType == typeof(PointOrderedList))
                {
                if (changeInfo.IsOnApplicationData || changeInfo.IsOnEmbedded)
                    return true;

                // Reacting to the deletion of the active group lets Evaluate see null and remove
                // the rule.
                if (changeInfo.IsOnRelationship &&
                    (changeInfo.RelationshipChangeInfo.RelationClass.Name == "PointOrderedList__PointGroup_Active") &&
                    changeInfo.RelationshipChangeInfo.TargetIsDeleted)
                    return true;
                }

            else if (changeInfo.IsOnApplicationData && changeInfo.ObjectType == typeof(Active3dsByPlanElevationRule))
                return true;

            return false;
            }

        bool IRule.IsInterestedByPresentationChanges => false;

        bool IRule.IsInterestedByChangeForPresentation => false;

        RuleState IRule.RuleState { get { return default(RuleState); } set { } }

        bool IRule.EvaluateOnNew => false;

        bool IRule.EvaluateWhenReadOnly => false;

        /// <summary>
        /// The plan list is the rule's only interest, which matches CanHaveManyInterests being
        /// false.
        /// </summary>
        IEnumerable<RuleInterestReference> IRule.GetInterests()
            {
            yield return new RuleInterestReference(PlanEntity);
            }

        bool IRule.CanHaveManyInterests => false;

        /// <summary>
        /// Persists the active group at most once, and only when at least one point was rebuilt.
        /// </summary>
        private void EvaluateTarget(IObjectTracker objectTracker)
            {
            bool persist = false;
            foreach (PointEntity2dInPlan point in PlanEntity.PointEntities)
                {
                // Because && binds tighter than ||, this reads as "no 3D point, or (no elevation
                // constraint rule and a different elevation)". For example, with the rule at 10, a
                // point whose 3D point sits at 5 is rebuilt when the list has no
                // ElevationConstraintRule and is left alone when it has one.
                if (point.ActivePointEntity3d == null
                    || PlanEntity.ElevationConstraintRule == null && point.Elevation != m_elevation)
                    {
                    Create3dFor2d(point);
                    persist = true;
                    }
                }
            if (persist)
                {
                objectTracker.PersistChanges(PlanEntity.Active3dPointGroup);
                }
            }

        internal IObjectHolder ParentPointOrderedList
            {
            get { return m_pointListHolder; }
            set { m_pointListHolder = value; }
            }

        [DoNotCopy]
        private string m_instanceId;

        private double m_elevation;
        /// <summary>
        /// The holder is created up front, so ParentPointOrderedList never returns null unless the
        /// setter replaces it with null.
        /// </summary>
        private IObjectHolder m_pointListHolder = new ObjectHolder();
        }

    /// <internal />
    internal class Active3dByPlanElevationRule : IModelRule
        {
        protected Active3dByPlanElevationRule() : base() { }
        /// <summary>
        /// As with the list rule, the holder starts empty and must be filled through
        /// ParentPointEntity2dInPlanHolder before the rule is evaluated.
        /// </summary>
        internal static Active3dByPlanElevationRule Create()
            {
            return new Active3dByPlanElevationRule();
            }

        internal Active3dByPlanElevationRule(double elevation)
            {
            m_elevation = elevation;
            }

        internal void SetActiveElevation(double elevation)
            {
            m_elevation = elevation;
            }

        internal PointEntity2dInPlan PlanEntity
            {
            get { return m_pointEntity2dInPlanHolder.ObjectReference as PointEntity2dInPlan; }
            }

        internal double ActiveElevation
            {
            get { return m_elevation; }
            }

        internal PointEntity3d TargetPointEntity3d
            {
            get { return PlanEntity.ActivePointEntity3d; }
            }

        public string InstanceId
            {
            get { return m_instanceId; }
            }

        internal void SetInstanceId(string instanceId)
            {
            m_instanceId = instanceId;
            }

        ISynchronizableRule IRule.AsSynchronizable { get { return null; } }

        #region IModelRule Members

        /// <summary>
        /// The same lifecycle as the list rule: the rule deletes itself when the plan point no
        /// longer has an active 3D point, and otherwise rewrites that point's coordinates.
        /// </summary>
        RuleEvaluationReport IModelRule.Evaluate(
            IObjectTracker objectSpace,
            IEnumerable<ObjectChangeInfo> changeEvents,
            DependencyCycleInfo transactionInfo)
            {
            if (PlanEntity.ActivePointEntity3d == null)
                {
                objectSpace.MarkForDeletion(this);
                objectSpace.PersistChanges(this);
                }
            else
                {
                EvaluateTarget(objectSpace);
                }

            return default(RuleEvaluationReport);
            }

        EvaluationMode IRule.EvaluationMode => EvaluationMode.ImmediateEvaluate;

        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
            {
            if (PlanEntity.ActivePointEntity3d != null)
                yield return new RuleImpactOnTarget(ChangeSetElementState.Deleted, PlanEntity.ActivePointEntity3d, false, false);
            }

        /// <summary>
        /// An embedded change counts only when its type is a strict subclass of PointEntity2d other
        /// than PointEntity3d. A change to the embedded 3D point, which Evaluate writes, therefore
        /// does not trigger this rule on its own.
        /// </summary>
        bool IRule.HasImpact(ObjectChangeInfo changeInfo)
            {
            if (changeInfo.IsOnRelationship && (changeInfo.ObjectType == typeof(Active3dByPlanElevationRule)))
                return true;
            else if (changeInfo.ObjectType == typeof(PointEntity2dInPlan))
                {
                if (changeInfo.IsOnApplicationData ||
                    changeInfo.IsOnEmbedded &&
                    changeInfo.EmbeddedObjectChange.ObjectType.IsSubclassOf(typeof(PointEntity2d)) &&
                    changeInfo.EmbeddedObjectChange.ObjectType != typeof(PointEntity3d))
                    return true;

                // Deleting the active 3D point is what sends Evaluate down its self-deletion
                // branch.
                if (changeInfo.IsOnRelationship &&
                    (changeInfo.RelationshipChangeInfo.RelationClass.Name == "PointEntity2dInPlan__PointEntity3d_Active") &&
                    changeInfo.RelationshipChangeInfo.TargetIsDeleted)
                    return true;
                }
            else if (changeInfo.IsOnApplicationData && changeInfo.ObjectType == typeof(Active3dByPlanElevationRule))
                return true;

            return false;
            }

        bool IRule.IsInterestedByPresentationChanges => false;

        bool IRule.IsInterestedByChangeForPresentation => false;

        RuleState IRule.RuleState { get { return default(RuleState); } set { } }

        bool IRule.EvaluateOnNew => false;

        bool IRule.EvaluateWhenReadOnly => false;

        IEnumerable<RuleInterestReference> IRule.GetInterests()
            {
            yield return new RuleInterestReference(PlanEntity);
            }

        bool IRule.CanHaveManyInterests => false;

        #endregion

        /// <summary>
        /// Keeps the plan X and Y and uses the elevation as Z. For example, plan (100, 200) at
        /// elevation 12.5 gives (100, 200, 12.5). A null plan entity gives the undefined point.
        /// </summary>
        private static DPoint3d ConstructTarget(PointEntity2dInPlan planEntity, double elevation)
            {
            DPoint3d result = Geometry.Helper.UndefinedPoint;
            if (planEntity == null)
                return result;
            return new DPoint3d(planEntity.Coordinates.X, planEntity.Coordinates.Y, elevation);
            }


        /// <summary>
        /// The plan entity must not be null here, because its geometric space is read before
        /// ConstructTarget runs.
        /// </summary>
        internal static PointEntity3d CreatePointEntity3d(PointEntity2dInPlan planEntity, Active3dByPlanElevationRule rule)
            {
            PointEntity3d target = planEntity.GeometricSpace.GeometricModel.ThreeDSpace.GetPointEntity3dFactory().CreatePointEntity3d(ConstructTarget(planEntity, rule.m_elevation));
            target.GeometryClass = GeometryClass.Normal;
            target.SetRepresentionOf(planEntity);
            return target;
            }

        private void EvaluateTarget(IObjectTracker objectSpace)
            {
            DPoint3d target = ConstructTarget();
            SetCoordinates(objectSpace, target);
            }


        /// <summary>
        /// An undefined point marks the target Invalid and leaves its coordinates as they were;
        /// otherwise the target becomes Valid with the new coordinates. The rule itself is
        /// persisted, and only when a tracker is given.
        /// </summary>
        private void SetCoordinates(IObjectTracker objectSpace, DPoint3d coordinates)
            {
            if (Geometry.Helper.IsPointUndefined(coordinates))
                {
                TargetPointEntity3d.State = State.Invalid;
                }
            else
                {
                TargetPointEntity3d.State = State.Valid;
                TargetPointEntity3d.Coordinates = coordinates;
                }

            if (objectSpace != null)
                objectSpace.PersistChanges(this);
            }

        private DPoint3d ConstructTarget()
            {
            return ConstructTarget(PlanEntity, m_elevation);
            }


        [DoNotCopy]
        private string m_instanceId;

        private double m_elevation;

        internal IObjectHolder ParentPointEntity2dInPlanHolder
            {
            get { return m_pointEntity2dInPlanHolder; }
            set { m_pointEntity2dInPlanHolder = value; }
            }

        private IObjectHolder m_pointEntity2dInPlanHolder = new ObjectHolder();
        }
    }
