/*
 * A shadow is a plan linear entity with no geometry of its own: it holds a master, which may
 * itself be a shadow, and forwards reads to it. When the shadow is reversed, it presents that data
 * in the opposite direction: single geometries are cloned and reversed, ordered geometry lists are
 * reversed with each element reversed, interval indices are mirrored, and profiles are flipped
 * over the base length. Transform, AssignGeometry and the interval-removal methods throw. Prune
 * collapses a chain of shadows, while ReplaceMaster and ReplaceMasterByShadow redirect its end. A
 * backlink list of interval marker rule interests lets SetReversedStatus flip their markers when
 * the direction changes.
 */
using System;
using Bentley.Exceptions;
using Bentley.Exceptions.CodeAnalysis.Annotations;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using System.Collections;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <internal />
    internal sealed class LinearEntity2dInPlanShadow : LinearEntity2dInPlan
        {
        /// <summary>
        /// Create returns a shadow with an empty master holder. Most members dereference Master, so
        /// a master must be assigned before the shadow is used.
        /// </summary>
        private LinearEntity2dInPlanShadow() : base(false)
            {
            }

        internal static LinearEntity2dInPlanShadow Create()
            {
            return new LinearEntity2dInPlanShadow();
            }

        /// <summary>
        /// Walks up the chain of shadow masters, collecting every intermediate shadow until it
        /// reaches one embedded in a component. That shadow becomes this shadow's direct master,
        /// and the skipped shadows are returned. The result is empty when the master is not a
        /// shadow or is already embedded. If the chain contains no embedded shadow, every shadow is
        /// returned and Master becomes null.
        /// </summary>
        internal IEnumerable<LinearEntity2dInPlanShadow> Prune()
            {
            LinearEntity2dInPlanShadow shadow = Master as LinearEntity2dInPlanShadow;
            List<LinearEntity2dInPlanShadow> pruned = new List<LinearEntity2dInPlanShadow>();
            if (shadow == null)
                return pruned;

            // The warning below is bogus.
            // ReSharper disable once PossibleNullReferenceException
            if (shadow.IsEmbeddedInComponent)
                return pruned;

            LinearEntity2dInPlanShadow parent = this;
            LinearEntity2dInPlanShadow embedded = null;
            // Starting from this shadow's own flag, each skipped shadow that was reversed flips the
            // net direction, so two reversals cancel out. For example, skipping reversed, plain and
            // reversed shadows leaves this one as it was.
            bool reversed = m_isReversed;
            while (parent.Master is LinearEntity2dInPlanShadow)
                {
                parent = parent.Master as LinearEntity2dInPlanShadow;
                if (parent.IsEmbeddedInComponent)
                    {
                    embedded = parent;
                    break;
                    }
                pruned.Add(parent);
                if (parent.IsReversed)
                    reversed = !reversed;
                }
            Master = embedded;
            // The reversal flags of the skipped shadows are folded into this one's own flag.
            m_isReversed = reversed;

            return pruned;
            }

        /// <summary>
        /// The shadow shares its master's geometric space and gets no geometry proxy, since its
        /// geometry is read from the master.
        /// </summary>
        internal LinearEntity2dInPlanShadow([NotNull] LinearEntity2dInPlan master) : base(true)
            {
            Master = master;
            SetGeometricSpace(master.GeometricSpace);
            RequiresCivilHandler = false;
            AssignGeometryProxy(null);
            }

        /// <summary>
        /// Recurses to the first master that is not a shadow and ignores every reversal flag on the
        /// way. It returns null if the chain ends in an empty holder.
        /// </summary>
        public LinearEntity2dInPlan GetEffective()
            {
            var shadow = Master as LinearEntity2dInPlanShadow;
            return shadow != null ? shadow.GetEffective() : Master;
            }

        /// <summary>
        /// Only the last shadow in the chain has its master swapped. Intervals move from the old
        /// master to the new one using that last shadow's interests, not this shadow's. For
        /// example, with A→B→M, replacing by N sets B's master to N and calls N.TakeIntervals(M,
        /// B's interests).
        /// </summary>
        internal void ReplaceMaster([NotNull] LinearEntity2dInPlan master)
            {
            LinearEntity2dInPlanShadow entity = this; // Mop through to the parent
            while (entity.Master is LinearEntity2dInPlanShadow)
                entity = entity.Master as LinearEntity2dInPlanShadow;
            LinearEntity2dInPlan oldMaster = entity.Master;
            entity.Master = master;
            master.TakeIntervals(oldMaster, entity.IntervalMarkerDefinitionRuleInterests);
            }

        /// <summary>
        /// The master of the last shadow in the chain becomes the given shadow, whose own master is
        /// left untouched. If that shadow is already somewhere above this one in the chain, nothing
        /// changes.
        /// </summary>
        internal void ReplaceMasterByShadow([NotNull] LinearEntity2dInPlanShadow embeddedShadow)
            {
            LinearEntity2dInPlanShadow entity = this;
            while (entity.Master is LinearEntity2dInPlanShadow) // Mop through to the parent
                {
                entity = entity.Master as LinearEntity2dInPlanShadow;
                if (embeddedShadow == entity)
                    return;  // Entity preexists
                }
            entity.Master = embeddedShadow;
            }

        /// <summary>
        /// When not reversed, the master's geometry object is returned as is; when reversed, a
        /// clone is reversed. A clone that is not IReversible comes back unreversed.
        /// </summary>
        public override LinearElement Geometry
            {
            get
                {
                if (!m_isReversed)
                    return Master?.Geometry;
                var clone = Master?.Geometry?.Clone();
                var reversible = clone as IReversible;
                reversible?.Reverse();
                return clone;
                }
            }

        public override LinearElement BaseGeometry
            {
            get
                {
                if (!m_isReversed)
                    return Master?.BaseGeometry;
                var clone = Master?.BaseGeometry?.Clone();
                var reversible = clone as IReversible;
                reversible?.Reverse();
                return clone;
                }
            }


        /// <summary>
        /// Markers are reversed only when the flag actually changes, so setting the same value
        /// twice does not flip them back. Assigning IsReversed directly, or calling Prune, changes
        /// the flag without touching the markers.
        /// </summary>
        public void SetReversedStatus(bool reversed)
            {
            if (m_isReversed != reversed)
                {
                var rule = Master.IntervalDefinitionRule;
                rule?.ReverseIntervalMarkers(IntervalMarkerDefinitionRuleInterests);
                }
            m_isReversed = reversed;
            }

        private LinearEntity2dInPlan Master
            {
            get { return m_master.ObjectReference as LinearEntity2dInPlan; }
            set { m_master.ObjectReference = value; }
            }

        private LinearElement GetMasterGeometry(LinearElement masterGeometry)
            {
            if (!m_isReversed)
                return masterGeometry;

            if (masterGeometry != null)
                {
                var availableGeometry = masterGeometry.Clone();
                var reversible = availableGeometry as IReversible;
                reversible?.Reverse();
                return availableGeometry;
                }
            return null;
            }

        /// <summary>
        /// The master's result is flipped over this shadow's base length; reversing the base
        /// geometry does not change that length. When reversed, a null input returns null without
        /// calling the master.
        /// </summary>
        public override ProfileElement GetMasterProfileGeometry(ProfileElement masterGeometry)
            {
            if (!m_isReversed)
                return Master.GetMasterProfileGeometry(masterGeometry);
            if (masterGeometry != null)
                return Master.GetMasterProfileGeometry(masterGeometry).GetInReverseDirection(BaseGeometry.Length);
            return null;
            }

        /// <summary>
        /// Unlike GetMasterProfileGeometry, this flips the given profile directly and does not pass
        /// it through the master first.
        /// </summary>
        private ProfileElement GetMasterProfileGeometryInternal(ProfileElement masterGeometry)
            {
            if (!m_isReversed)
                return masterGeometry;

            if (masterGeometry != null)
                return masterGeometry.GetInReverseDirection(BaseGeometry.Length);
            return null;
            }

        public override LinearElement ActiveLinearEntity3dValidBaseGeometry
            {
            get { return GetMasterGeometry(Master?.ActiveLinearEntity3dValidBaseGeometry); }
            }

        public override ProfileEntity ActiveProfileEntity
            {
            get { return Master?.ActiveProfileEntity; }
            }

        public override ProfileElement ActiveProfileGeometry
            {
            get { return GetMasterProfileGeometryInternal(Master?.ActiveProfileGeometry); }
            }

        internal override ProfileElement ActiveProfileBaseGeometry
            {
            get { return GetMasterProfileGeometryInternal(Master?.ActiveProfileBaseGeometry); }
            }

        /// <summary>
        /// Enumeration is deferred, so the copy is made on the first MoveNext, and a null list, as
        /// with a missing master, throws at that point. When reversed, [a, b, c] comes out as
        /// reversed clones c', b', a'; otherwise the master's own elements are yielded.
        /// </summary>
        private IEnumerable<LinearElement> GetMasterGeometryOrderedList(IEnumerable<LinearElement> masterList)
            {
            List<LinearElement> geomList = new List<LinearElement>(masterList);
            if (!m_isReversed)
                {
                foreach (var geometry in geomList)
                    {
                    yield return geometry;
                    }
                }
            else
                {
                geomList.Reverse();
                foreach (var geometry in geomList)
                    {
                    var clone = geometry.Clone();
                    var reversible = clone as IReversible;
                    reversible?.Reverse();

                    yield return clone;
                    }
                }
            }

        protected override string GetName()
            {
            return ((NamedEntity)Master)?.Name;
            }

        protected override bool GetIsNamed()
            {
            return ((NamedEntity)Master)?.IsNamed ?? false;
            }

        internal override IEnumerable<LinearElement> ActiveProfileIntervalGeometry
            {
            get { return GetMasterGeometryOrderedList(Master?.ActiveProfileIntervalGeometry); }
            }

        internal override ProfileElement ActiveProfileBaseIntervalExtendedGeometry
            {
            get { return GetMasterProfileGeometryInternal(Master?.ActiveProfileBaseIntervalExtendedGeometry); }
            }

        /// <summary>
        /// Gets the 3D point collection for this LinearEntity
        /// </summary>
        /// <value>The PointCollection if exists, null otherwise</value>
        public override LinearPointCollection ActiveLinearPointCollection
            {
            get
                {
                if (!m_isReversed)
                    return Master?.ActiveLinearPointCollection;

                // Both parts are reversed together: the vertex order, and a clone of the
                // underlying linear element.
                LinearPointCollection masterColl = Master?.ActiveLinearPointCollection;
                if (masterColl == null)
                    return null;

                LinearElement masterLinear = masterColl.LinearElement?.Clone();
                IReversible reversible = masterLinear as IReversible;
                reversible?.Reverse();

                var masterPoints = new List<DPoint3d>(masterColl.GetVertices());
                masterPoints.Reverse();

                return new LinearPointCollection(masterPoints.ToArray(), masterLinear);
                }
            }

        public override CompoundElement ActiveCompoundElement
            {
            get
                {
                // Here Master is dereferenced without a null check, so a master is required. In
                // the reversed case the result is null if the reversed clone is not a
                // CompoundElement.
                if (!m_isReversed)
                    return Master.ActiveCompoundElement;
                LinearElement linear = Master.ActiveCompoundElement.Clone();
                IReversible reversible = linear as IReversible;
                reversible?.Reverse();
                return linear as CompoundElement;
                }
            }

        public override LinearEntity3d ActiveLinearEntity3d
            {
            get { return Master?.ActiveLinearEntity3d; }
            }

        public override void Transform(DTransform3d transform)
            {
            throw ThrowingPolicy.Apply(new InvalidOperationException("Operation not allowed on shadow entity"));
            }

        public override IEnumerable<LinearElement> GetIntervalGapGeometry()
            {
            return GetMasterGeometryOrderedList(Master?.GetIntervalGapGeometry());
            }

        /// <summary>
        /// Returns a collection of LinearElements representing the geometry of the intervals of the current LinearEntity2d.
        /// LinearELements are created as needed so the caller owns them.
        /// Modifying these LinearElement does not modify this LinearEntity2d.
        /// </summary>
        /// <returns>A collection of LinearElements representing the geometry of the intervals of the current LinearEntity2d</returns>
        public override IEnumerable<LinearElement> GetIntervalGeometry()
            {
            return GetMasterGeometryOrderedList(Master?.GetIntervalGeometry());
            }

        /// <summary>
        /// Mirrors the master's index across the interval count. For example, with 5 intervals,
        /// master index 1 becomes 5 - 1 - 1 = 3.
        /// </summary>
        public override int GetIndexOfInterval(LinearEntity2d subLinearEntity)
            {
            int index = Master.GetIndexOfInterval(subLinearEntity);
            if (m_isReversed)
                index = Master.IntervalsCount - index - 1;
            return index;
            }

        /// <summary>
        /// The same mirror formula maps a shadow index back to a master index, because applying it
        /// twice returns the original index.
        /// </summary>
        public override LinearEntity2d GetIntervalAt(int index)
            {
            if (m_isReversed)
                index = Master.IntervalsCount - index - 1;
            return Master.GetIntervalAt(index);
            }


        public override void RemoveIntervals()
            {
            throw ThrowingPolicy.Apply(new InvalidOperationException("Operation not allowed on shadow entity"));
            }

        public override void RemoveInterval(LinearEntity2d entity)
            {
            throw ThrowingPolicy.Apply(new InvalidOperationException("Operation not allowed on shadow entity"));
            }

        public override LinearElement BaseIntervalExtendedGeometry
            {
            get { return GetMasterGeometry(Master?.BaseIntervalExtendedGeometry); }
            }

        /// <summary>
        /// Distances are forwarded unchanged, even when the shadow is reversed.
        /// </summary>
        public override double AdjustDistanceAlongThisToDistanceAlongBase(double inDistance)
            {
            return Master.AdjustDistanceAlongThisToDistanceAlongBase(inDistance);
            }

        public override double AdjustDistanceAlongBaseToDistanceAlongExtended(double inDistance)
            {
            return Master.AdjustDistanceAlongBaseToDistanceAlongExtended(inDistance);
            }

        public override LinearEntity2d BaseLinearEntity2d
            {
            get { return null; }
            }

        public override StationingEntity StationingEntity
            {
            get { return Master?.StationingEntity; }
            }

        /// <summary>
        /// The shadow returns a fresh copy of the list, in reversed order when reversed; the
        /// interval entities themselves are the master's and are not reversed.
        /// </summary>
        public override IEnumerable<LinearEntity2d> Intervals
            {
            get
                {
                var intervalsList = new List<LinearEntity2d>(Master.Intervals);
                if (m_isReversed)
                    intervalsList.Reverse();
                return intervalsList;
                }
            }

        internal override IntervalDefinition IntervalDefinition
            {
            get { return Master?.IntervalDefinition; }
            }

        protected override FeaturizedEntity GetFeatureProvider()
            {
            return Master;
            }

        /// <summary>
        /// The copy comes from the master, so the result is not a shadow.
        /// </summary>
        public override LinearEntity2d ShallowCopy()
            {
            return Master?.ShallowCopy();
            }

        public override void AssignGeometry(LinearElement geometry)
            {
            throw ThrowingPolicy.Apply(new InvalidOperationException("Operation not allowed on shadow entity"));
            }

        public override LinearElement PlanGeometry
            {
            get { return GetMasterGeometry(Master?.PlanGeometry); }
            }

        internal void AddIntervalMarkerDefinitionRuleInterest(IntervalMarkerDefinitionRuleInterest interest)
            {
            m_intervalMarkerDefinitionRuleInterestList.Add(interest);
            }

        /// <summary>
        /// Each item is cast as it is read, so the backing list must hold only
        /// IntervalMarkerDefinitionRuleInterest objects, including any list assigned through
        /// IntervalMarkerDefinitionRuleInterestList.
        /// </summary>
        private IEnumerable<IntervalMarkerDefinitionRuleInterest> IntervalMarkerDefinitionRuleInterests
            {
            get
                {
                foreach (object item in m_intervalMarkerDefinitionRuleInterestList)
                    yield return (IntervalMarkerDefinitionRuleInterest)item;
                }
            }

        /// <summary>
        /// The effective entity is the first entity in the chain that is not a shadow, as found by
        /// GetEffective.
        /// </summary>
        protected override Entity EffectiveEntity
            {
            get { return GetEffective(); }
            }

        internal bool IsReversed
            {
            get
                {
                return m_isReversed;
                }
            set
                {
                m_isReversed = value;
                }
            }

        internal IList IntervalMarkerDefinitionRuleInterestList
            {
            get
                {
                return m_intervalMarkerDefinitionRuleInterestList;
                }
            set
                {
                m_intervalMarkerDefinitionRuleInterestList = value;
                }
            }

        /// <summary>
        /// Replacing the holder changes which master every forwarding member reads.
        /// </summary>
        internal IObjectHolder MasterReferenceHolder
            {
            get
                {
                return m_master;
                }
            set
                {
                m_master = value;
                }
            }

        #region Member Variables

        // target
        private IObjectHolder m_master = new ObjectHolder();
        private bool m_isReversed;


        // backlink to the interval marker rule interests that track this shadow entity
        private IList m_intervalMarkerDefinitionRuleInterestList = new ArrayList();

        #endregion Member Variables
        }
    }
