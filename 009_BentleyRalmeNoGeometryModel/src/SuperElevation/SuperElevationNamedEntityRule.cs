/*
 * Keeps the reference entries of one superelevation (inside edge offset, width, optional start and
 * stop distances, normal cross slope) together with its list of transition points, and on
 * evaluation updates that superelevation and the point controls related to it. Transitions live in
 * one raw list. A distance-keyed sorted view, a cleaned list without redundant points and a
 * curve-info list are derived from it lazily and cached in fields. Most getters delegate to the
 * target superelevation read through the object holder, and return null or NaN when none is set.
 * Evaluate inspects change events to decide whether those caches must be dropped. EvaluateTarget
 * then orders and clamps distances, touches and persists the target, and pulls the related point
 * controls in to its span.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// Rule for the dynamically generated edge constrained point and possibly the slope, start 
    /// and stop distances.  Regenerated everytime the superelevation entity is (re)constructed.  
    /// This rule maintains a list of SuperElevationTransitionEntity containing the pivot edge, 
    /// type and distance of a transition point.
    /// </summary>
    public class SuperElevationNamedEntityRule : BaseConstrainedPointOwnerRule
    {
        /// <summary>
        /// Transitions point list
        /// </summary>
        private IList m_superElevationTransitionEntityList = new ArrayList();

        /// <summary>
        /// Holds constructed superelevation entity
        /// </summary>
        protected IObjectHolder m_targetSuperElevationHolder = new ObjectHolder();

        /// <summary>
        /// The superelevation transition entity by station
        /// </summary>
        SortedList<double, SuperElevationTransitionEntity> m_sortedTransitionEntityList;

        /// <summary>
        /// The superelevation transition entity by station
        /// </summary>
        List<SuperElevationTransitionEntity> m_sortedTransitionEntityCleanList;

        /// <summary>
        /// The curve information list
        /// </summary>
        List<SuperElevationHelpers.CurveInfo> m_curveSets;

        /// <summary>
        /// Cached reference
        /// </summary>
        private SuperElevationNamedEntity m_superElevationNamedEntity;

        /// <summary>
        /// Which type of super elevation this is
        /// </summary>
        private OptionEntry<SuperElevationType> m_superType = new OptionEntry<SuperElevationType>(SuperElevationType.Primary);

        /// <summary>
        /// Which side of the horizontal we are on
        /// </summary>
        private OptionEntry<Side> m_side = new OptionEntry<Side>(Side.Left);

        /// <summary>
        /// The parameterless constructor stores no entries, so every Reference property has nothing
        /// behind it, while the side and type keep the field defaults Left and Primary.
        /// </summary>
        protected SuperElevationNamedEntityRule()
        {
        }

        /// <summary>
        /// Returns a rule with no reference entries, no constrained points and an empty holder,
        /// built through the protected constructor.
        /// </summary>
        internal static SuperElevationNamedEntityRule Create()
        {
            return new SuperElevationNamedEntityRule();
        }

        /// <summary>
        /// Each entry argument may be null. Only non-null ones are stored, under the ReferenceTag
        /// key that the matching Reference property reads back. When the start or stop entry reads
        /// as null, AdjustedStartDistance and AdjustedEndDistance fall back to the section values.
        /// </summary>
        internal SuperElevationNamedEntityRule(CivilModel civilModel,
                                               OptionEntry<SuperElevationType> superType,
                                               OptionEntry<Side> side,
                                               DistanceEntry insideEdgeOffset,
                                               DistanceEntry width,
                                               DistanceAlongEntry startDistance,
                                               DistanceAlongEntry stopDistance,
                                               SlopeEntry normalCrossSlope,
                                               LinearEntity2dInPlan reference)
            : base(civilModel)
        {
            // The option objects passed in replace the Primary/Left defaults. A null argument here
            // makes InsideEdgeOffset and OutsideEdgeOffset return NaN, because they test
            // SideOfCenterlineEntry for null.
            m_superType = superType;
            m_side = side;

            if (insideEdgeOffset != null)
            {
                AddEntry((uint)ReferenceTag.ReferenceInsideOffsetEntry, insideEdgeOffset);
            }

            if (width != null)
            {
                AddEntry((uint)ReferenceTag.ReferenceWidthEntry, width);
            }

            if (startDistance != null)
            {
                AddEntry((uint)ReferenceTag.ReferenceStartDistanceEntry, startDistance);
            }

            if (stopDistance != null)
            {
                AddEntry((uint)ReferenceTag.ReferenceStopDistanceEntry, stopDistance);
            }

            if (normalCrossSlope != null)
            {
                AddEntry((uint)ReferenceTag.ReferenceNormalCrossSlopeEntry, normalCrossSlope);
            }

            // If the reference is null they do not have a 2d view and thus
            // being in Plan based cant work
            if (reference?.GeometricSpace is PlanSpace)
            {
                // Constrained points are only created when the reference lies in plan space. A
                // null reference fails the pattern test through the null-conditional operator, so
                // the rule is then built with entries but no constrained points.
                if (startDistance != null)
                {
                    // The start distance is mapped to XY on the reference's base geometry at zero
                    // offset, that is on the reference line itself. It is then registered under
                    // ConstrainedStartPoint together with the entry's Parameter.
                    LinearPoint mapPoint = reference.BaseGeometry.GetPointAtDistanceOffset(startDistance.Value, 0.0);
                    DPoint3d xyz = mapPoint.Coordinates;

                    AddConstrainedPoint((int)TargetTag.ConstrainedStartPoint, reference, xyz, startDistance.Parameter);
                }

                if (stopDistance != null)
                {
                    // Same mapping for the stop distance, registered under ConstrainedStopPoint.
                    // Start and stop are handled independently, so either point can exist without
                    // the other.
                    LinearPoint mapPoint = reference.BaseGeometry.GetPointAtDistanceOffset(stopDistance.Value, 0.0);
                    DPoint3d xyz = mapPoint.Coordinates;

                    AddConstrainedPoint((int)TargetTag.ConstrainedStopPoint, reference, xyz, stopDistance.Parameter);
                }
            }

            // Starts the transition list empty; transitions are added later through
            // AddSuperTransition or AddSuperTransitionNeedsAdjusting.
            m_superElevationTransitionEntityList = new ArrayList();
        }

        /// <summary>
        /// The linear element this condition is based (in plan) 
        /// </summary>
        public LinearEntity2dInPlan BaseHorizontal
        {
            get
            {
                // The horizontal properties delegate to the target superelevation and return null
                // while the holder has no SuperElevationNamedEntity. Callers that dereference
                // them, such as StartDistance, therefore need a target first.
                if (TargetSuperElevation == null)
                {
                    return null;
                }
                return TargetSuperElevation.BaseHorizontal;
            }
        }

        /// <summary>
        /// The linear element this condition is based (in plan) 
        /// </summary>
        public LinearEntity2d BaseHorizontal2d
        {
            get
            {
                if (TargetSuperElevation == null)
                {
                    return null;
                }
                return TargetSuperElevation.BaseHorizontal2d;
            }
        }


        /// <summary>
        /// The linear element this condition is based (in plan) 
        /// </summary>
        public LinearEntity2dInPlan PartialHorizontal
        {
            get
            {
                if (TargetSuperElevation == null)
                {
                    return null;
                }
                return TargetSuperElevation.PartialHorizontal;
            }
        }

        /// <summary>
        /// The inside edge offset
        /// </summary>
        public DistanceEntry ReferenceInsideEdgeOffsetEntry
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)ReferenceTag.ReferenceInsideOffsetEntry);
            }
        }

        /// <summary>
        /// The width
        /// </summary>
        public DistanceEntry ReferenceWidthEntry
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)ReferenceTag.ReferenceWidthEntry);
            }
        }

        /// <summary>
        /// The start distance of this normal crown
        /// </summary>
        public DistanceAlongEntry ReferenceStartDistanceEntry
        {
            get
            {
                return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceStartDistanceEntry);
            }
        }

        /// <summary>
        /// The stop distance of this normal crown
        /// </summary>
        public DistanceAlongEntry ReferenceStopDistanceEntry
        {
            get
            {
                return (DistanceAlongEntry)GetEntry((uint)ReferenceTag.ReferenceStopDistanceEntry);
            }
        }

        /// <summary>
        /// The normal crown cross slope
        /// </summary>
        public SlopeEntry ReferenceNormalCrossSlope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)ReferenceTag.ReferenceNormalCrossSlopeEntry);
            }
        }

        public SuperElevationNamedEntity TargetSuperElevation
        {
            get
            {
                if (m_superElevationNamedEntity == null)
                {
                    // The first non-null result from the holder is cached for the life of the
                    // rule. Until then the holder is queried on every access, and the "as" cast
                    // yields null for an object of another type. Replacing
                    // TargetSuperElevationHolder after a successful read does not change what this
                    // property returns.
                    m_superElevationNamedEntity = m_targetSuperElevationHolder.ObjectReference as SuperElevationNamedEntity;
                }
                return m_superElevationNamedEntity;
            }
        }

        /// <summary>
        /// From the StartDistanceEntry
        /// </summary>
        public double AdjustedStartDistance
        {
            get
            {
                // Distances with the Adjusted prefix are measured along the base horizontal. An
                // explicit start entry wins, otherwise the section start is used; with neither an
                // entry nor a target the result is NaN.
                if (ReferenceStartDistanceEntry != null)
                {
                    return ReferenceStartDistanceEntry.Value;
                }

                return AdjustedSectionStartDistance;
            }
        }

        /// <summary>
        /// From the StartDistanceEntry
        /// </summary>
        public double StartDistance
        {
            get
            {
                // Converts the base-measured start into a distance along the extended horizontal.
                // BaseHorizontal2d is null without a target, so this getter then throws instead of
                // returning NaN.
                return BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(AdjustedStartDistance);
            }
        }

        /// <summary>
        /// From the StopDistanceEntry
        /// </summary>
        public double AdjustedEndDistance
        {
            get
            {
                // Same precedence as AdjustedStartDistance: the stop entry first, then the section
                // end, and NaN without a target.
                if (ReferenceStopDistanceEntry != null)
                {
                    return ReferenceStopDistanceEntry.Value;
                }

                return AdjustedSectionEndDistance;
            }
        }

        /// <summary>
        /// From the StopDistanceEntry
        /// </summary>
        public double EndDistance
        {
            get
            {
                // Extended counterpart of AdjustedEndDistance, with the same need for a target
                // superelevation.
                return BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(AdjustedEndDistance);
            }
        }

        /// <summary>
        /// From the parent SuperElevationSectionRule
        /// </summary>
        public double AdjustedSectionStartDistance
        {
            get
            {
                // NaN rather than zero marks a missing target, so comparisons against it are false
                // and arithmetic with it stays NaN instead of producing a plausible station.
                if (TargetSuperElevation == null)
                {
                    return double.NaN;
                }
                return TargetSuperElevation.AdjustedSectionStartDistance;
            }
        }

        /// <summary>
        /// The from ParentSuperElevationSectionRule
        /// </summary>
        public double SectionStartDistance
        {
            get
            {
                if (TargetSuperElevation == null)
                {
                    return double.NaN;
                }
                return TargetSuperElevation.SectionStartDistance;
            }
        }

        /// <summary>
        /// From the parent SuperElevationSectionRule
        /// </summary>
        public double AdjustedSectionEndDistance
        {
            get
            {
                if (TargetSuperElevation == null)
                {
                    return double.NaN;
                }
                return TargetSuperElevation.AdjustedSectionEndDistance;
            }
        }

        /// <summary>
        /// From the parent SuperElevationSectionRule
        /// </summary>
        public double SectionEndDistance
        {
            get
            {
                if (TargetSuperElevation == null)
                {
                    return double.NaN;
                }
                return TargetSuperElevation.SectionEndDistance;
            }
        }

        /// <summary>
        /// The super transition points
        /// </summary>
        public IList SuperTransitions
        {
            get
            {
                // Returns the raw, insertion-ordered list object itself, so additions or removals
                // made through it reach the sorted cache on that cache's next count check.
                return SuperElevationTransitionEntityList;
            }
        }

        /// <summary>
        /// The super transition points in sorted order
        /// </summary>
        public IList<SuperElevationTransitionEntity> SuperTransitionsSortedList
        {
            get
            {
                // Reads TargetSuperElevation without a null check, so a target must be set. With
                // no parent section, the cached view is returned as it is, possibly empty, without
                // syncing to the raw list.
                if (TargetSuperElevation.ParentSuperElevationSection == null)
                {
                    if (m_sortedTransitionEntityList == null)
                    {
                        m_sortedTransitionEntityList = new SortedList<double, SuperElevationTransitionEntity>();
                    }

                    return m_sortedTransitionEntityList.Values;
                }

                // The rebuild runs between BeginCompute(true) and EndCompute on the parent
                // section. The two calls stay paired because there is no return between them.
                TargetSuperElevation.ParentSuperElevationSection.BeginCompute(true);

                if (m_sortedTransitionEntityList == null)
                {
                    m_sortedTransitionEntityList = new SortedList<double, SuperElevationTransitionEntity>();
                }

                if (SuperTransitions != null)
                {
                    // The cache is rebuilt when its size differs from the raw list or its first
                    // entry has become invalid. Invalid transitions are never added, so while the
                    // raw list holds any, the counts differ and the view is rebuilt on every read.
                    if (m_sortedTransitionEntityList.Count != SuperTransitions.Count ||
                        (m_sortedTransitionEntityList.Count > 0 && m_sortedTransitionEntityList.Values[0].IsValid() == false))
                    {
                        // A new SortedList replaces the old one rather than clearing it, so an
                        // IList previously returned from Values keeps showing the old contents.
                        m_sortedTransitionEntityList = new SortedList<double, SuperElevationTransitionEntity>();

                        foreach (SuperElevationTransitionEntity transition in SuperTransitions)
                        {
                            if (transition.IsValid())
                            {
                                // Transitions are keyed by Distance, and a key already held by
                                // another transition is nudged up by 1e-7 until it is free.
                                // Example: two transitions at 100.0 become keys 100.0 and
                                // 100.0000001, keeping both in raw-list order. If the key found
                                // holds this same transition, the loop stops and the add below is
                                // skipped, so an entity listed twice appears once.
                                double sortDist = transition.Distance;
                                while (m_sortedTransitionEntityList.ContainsKey(sortDist) == true)
                                {
                                    if (m_sortedTransitionEntityList[sortDist] == transition)
                                    {
                                        // Else weird stuff can happen
                                        break;
                                    }
                                    sortDist += 0.0000001;
                                }

                                if (m_sortedTransitionEntityList.ContainsKey(sortDist) == false)
                                {
                                    m_sortedTransitionEntityList.Add(sortDist, transition);
                                }
                            }
                        }
                    }
                }

                TargetSuperElevation.ParentSuperElevationSection.EndCompute();
                // Values is a view in key order, so the returned list runs by increasing distance.
                return m_sortedTransitionEntityList.Values;
            }
        }

        /// <summary>
        /// The super transition points in sorted order
        /// </summary>
        public List<SuperElevationTransitionEntity> SuperTransitionsSortedCleanList
        {
            get
            {
                // The clean list is built lazily and reused. It is rebuilt only when it is empty
                // while transitions exist, or when its first entry has a NaN AdjustedDistance.
                // Emptying it, as EvaluateTarget does, or nulling it, as RemoveSuperTransitions
                // does, therefore forces a rebuild on the next read.
                if (m_sortedTransitionEntityCleanList == null)
                {
                    m_sortedTransitionEntityCleanList = new List<SuperElevationTransitionEntity>();
                }

                if (SuperTransitions != null)
                {
                    if ((m_sortedTransitionEntityCleanList.Count == 0 && SuperTransitions.Count > 0) ||
                        (m_sortedTransitionEntityCleanList.Count > 0 && double.IsNaN(m_sortedTransitionEntityCleanList[0].AdjustedDistance)))
                    {
                        m_sortedTransitionEntityCleanList = GetCleanTransitionList();
                    }
                }

                return m_sortedTransitionEntityCleanList;
            }
        }

        /// <summary>
        /// The curve information list
        /// </summary>
        public List<SuperElevationHelpers.CurveInfo> CurveInfo
        {
            get
            {
                // Computed once and held until EvaluateTarget sees a modification and sets the
                // field back to null.
                if (m_curveSets == null)
                {
                    m_curveSets = GetCurveInfo();
                }

                return m_curveSets;
            }
        }

        /// <summary>
        /// Which type of super elevation this is
        /// </summary>
        public OptionEntry<SuperElevationType> SuperType
        {
            get
            {
                return m_superType;
            }
            set
            {
                m_superType = value;
            }
        }

        /// <summary>
        /// Which side of the horizontal we are on
        /// </summary>
        public OptionEntry<Side> SideOfCenterlineEntry
        {
            get
            {
                return m_side;
            }
            set
            {
                m_side = value;
            }
        }

        /// <summary>
        /// The inside offset signed to one horizontal or the other
        /// </summary>
        public double InsideEdgeOffset
        {
            get
            {
                // Offsets are signed by side, and a left-side superelevation returns negative
                // values. Example: inside 2.0 and width 3.6 give InsideEdgeOffset -2.0 and
                // OutsideEdgeOffset -5.6 on the left, and 2.0 and 5.6 on the right.
                if (ReferenceInsideEdgeOffsetEntry != null && SideOfCenterlineEntry != null)
                {
                    if (SideOfCenterlineEntry.Value == Side.Left)
                    {
                        return ReferenceInsideEdgeOffsetEntry.Value * -1;
                    }
                    return ReferenceInsideEdgeOffsetEntry.Value;
                }
                return double.NaN;
            }
        }

        /// <summary>
        /// The outside offset signed to one horizontal or the other
        /// </summary>
        public double OutsideEdgeOffset
        {
            get
            {
                // The outside edge is the inside offset plus the width, negated on the left as
                // above. A missing inside entry, width entry or side yields NaN.
                if (ReferenceInsideEdgeOffsetEntry != null && ReferenceWidthEntry != null && SideOfCenterlineEntry != null)
                {
                    if (SideOfCenterlineEntry.Value == Side.Left)
                    {
                        return (ReferenceInsideEdgeOffsetEntry.Value + ReferenceWidthEntry.Value) * -1;
                    }
                    return ReferenceInsideEdgeOffsetEntry.Value + ReferenceWidthEntry.Value;
                }
                return double.NaN;
            }
        }

        public double Width
        {
            get
            {
                // Unsigned width taken straight from the entry, or NaN when none is stored.
                if (ReferenceWidthEntry != null)
                {
                    return ReferenceWidthEntry.Value;
                }
                return double.NaN;
            }
        }

        #region public helpers	
        /// <summary>
        /// Add a Superelevation Point
        /// </summary>
        public SuperElevationTransitionEntity AddSuperTransition(DistanceAlongEntry distanceAlongEntry,
                                                                 SlopeEntry slopeEntry,
                                                                 OptionEntry<PivotEdgeType> pivotEdge,
                                                                 OptionEntry<SuperElevationTransitionType> transitionType,
                                                                 OptionEntry<RDSuperPointType> pointType,
                                                                 double nonLinearCurveLength,
                                                                 bool fromEngine)
        {
            // The new transition is measured against BaseHorizontal and inserted into the raw list
            // at a position found from the sorted view. That index counts every sorted transition
            // whose distance is below or near-equal to the new one. Example: sorted distances 10,
            // 20, 30 and a new 20 give index 2, after the existing 20.
            SuperElevationTransitionEntity transitionEntity = new SuperElevationTransitionEntity(CivilModel, distanceAlongEntry, slopeEntry, pivotEdge, transitionType, pointType, nonLinearCurveLength, BaseHorizontal);
            int addHere = 0;

            // Reading the sorted view may rebuild it. Its count is captured before the insert, so
            // the BeginCompute here and the EndCompute below are either both called or both
            // skipped.
            IList<SuperElevationTransitionEntity> sortedTransitionList = SuperTransitionsSortedList;
            int sortedTransitionCount = sortedTransitionList.Count;
            if (sortedTransitionCount > 0)
            {
                sortedTransitionList[0].ParentSuperElevationSection.BeginCompute(true);
            }

            foreach (SuperElevationTransitionEntity transition in sortedTransitionList)
            {
                if (transitionEntity.DistanceEntry.Value <= transition.DistanceEntry.Value &&
                    ComparisonHelpers.DistancesNearEqual(transitionEntity.DistanceEntry.Value, transition.DistanceEntry.Value) == false)
                {
                    break;
                }
                addHere++;
            }

            // Insertion goes into the raw list only. The sorted view picks it up on its next read
            // because its count no longer matches.
            SuperElevationTransitionEntityList.Insert(addHere, transitionEntity);

            // When called from the engine, the new transition also stores its rule data
            // immediately; other callers leave that step out.
            if (fromEngine == true)
            {
                transitionEntity.StoreRuleData();
            }

            if (sortedTransitionCount > 0)
            {
                sortedTransitionList[0].ParentSuperElevationSection.EndCompute();
            }

            return transitionEntity;
        }

        /// <summary>
        /// Add a Superelevation Point
        /// </summary>
        public SuperElevationTransitionEntity AddSuperTransitionNeedsAdjusting(DistanceAlongEntry distanceAlongEntry,
                                                                               SlopeEntry slopeEntry,
                                                                               OptionEntry<PivotEdgeType> pivotEdge,
                                                                               OptionEntry<SuperElevationTransitionType> transitionType,
                                                                               OptionEntry<RDSuperPointType> pointType,
                                                                               double nonLinearCurveLength,
                                                                               bool fromEngine,
                                                                               LinearEntity2dInPlan reference)
        {
            // The incoming distance is converted from distance along BaseHorizontal2d to distance
            // along the base and written back into the passed entry, so the caller's entry changes
            // too. Unlike AddSuperTransition, the transition is measured against the given
            // reference, and no BeginCompute/EndCompute pair wraps the search.
            distanceAlongEntry.Value = BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(distanceAlongEntry.Value);

            SuperElevationTransitionEntity transitionEntity = new SuperElevationTransitionEntity(CivilModel, distanceAlongEntry, slopeEntry, pivotEdge, transitionType, pointType, nonLinearCurveLength, reference);
            int addHere = 0;

            // Same insertion rule as AddSuperTransition: the new transition goes after all sorted
            // transitions at or near its distance and before the first one clearly beyond it.
            foreach (SuperElevationTransitionEntity transition in SuperTransitionsSortedList)
            {
                if (transitionEntity.DistanceEntry.Value <= transition.DistanceEntry.Value &&
                    ComparisonHelpers.DistancesNearEqual(transitionEntity.DistanceEntry.Value, transition.DistanceEntry.Value) == false)
                {
                    break;
                }

                addHere++;
            }

            SuperElevationTransitionEntityList.Insert(addHere, transitionEntity);

            if (fromEngine == true)
            {
                transitionEntity.StoreRuleData();
            }

            return transitionEntity;
        }

        /// <summary>
        /// Get adjacent superelevations if any based on the distance
        /// </summary>
        public void GetAdjacentSuperelevation(double distance, ref SuperElevationNamedEntity leftAdjSuper, ref SuperElevationNamedEntity rightAdjSuper)
        {
            // Both outputs are reset first, so a side with no match returns null. On each side,
            // the first neighbour whose range contains the distance, ends included within
            // tolerance, is chosen. Example: a left neighbour spanning 100 to 200 is chosen for
            // distance 200 because its end is near-equal.
            leftAdjSuper = null;
            rightAdjSuper = null;

            List<SuperElevationNamedEntity> leftSupers = new List<SuperElevationNamedEntity>();
            List<SuperElevationNamedEntity> rightSupers = new List<SuperElevationNamedEntity>();

            // Fresh lists are passed, so only neighbours found by the offset matching in
            // GetAdjacentSuperelevations are considered.
            GetAdjacentSuperelevations(ref leftSupers, ref rightSupers);

            foreach (SuperElevationNamedEntity left in leftSupers)
            {
                if (ComparisonHelpers.DistancesNearEqual(left.StartDistance, distance) == true ||
                    ComparisonHelpers.DistancesNearEqual(left.EndDistance, distance) == true ||
                    (left.StartDistance < distance && distance < left.EndDistance))
                {
                    leftAdjSuper = left;
                    break;
                }
            }

            foreach (SuperElevationNamedEntity right in rightSupers)
            {
                if (ComparisonHelpers.DistancesNearEqual(right.StartDistance, distance) == true ||
                    ComparisonHelpers.DistancesNearEqual(right.EndDistance, distance) == true ||
                    (right.StartDistance < distance && distance < right.EndDistance))
                {
                    rightAdjSuper = right;
                    break;
                }
            }
        }

        /// <summary>
        /// Get adjacent superelevations if any
        /// </summary>
        public void GetAdjacentSuperelevations(ref List<SuperElevationNamedEntity> leftAdjSupers, ref List<SuperElevationNamedEntity> rightAdjSupers)
        {
            // Null lists are replaced with new ones and non-null lists are appended to. Contains
            // keeps the same neighbour from being added twice.
            if (leftAdjSupers == null)
            {
                leftAdjSupers = new List<SuperElevationNamedEntity>();
            }

            if (rightAdjSupers == null)
            {
                rightAdjSupers = new List<SuperElevationNamedEntity>();
            }

            // Requires a target with a parent section. Every other superelevation in that
            // section's name set is classified by how its edge offsets meet this rule's signed
            // offsets.
            foreach (SuperElevationNamedEntity check in TargetSuperElevation.ParentSuperElevationSection.SuperElevationNameSet)
            {
                if (check != TargetSuperElevation)
                {
                    // A neighbour on the opposite side counts when its inside edge offset is
                    // near-equal to this rule's, and it goes into the list for its own side. The
                    // continue then skips it, so the same-side tests below never see it.
                    if (check.SideOfCenterline != SideOfCenterlineEntry.Value)
                    {
                        // Match on just the inside edge
                        if (ComparisonHelpers.DistancesNearEqual(check.InsideEdgeOffset, InsideEdgeOffset) == true)
                        {
                            if (check.SideOfCenterline == Side.Left)
                            {
                                if (leftAdjSupers.Contains(check) == false)
                                {
                                    leftAdjSupers.Add(check);
                                }
                            }
                            else
                            {
                                if (rightAdjSupers.Contains(check) == false)
                                {
                                    rightAdjSupers.Add(check);
                                }
                            }
                        }

                        continue;  // must be other side
                    }

                    // For a same-side neighbour, one whose outside edge meets this rule's inside
                    // edge goes to the right list when both are left-side. One whose inside edge
                    // meets this rule's outside edge goes to the left list. Example: on the left
                    // with inside 2.0 and width 3.6, this rule's offsets are -2.0 and -5.6, so a
                    // left neighbour reporting OutsideEdgeOffset -2.0 lands in rightAdjSupers.
                    if (check.SideOfCenterline == Side.Left)
                    {
                        if (ComparisonHelpers.DistancesNearEqual(InsideEdgeOffset, check.OutsideEdgeOffset) == true)
                        {
                            if (rightAdjSupers.Contains(check) == false)
                            {
                                rightAdjSupers.Add(check);
                            }
                        }
                        else if (ComparisonHelpers.DistancesNearEqual(OutsideEdgeOffset, check.InsideEdgeOffset) == true)
                        {
                            if (leftAdjSupers.Contains(check) == false)
                            {
                                leftAdjSupers.Add(check);
                            }
                        }
                    }
                    else
                    {
                        // Mirror of the left case: on the right side, the neighbour meeting the
                        // inside edge goes to the left list and the one meeting the outside edge
                        // goes to the right list.
                        if (ComparisonHelpers.DistancesNearEqual(InsideEdgeOffset, check.OutsideEdgeOffset) == true)
                        {
                            if (leftAdjSupers.Contains(check) == false)
                            {
                                leftAdjSupers.Add(check);
                            }
                        }
                        else if (ComparisonHelpers.DistancesNearEqual(OutsideEdgeOffset, check.InsideEdgeOffset) == true)
                        {
                            if (rightAdjSupers.Contains(check) == false)
                            {
                                rightAdjSupers.Add(check);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Find out from the transitions points if there is another superelevation built on this baseline
        /// THis is only needed "if" the rule is part of a property in the editor 
        /// </summary>
        public bool GetAdjacentTransitionDataAtDistance(double adjustedDistance,
                                                        ref PivotEdgeType pivotType,
                                                        ref SuperElevationTransitionType transitionType)
        {
            // Walks the clean list for the transition at or before the distance and the next one
            // beyond it. Example with transitions at 100, 200 and 300: distance 150 stops at 100
            // with 200 as next, and 200 stops at 200 with 300 as next. Distance 350 ends with 300
            // and no next. Distance 50 ends with none and returns false, leaving both ref values
            // untouched.
            if (SuperTransitions.Count > 0)
            {
                List<SuperElevationTransitionEntity> cleanList = SuperTransitionsSortedCleanList;

                SuperElevationTransitionEntity currentTransition = null;
                SuperElevationTransitionEntity nextTransition = null;

                for (int i = 0; i < cleanList.Count; i++)
                {
                    currentTransition = cleanList[i];

                    if (currentTransition != null && currentTransition.IsValid())
                    {
                        // A valid transition at or before the distance becomes the candidate. If
                        // the following entry is valid and beyond the distance, the walk stops;
                        // otherwise the candidate is kept and the walk goes on with no next
                        // transition.
                        if (currentTransition.AdjustedDistance < adjustedDistance ||
                            ComparisonHelpers.DistancesNearEqual(currentTransition.AdjustedDistance, adjustedDistance) == true)
                        {
                            if (i + 1 < cleanList.Count)
                            {
                                nextTransition = cleanList[i + 1];
                                if (nextTransition != null && nextTransition.IsValid())
                                {
                                    if (nextTransition.AdjustedDistance > adjustedDistance)
                                    {
                                        break;
                                    }
                                }
                                nextTransition = null;
                            }
                            else
                            {
                                nextTransition = null;
                            }
                            continue;
                        }
                    }
                    // Reached for invalid entries and for those past the distance. Clearing the
                    // candidate here means a walk that runs to the end keeps the last entry only
                    // when it lies at or before the distance.
                    currentTransition = null;
                }


                // With both neighbours found, an exact hit takes pivot and type from the matching
                // transition. Between them, the pivot comes from the earlier transition and the
                // transition type from the later one. Example: for 150 between 100 and 200, the
                // pivot comes from 100 and the type from 200.
                if (currentTransition != null && nextTransition != null)
                {
                    if (ComparisonHelpers.DistancesNearEqual(currentTransition.AdjustedDistance, adjustedDistance) == true)
                    {
                        pivotType = currentTransition.PivotType;
                        transitionType = currentTransition.Type;
                    }
                    else if (ComparisonHelpers.DistancesNearEqual(nextTransition.AdjustedDistance, adjustedDistance) == true)
                    {
                        pivotType = nextTransition.PivotType;
                        transitionType = nextTransition.Type;
                    }
                    else
                    {
                        pivotType = currentTransition.PivotType;
                        transitionType = nextTransition.Type;
                    }
                    return true;
                }
                // Only a preceding transition is known, at or past the last one, so both values
                // come from it.
                if (currentTransition != null)
                {
                    pivotType = currentTransition.PivotType;
                    transitionType = currentTransition.Type;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Get next transition by type based on the transition you are passing in
        /// </summary>
        public SuperElevationTransitionEntity GetNextTransitionByType(SuperElevationTransitionEntity transition, RDSuperPointType type)
        {
            // Searches forward in the sorted view from the passed transition for the first one
            // with the given point type. Returns null for a null argument, for a transition not in
            // the view (such as an invalid one) or when no later transition matches.
            if (transition != null)
            {
                IList<SuperElevationTransitionEntity> transitions = SuperTransitionsSortedList;
                int indexOfPassed = transitions.IndexOf(transition);
                if (indexOfPassed != -1)
                {
                    for (int i = indexOfPassed + 1; i < transitions.Count; i++)
                    {
                        if (transitions[i].RDPointType == type)
                        {
                            return transitions[i];
                        }
                    }
                }

            }
            return null;
        }

        /// <summary>
        /// Get prev transition by type based on the transition you are passing in
        /// </summary>
        public SuperElevationTransitionEntity GetPreviousTransitionByType(SuperElevationTransitionEntity transition, RDSuperPointType type)
        {
            // Backward counterpart: walks from the entry just before the passed transition toward
            // the start of the sorted view.
            if (transition != null)
            {
                IList<SuperElevationTransitionEntity> transitions = SuperTransitionsSortedList;
                int indexOfPassed = transitions.IndexOf(transition);
                if (indexOfPassed != -1)
                {
                    for (int i = indexOfPassed - 1; i >= 0; i--)
                    {
                        if (transitions[i].RDPointType == type)
                        {
                            return transitions[i];
                        }
                    }
                }

            }
            return null;
        }

        /// <summary>
        /// Get the subset of transitions strictly between start and stop distance in AdjustedStartDistance/AdjustedEndDistance, endpoints
        /// exclusive, must pass valid start/stop distances as parameters, being between start and end is not checked here.
        /// </summary>
        public List<SuperElevationTransitionEntity> GetTransitions(double adjustedStartDistance, double adjustedEndDistance)
        {
            // The bounds are swapped into ascending order locally, so callers may pass them either
            // way round, and near-equal bounds give an empty list. Transitions are taken from the
            // sorted view, so ignored ones are included. Example: range 100 to 200 with
            // transitions at 100, 150 and 200 returns only 150, since both ends are excluded
            // within tolerance.
            List<SuperElevationTransitionEntity> transitions = new List<SuperElevationTransitionEntity>();

            if (ComparisonHelpers.DistancesNearEqual(adjustedStartDistance, adjustedEndDistance) == false)
            {
                if (adjustedStartDistance > adjustedEndDistance)
                {
                    double swap = adjustedStartDistance;
                    adjustedStartDistance = adjustedEndDistance;
                    adjustedEndDistance = swap;
                }

                if (SuperTransitions.Count > 0)
                {
                    // The sorted view is copied into a new list before filtering, so the result
                    // never shares storage with the cache.
                    List<SuperElevationTransitionEntity> cleanList = new List<SuperElevationTransitionEntity>(SuperTransitionsSortedList);

                    foreach (SuperElevationTransitionEntity transition in cleanList)
                    {
                        double tdist = transition.AdjustedDistance;
                        if (adjustedStartDistance < tdist && tdist < adjustedEndDistance &&
                            !ComparisonHelpers.DistancesNearEqual(tdist, adjustedStartDistance) &&
                            !ComparisonHelpers.DistancesNearEqual(tdist, adjustedEndDistance))
                        {                            
                            transitions.Add(transition);
                        }
                    }
                }
            }

            return transitions;
        }

        /// <summary>
        /// Get the subset of transitions between start and stop distance (inclusive).
        /// </summary>
        public List<SuperElevationTransitionEntity> GetAllTransitions(double adjustedStartDistance, double adjustedEndDistance)
        {
            // Inclusive counterpart of GetTransitions, whose ends use plain <= without tolerance.
            // The same 100 to 200 range with transitions at 100, 150 and 200 returns all three,
            // while a transition at 99.9999999 is left out. Near-equal bounds still give an empty
            // list.
            List<SuperElevationTransitionEntity> transitions = new List<SuperElevationTransitionEntity>();

            if (ComparisonHelpers.DistancesNearEqual(adjustedStartDistance, adjustedEndDistance) == false)
            {
                if (adjustedStartDistance > adjustedEndDistance)
                {
                    double swap = adjustedStartDistance;
                    adjustedStartDistance = adjustedEndDistance;
                    adjustedEndDistance = swap;
                }

                if (SuperTransitions.Count > 0)
                {
                    List<SuperElevationTransitionEntity> cleanList = new List<SuperElevationTransitionEntity>(SuperTransitionsSortedList);

                    foreach (SuperElevationTransitionEntity transition in cleanList)
                    {
                        double tdist = transition.AdjustedDistance;
                        if (adjustedStartDistance <= tdist && tdist <= adjustedEndDistance)
                        {
                            transitions.Add(transition);
                        }
                    }
                }
            }

            return transitions;
        }

        public bool IsUnresolved(IObjectTracker objectSpace)
        {
            // Short-circuit order lets each test guard the next: the target is checked before its
            // section rule is read, and that rule before it is asked. Any missing link counts as
            // unresolved.
            return objectSpace.IsObjectUnresolved(this) ||
                TargetSuperElevation == null ||
                TargetSuperElevation.ParentSuperElevationSectionRule == null ||
                TargetSuperElevation.ParentSuperElevationSectionRule.IsUnresolved(objectSpace);
        }

        /// <summary>
        /// Remove a Superelevation Point
        /// </summary>
        public void RemoveSuperTransition(SuperElevationTransitionEntity transition)
        {
            // Removes from the raw list only. The sorted view resyncs on its next read through the
            // count check, while the clean list and curve info keep their cached contents until
            // reset as described for their getters.
            SuperElevationTransitionEntityList.Remove(transition);
        }

        /// <summary>
        /// Remove all Superelevation Points
        /// </summary>
        public void RemoveSuperTransitions()
        {
            // Besides emptying the raw list, both sorted caches are set to null so the next reads
            // build fresh ones; the curve info cache is kept.
            SuperElevationTransitionEntityList.Clear();
            m_sortedTransitionEntityList = null;
            m_sortedTransitionEntityCleanList = null;
        }

        /// <summary>
        /// Project a point onto the superelevation stationing
        /// </summary>
        public LinearPoint ProjectPointToSuperStation(DPoint3d point)
        {
            if (TargetSuperElevation == null)
            {
                return null;
            }
            return TargetSuperElevation.ProjectPointToSuperStation(point);
        }

        /// <summary>
        /// Project a superelevation station onto a linear element
        /// </summary>
        public LinearPoint ProjectSuperStationToLinearElement(double station, LinearElement element)
        {
            if (TargetSuperElevation == null)
            {
                return null;
            }
            return TargetSuperElevation.ProjectSuperStationToLinearElement(station, element);
        }
        #endregion

        #region Helpers And Checking
        #region Message Helper	

        /// <summary>
        /// Each member doubles as a status identifier when cast to uint for AddObjectStatus and
        /// RemoveObjectStatus.
        /// </summary>
        internal enum MessageTag
        {
            example = 86
        }

        /// <summary>
        /// Builds a localized status entry for the given tag, and a tag without its own branch
        /// returns before anything is added. The caption reads the target's Name, so a target must
        /// be set.
        /// </summary>
        private void AddMessage(MessageTag msg)
        {
            string title = "Superelevation Object Integrity Check";
            string caption = string.Format("{0}: {1}", StringLocalizer.Instance.GetLocalizedString("Superelevation"), TargetSuperElevation.Name);
            string brief = null;
            string detailed = null;
            ObjectStatusCategory.ObjectStatusCategoryType type = ObjectStatusCategory.ObjectStatusCategoryType.Information;
            if (msg == MessageTag.example)
            {
                type = ObjectStatusCategory.ObjectStatusCategoryType.Information;
                brief = StringLocalizer.Instance.GetLocalizedString("Superelevation_Error_ExampleShort");
                detailed = StringLocalizer.Instance.GetLocalizedString("Superelevation_Error_ExampleLong");
            }
            else
            {
                return;
            }
            AddObjectStatus(title, type, (uint)msg, caption, brief, detailed);
        }

        /// <summary>
        /// Adds all error messages if it fails
        /// </summary>
        private void CheckIntegrity(IObjectTracker objectSpace)
        {
            // Removes the status for every MessageTag, so each evaluation starts without statuses
            // left by an earlier one.
            ClearMessages();
        }

        /// <summary>
        /// Clear just one message error out
        /// </summary>
        /// <param name="msg">The error message to clear out</param>
        private void ClearMessage(MessageTag msg)
        {
            // Removes only the status stored under this tag's numeric value.
            RemoveObjectStatus((uint)msg);
        }

        /// <summary>
        /// Clear all error messages
        /// </summary>
        private void ClearMessages()
        {
            // Enum.GetValues returns every declared tag, so tags later added to MessageTag are
            // cleared here with no further changes.
            Array itemValues = Enum.GetValues(typeof(MessageTag));
            for (int i = 0; i < itemValues.Length; i++)
            {
                RemoveObjectStatus((uint)(MessageTag)itemValues.GetValue(i));
            }
        }
        #endregion

        /// <summary>
        /// Cleans up the transitions removing ignored and invalid, also removes those that do not represent
        /// the grade change points thus simplifying the operation of the class
        /// </summary>
        /// <returns></returns>
        private List<SuperElevationTransitionEntity> GetCleanTransitionList()
        {
            // The sorted view is copied into a separate list, so the removals below never touch
            // the cached view.
            IList<SuperElevationTransitionEntity> sortedListTrans = SuperTransitionsSortedList;
            SuperElevationTransitionEntity[] arrayTransitions = new SuperElevationTransitionEntity[sortedListTrans.Count];
            sortedListTrans.CopyTo(arrayTransitions, 0);
            List<SuperElevationTransitionEntity> transitions = new List<SuperElevationTransitionEntity>(arrayTransitions);

            if (transitions.Count > 0)
            {
                // BeginCompute on the first transition's parent section pairs with the EndCompute
                // at the end, which uses the same non-empty test.
                transitions[0].ParentSuperElevationSection.BeginCompute(true);
            }

            for (int i = 0; i < transitions.Count; i++)
            {
                // Ignored and invalid transitions are dropped, and i-- keeps the index on the
                // entry that slid into the freed slot.
                if (transitions[i].Ignore == true || transitions[i].IsValid() == false)
                {
                    transitions.RemoveAt(i--);
                    continue;
                }

                // The redundancy checks need two kept predecessors, so they start at the third
                // entry.
                if (i > 1)
                {
                    if (transitions[i].IsValid() == true &&
                        transitions[i - 1].IsValid() == true &&
                        transitions[i - 2].IsValid() == true)
                    {
                        // Each slope is the change in cross slope per unit distance between
                        // neighbours. Example: cross slopes -2, 0, 2 at distances 0, 10, 20 give
                        // slope1 = 0.2 and slope2 = 0.2, so the middle point lies on a straight
                        // run.
                        double slope1 = (transitions[i].CrossSlope - transitions[i - 1].CrossSlope) / (transitions[i].Distance - transitions[i - 1].Distance);
                        double slope2 = (transitions[i - 1].CrossSlope - transitions[i - 2].CrossSlope) / (transitions[i - 1].Distance - transitions[i - 2].Distance);

                        // For two points at near-equal distance with the same pivot edge, the
                        // earlier one is dropped. RemoveAt(--i) removes the previous entry and
                        // leaves i on the current one. The loop's i++ then moves past it, so the
                        // next entry is compared with the current one and its surviving
                        // predecessor.
                        if (ComparisonHelpers.DistancesNearEqual(transitions[i].Distance, transitions[i - 1].Distance) == true &&
                            transitions[i].PivotEdge.Value == transitions[i - 1].PivotEdge.Value)
                        {
                            transitions.RemoveAt(--i);
                        }
                        else if (ComparisonHelpers.SlopesNearEqual(slope1, slope2) == true &&
                            transitions[i].PivotEdge.Value == transitions[i - 1].PivotEdge.Value &&
                            transitions[i - 1].PivotEdge.Value == transitions[i - 2].PivotEdge.Value)
                        {
                            // The middle of three points on one straight cross-slope run with one
                            // pivot edge adds no grade change and is removed. Extending the
                            // example with cross slope 4 at distance 30: the point at 10 goes
                            // first. The point at 20 goes next, since 30 is compared with 20 and 0
                            // (slopes 0.2 and 0.2), leaving 0 and 30.
                            transitions.RemoveAt(--i);
                        }
                    }
                }
            }

            if (transitions.Count > 0)
            {
                transitions[0].ParentSuperElevationSection.EndCompute();
            }

            return transitions;
        }

        /// <summary>
        /// Gets the subranges that are the varying curvature for a horizontal alignment
        /// as well as the range (Full,CrownIn,CrownOut) that needs to be ignored
        /// </summary>
        /// <returns></returns>
        private List<SuperElevationHelpers.CurveInfo> GetCurveInfo()
        {
            // Gets the curve sets of the base horizontal's plan geometry, then finds in the sorted
            // transitions each run from a crown-in point through full super to a crown-out point.
            // Each curve set then records the first run whose stations cover it. Requires a target
            // with a base horizontal.
            List<SuperElevationHelpers.CurveInfo> curveInfo = SuperElevationHelpers.GetCurveSets(BaseHorizontal.PlanGeometry);


            if (curveInfo.Count > 0)
            {
                List<SuperElevationTransitionEntity> transitions = new List<SuperElevationTransitionEntity>(SuperTransitionsSortedList);
                List<Pair<Int32, Int32>> rangeList = new List<Pair<Int32, Int32>>();

                // Each variable holds the index of the latest transition of one point type in the
                // open run, or -1 if none has been seen since the last run was closed.
                int nInStart = -1;
                int reverseInStart = -1;

                int fullInStart = -1;
                int fullOutStart = -1;

                int reverseOutStart = -1;
                int outStart = -1;

                for (int tIdx = 0; tIdx < transitions.Count; tIdx++)
                {
                    switch (transitions[tIdx].RDPointType)
                    {
                        case RDSuperPointType.NormalCrownIn:
                            {
                                // A new NormalCrownIn, ReverseCrownIn or FullSuperIn closes the
                                // open run when that run holds a FullSuperIn followed by a
                                // FullSuperOut. The run starts at NormalCrownIn, else
                                // ReverseCrownIn, else FullSuperIn, and ends at NormalCrownOut,
                                // else ReverseCrownOut, else FullSuperOut. Example: types
                                // NormalCrownIn, FullSuperIn, FullSuperOut, NormalCrownOut,
                                // NormalCrownIn close the run (0, 3) at the fifth point.
                                if (fullInStart >= 0 && fullOutStart > fullInStart)
                                {
                                    Pair<int, int> pair = new Pair<int, int>(fullInStart, fullOutStart);

                                    if (nInStart != -1)
                                    {
                                        pair.First = nInStart;
                                    }
                                    else if (reverseInStart != -1)
                                    {
                                        pair.First = reverseInStart;
                                    }

                                    if (outStart != -1)
                                    {
                                        pair.Second = outStart;
                                    }
                                    else if (reverseOutStart != -1)
                                    {
                                        pair.Second = reverseOutStart;
                                    }

                                    // A run is kept only when its chosen start index precedes its
                                    // chosen end index in the sorted order.
                                    if (pair.First < pair.Second)
                                    {
                                        rangeList.Add(pair);
                                    }

                                    // All markers are reset, so the closed run's points cannot
                                    // carry into the next one.
                                    nInStart = -1;
                                    reverseInStart = -1;
                                    fullInStart = -1;
                                    fullOutStart = -1;
                                    reverseOutStart = -1;
                                    outStart = -1;
                                }

                                // The point then opens the next run as its start marker.
                                nInStart = tIdx;
                                break;
                            }
                        case RDSuperPointType.ReverseCrownIn:
                            {
                                if (fullInStart >= 0 && fullOutStart > fullInStart)
                                {
                                    Pair<int, int> pair = new Pair<int, int>(fullInStart, fullOutStart);

                                    if (nInStart != -1)
                                    {
                                        pair.First = nInStart;
                                    }
                                    else if (reverseInStart != -1)
                                    {
                                        pair.First = reverseInStart;
                                    }

                                    if (outStart != -1)
                                    {
                                        pair.Second = outStart;
                                    }
                                    else if (reverseOutStart != -1)
                                    {
                                        pair.Second = reverseOutStart;
                                    }

                                    if (pair.First < pair.Second)
                                    {
                                        rangeList.Add(pair);
                                    }

                                    nInStart = -1;
                                    reverseInStart = -1;
                                    fullInStart = -1;
                                    fullOutStart = -1;
                                    reverseOutStart = -1;
                                    outStart = -1;
                                }

                                reverseInStart = tIdx;
                                break;
                            }
                        case RDSuperPointType.FullSuperIn:
                            {
                                if (fullInStart >= 0 && fullOutStart > fullInStart)
                                {
                                    Pair<int, int> pair = new Pair<int, int>(fullInStart, fullOutStart);

                                    if (nInStart != -1)
                                    {
                                        pair.First = nInStart;
                                    }
                                    else if (reverseInStart != -1)
                                    {
                                        pair.First = reverseInStart;
                                    }

                                    if (outStart != -1)
                                    {
                                        pair.Second = outStart;
                                    }
                                    else if (reverseOutStart != -1)
                                    {
                                        pair.Second = reverseOutStart;
                                    }

                                    if (pair.First < pair.Second)
                                    {
                                        rangeList.Add(pair);
                                    }

                                    nInStart = -1;
                                    reverseInStart = -1;
                                    fullInStart = -1;
                                    fullOutStart = -1;
                                    reverseOutStart = -1;
                                    outStart = -1;
                                }

                                // A FullSuperIn after a complete run both closes that run and
                                // becomes the full-super start of the next.
                                fullInStart = tIdx;
                                break;
                            }
                        case RDSuperPointType.FullSuperOut:
                            {
                                // Out-type points only update their marker and never close a run.
                                // Closing happens when the next in-type point arrives or the list
                                // ends.
                                fullOutStart = tIdx;
                                break;
                            }
                        case RDSuperPointType.ReverseCrownOut:
                            {
                                reverseOutStart = tIdx;
                                break;
                            }
                        case RDSuperPointType.NormalCrownOut:
                            {
                                outStart = tIdx;
                                break;
                            }
                    }
                }

                // The last run has no following in-type point, so it is closed here with the same
                // rules.
                if (fullInStart >= 0 && fullOutStart > fullInStart)
                {
                    Pair<int, int> pair = new Pair<int, int>(fullInStart, fullOutStart);

                    if (nInStart != -1)
                    {
                        pair.First = nInStart;
                    }
                    else if (reverseInStart != -1)
                    {
                        pair.First = reverseInStart;
                    }

                    if (outStart != -1)
                    {
                        pair.Second = outStart;
                    }
                    else if (reverseOutStart != -1)
                    {
                        pair.Second = reverseOutStart;
                    }

                    if (pair.First < pair.Second)
                    {
                        rangeList.Add(pair);
                    }

                    nInStart = -1;
                    reverseInStart = -1;
                    fullInStart = -1;
                    fullOutStart = -1;
                    reverseOutStart = -1;
                    outStart = -1;
                }

                // Each curve set takes the first run whose start station is at or before the curve
                // start and whose end station is at or after the curve stop, both within
                // tolerance. A curve set with no such run gets no application range. Run ends use
                // Distance, the same value the sorted view is keyed by.
                for (int curveSetIdx = 0; curveSetIdx < curveInfo.Count; curveSetIdx++)
                {
                    for (int rangeIdx = 0; rangeIdx < rangeList.Count; rangeIdx++)
                    {
                        double startDist = transitions[rangeList[rangeIdx].First].Distance;
                        double endDist = transitions[rangeList[rangeIdx].Second].Distance;

                        if (startDist < curveInfo[curveSetIdx].StartDistance || ComparisonHelpers.DistancesNearEqual(startDist, curveInfo[curveSetIdx].StartDistance) == true)
                        {
                            if (endDist > curveInfo[curveSetIdx].StopDistance || ComparisonHelpers.DistancesNearEqual(endDist, curveInfo[curveSetIdx].StopDistance) == true)
                            {
                                curveInfo[curveSetIdx].SetApplicationRange(startDist, endDist);
                                break;
                            }
                        }
                    }
                }
            }

            return curveInfo;
        }
        #endregion

        #region rule evaluation

        public override EvaluationMode EvaluationMode
        {
            get
            {
                return EvaluationMode.OnDemand;
            }
        }

        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            // Reports a single impact, on the target superelevation with the Deleted element
            // state; when no target is resolved, the entry carries null.
            yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Deleted, TargetSuperElevation, false, false);
        }

        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            // Every change is treated as relevant, so all filtering happens inside Evaluate.
            return true;
        }

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // isModified records whether any change requires the cached transition views and curve
            // info to be dropped before the target is touched.
            bool isModified = false;

            try
            {
                // A missing object space or change list skips evaluation and reports Failed; so
                // does EvaluateTarget returning false.
                if (objectSpace != null && changeEvents != null)
                {
                    foreach (ObjectChangeInfo change in changeEvents)
                    {
                        // Only changes on this rule type itself are examined, and changes on
                        // application data are ignored.
                        if (change.ObjectType == typeof(SuperElevationNamedEntityRule))
                        {
                            if (change.IsOnApplicationData == false)
                            {
                                // For an embedded change, deleting a slope entry or a linear
                                // entity of a derived type marks a modification. So does any
                                // insert, modify or delete of a transition entity. IsSubclassOf is
                                // false for LinearEntity itself, so only derived types match.
                                if (change.IsOnEmbedded == true && change.EmbeddedObjectChange != null)
                                {
                                    if (change.EmbeddedObjectChange.ObjectType.IsSubclassOf(typeof(LinearEntity)) == true ||
                                        change.EmbeddedObjectChange.ObjectType == typeof(SlopeEntry))
                                    {
                                        if (change.EmbeddedObjectChange.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted)
                                        {
                                            isModified = true;
                                        }
                                    }
                                    else if (change.EmbeddedObjectChange.ObjectType == typeof(SuperElevationTransitionEntity))
                                    {
                                        if (change.EmbeddedObjectChange.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted ||
                                            change.EmbeddedObjectChange.Action == Bentley.EC.Persistence.ChangeSetElementState.Inserted ||
                                            change.EmbeddedObjectChange.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                                        {
                                            isModified = true;
                                        }
                                    }
                                }
                                else if (change.IsOnPresentation == false)
                                {
                                    // Outside presentation changes, an inserted, modified or
                                    // deleted relationship also marks a modification.
                                    if (change.IsOnRelationship)
                                    {
                                        if (change.RelationshipChangeInfo != null)
                                        {
                                            if (change.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Deleted ||
                                                change.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Inserted ||
                                                change.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                                            {
                                                isModified = true;
                                                continue;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // EvaluateTarget runs even when no change marked a modification; isModified
                    // only decides whether the caches are cleared.
                    if (EvaluateTarget(objectSpace, isModified) == true) 
                    {
                        return new RuleEvaluationReport(RuleProcessingStatus.Success);
                    }
                }

                return new RuleEvaluationReport(RuleProcessingStatus.Failed);
            }
            catch (Exception e)
            {
                // Any exception becomes a Failed report carrying the exception's source and
                // message at Error severity, instead of propagating.
                return new RuleEvaluationReport(RuleProcessingStatus.Failed, LogSeverity.Error, e.Source, e.Message);
            }
        }

        internal bool EvaluateTarget(IObjectTracker objectSpace, bool isModified)
        {            
            // Needs a target with a section rule, a base horizontal, inside offset and width
            // entries, and a transition list. Without any of these, nothing is touched or
            // persisted and false is returned.
            if (TargetSuperElevation == null ||
                TargetSuperElevation.ParentSuperElevationSectionRule == null ||
                BaseHorizontal == null ||
                ReferenceInsideEdgeOffsetEntry == null ||
                ReferenceWidthEntry == null ||
                SuperTransitions == null)
            {
                return false;
            }

            // For an auxiliary superelevation with both distances, the entries are put in order
            // and clamped to the section, and the results are written back into the entries.
            // Example: start 500 and stop 300 in a section from 350 to 450 are swapped to 300 and
            // 500, then clamped to 350 and 450. Equal start and stop pass through the swap
            // unchanged.
            if (SuperType.Value == SuperElevationType.Auxiliary)
            {
                if (ReferenceStartDistanceEntry != null)
                {
                    if (ReferenceStopDistanceEntry != null)
                    {
                        if (ReferenceStartDistanceEntry.Value >= ReferenceStopDistanceEntry.Value)
                        {
                            double swap = ReferenceStartDistanceEntry.Value;
                            ReferenceStartDistanceEntry.Value = ReferenceStopDistanceEntry.Value;
                            ReferenceStopDistanceEntry.Value = swap;
                        }

                        if (ReferenceStartDistanceEntry.Value < AdjustedSectionStartDistance)
                        {
                            ReferenceStartDistanceEntry.Value = AdjustedSectionStartDistance;
                        }

                        if (ReferenceStopDistanceEntry.Value > AdjustedSectionEndDistance)
                        {
                            ReferenceStopDistanceEntry.Value = AdjustedSectionEndDistance;
                        }
                    }
                }
            }

            if (isModified == true)
            {
                // Curve info is nulled and rebuilt on its next read. The sorted and clean caches
                // are cleared in place, which the checks in their getters treat as out of date
                // while transitions exist. Clearing in place also empties any Values view already
                // handed out by SuperTransitionsSortedList.
                m_curveSets = null;

                if (m_sortedTransitionEntityList != null)
                {
                    m_sortedTransitionEntityList.Clear();
                }

                if (m_sortedTransitionEntityCleanList != null)
                {
                    m_sortedTransitionEntityCleanList.Clear();
                }
            }

            // Trigger calculation
            TargetSuperElevation.Touch();

            // Check Integrity issues
            CheckIntegrity(objectSpace);

            // Need to persist 
            objectSpace.PersistChanges(this);
            // Both this rule and its target are passed to PersistChanges after the touch and the
            // status refresh.
            objectSpace.PersistChanges(TargetSuperElevation);

            // Save out Super Transition points to the Point Controls
            foreach(PointControl pc in TargetSuperElevation.GetRelatedPointControls(objectSpace))
            {
                // Each related point control has its start and end checked separately. changed
                // tracks whether its distance definition must be replaced and persisted.
                bool changed = false;
                DistanceDefinitionMethod startMethod = pc.StartDistanceDefinitionMethod;
                DistanceAlongEntry startEntry = pc.StartDistanceEntry;
                DistanceDefinitionMethod endMethod = pc.EndDistanceDefinitionMethod;
                DistanceAlongEntry endEntry = pc.EndDistanceEntry;

                // A calculated end with no entry gets a new entry seeded from the control's
                // current station, so a projected value has somewhere to be written.
                if (startEntry == null &&
                    startMethod == DistanceDefinitionMethod.Calculated)
                {
                    startEntry = new DistanceAlongEntry(pc.StartStation);
                }

                if (endEntry == null && 
                    endMethod == DistanceDefinitionMethod.Calculated)
                {
                    endEntry = new DistanceAlongEntry(pc.StopStation);
                }

                // This rule's start is projected onto the control's plan geometry, and the
                // resulting distance is converted with this rule's BaseHorizontal2d. The control's
                // start only moves forward, to a later station that is not near-equal. Example: a
                // control from 0 to 1000, with a superelevation projecting to 200 and 800, gets
                // given distances 200 and 800. A control already running from 300 to 700 is left
                // alone.
                LinearPoint startPoint = ProjectSuperStationToLinearElement(StartDistance, pc.BaseHorizontal.PlanGeometry);
                if (startPoint != null && startEntry != null)
                {
                    double start = BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(startPoint.DistanceAlong);
                    if (ComparisonHelpers.DistancesNearEqual(start, pc.StartStation) == false &&
                        start > pc.StartStation)
                    {
                        startMethod = DistanceDefinitionMethod.GivenDistance;
                        startEntry.Value = start;
                        changed = true;
                    }
                }

                // The end mirrors the start but only moves back, so a control is pulled in to the
                // superelevation's span and never widened.
                LinearPoint endPoint = ProjectSuperStationToLinearElement(EndDistance, pc.BaseHorizontal.PlanGeometry);
                if (endPoint != null && endEntry != null)
                {
                    double end = BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(endPoint.DistanceAlong);
                    if (ComparisonHelpers.DistancesNearEqual(end, pc.StopStation) == false &&
                        end < pc.StopStation)
                    {
                        endMethod = DistanceDefinitionMethod.GivenDistance;
                        endEntry.Value = end;
                        changed = true;
                    }
                }

                if (changed == true)
                {
                    // Only changed controls get a new DistanceDefinition. Its changed ends switch
                    // to GivenDistance while unchanged ends keep their method, and then the
                    // control is persisted.
                    pc.SetDistanceDefinition(new DistanceDefinition(startMethod, startEntry, endMethod, endEntry));
                    objectSpace.PersistChanges(pc);
                }
            }

            // Returns true whenever the preconditions held, whether or not any control changed.
            return true;
        }        
        #endregion

        /// <summary>
        /// The written out rule
        /// </summary>
        public static readonly Guid TAG_SuperElevationNamedEntityEdgeRule = new Guid("{7A365369-BA61-4b0a-946C-B9BA49E7B27A}");

        #region Internal Properties
        /// <summary>
        /// The setter replaces the holder but not the entity cached by TargetSuperElevation, which
        /// keeps returning the first one it read.
        /// </summary>
        internal IObjectHolder TargetSuperElevationHolder
        {
            get
            {
                return m_targetSuperElevationHolder;
            }
            set
            {
                m_targetSuperElevationHolder = value;
            }
        }

        /// <summary>
        /// Backing store for SuperTransitions. A replacement list is picked up by the sorted view
        /// through its count check, while the clean list and curve info keep their cached contents.
        /// </summary>
        internal IList SuperElevationTransitionEntityList
        {
            get
            {
                return m_superElevationTransitionEntityList;
            }
            set
            {
                m_superElevationTransitionEntityList = value;
            }
        }
        #endregion


        #region Protected Methods
        /// <summary>
        /// Adds nothing to a ModelIntegrityReport; this rule's own status messages go through the
        /// private CheckIntegrity overload instead.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            return;
        }
        #endregion

        #region Tag Definitions
        /// <summary>
        /// Identifiers for the two constrained points the constructor may create from the start and
        /// stop distances.
        /// </summary>
        private enum TargetTag
        {
            ConstrainedStartPoint = 1,
            ConstrainedStopPoint = 2,
        }

        /// <summary>
        /// Keys under which the constructor stores the reference entries and the properties read
        /// them back. Both sides cast the same member to uint, so a value changed here changes the
        /// key for both.
        /// </summary>
        private enum ReferenceTag
        {
            // Superelevation Point
            ReferenceNormalCrossSlopeEntry = 1,
            ReferenceStartDistanceEntry = 2,
            ReferenceStopDistanceEntry = 3,
            ReferenceInsideOffsetEntry = 4,
            ReferenceWidthEntry = 5,
        }
        #endregion

    }
}
