/*
 * Models one superelevation control line as a named entity embedded in a set. Most values come
 * from a rule object reached through an object holder. Section-level values come from walking up
 * through the parent set to the section rule. Two copy routines turn an outside lane's transitions
 * into this lane's transitions: they interpolate the station where the lane's own normal crown
 * slope is met and then attach distance and slope constraints to the new points.
 * GetTransitionValue evaluates the cross slope at a station, blending linear, parabolic and
 * reverse-curve shapes between bracketing transitions. GetNonLinearStrokingList samples that
 * evaluation into a station list for drawing. The rest is naming, XML export, radius lookup and
 * persistence helpers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// A super elevation named entity
    /// </summary>
    public class SuperElevationNamedEntity : NamedEntityEmbedded
    {
        /// <summary>
        /// Counter bumped by Touch and exposed through TouchCount. ReDraw bumps it before asking
        /// the object tracker to persist this entity.
        /// </summary>
        private int m_touchCount;
        /// <summary>
        /// Cached rule, filled on first read of Rule from the holder. Once it is non-null, Rule
        /// returns it without reading the holder again.
        /// </summary>
        private SuperElevationNamedEntityRule m_superElevationNamedEntityRule = null;
        /// <summary>
        /// Cached parent set, filled on the first read of ParentSuperElevationSet that finds a
        /// SuperElevationNamedEntitySet. A null result is not cached, so later reads retry the
        /// lookup.
        /// </summary>
        private SuperElevationNamedEntitySet m_superElevationNamedEntitySet = null;

        /// <summary>
        /// Reference holder to super elevation named entity rule
        /// </summary>
        protected IObjectHolder m_superElevationNamedEntityRuleHolder = new ObjectHolder();

        /// <summary>
        /// Create a named entity that represents a super elevation.
        /// </summary>
        protected SuperElevationNamedEntity()
            : base()
        {
        }

        /// <summary>
        /// Factory over the parameterless constructor. The rule holder is left empty, so Rule is
        /// null and every delegating member returns its fallback (0, NaN, null or false) until a
        /// rule is placed in the holder.
        /// </summary>
        internal static SuperElevationNamedEntity Create()
        {
            return new SuperElevationNamedEntity();
        }

        /// <summary>
        /// Builds the rule from the given entries and stores it in the holder. Every per-line value
        /// exposed below (distances, slopes, side, type, transitions) is then read back from that
        /// rule.
        /// </summary>
        internal SuperElevationNamedEntity(CivilModel civilModel, OptionEntry<SuperElevationType> superType, 
            OptionEntry<Bentley.RalmeNo.Geometry.Side> side, DistanceEntry insideEdgeOffset, DistanceEntry width,
            DistanceAlongEntry startDistance, DistanceAlongEntry stopDistance, SlopeEntry normalCrossSlope, LinearEntity2dInPlan reference)
            : base()
        {
            // The rule is stored only in the holder, not in the cached field. The Rule getter
            // picks it up lazily on first access.
            m_superElevationNamedEntityRuleHolder.ObjectReference = new SuperElevationNamedEntityRule(
                civilModel, superType, side, insideEdgeOffset, width, startDistance, stopDistance, normalCrossSlope, reference);
        }

        /// <summary>
        /// Gets the hosting SuperElevationNamedEntitySet.
        /// </summary>
        public SuperElevationNamedEntitySet ParentSuperElevationSet
        {
            // Casting with as yields null when NamedEntitySet is null or is a different kind of
            // set. Every parent-section member below then returns its own fallback.
            get
            {
                if (m_superElevationNamedEntitySet == null)
                    m_superElevationNamedEntitySet = NamedEntitySet as SuperElevationNamedEntitySet;

                return m_superElevationNamedEntitySet;
            }
        }

        /// <summary>
        /// Gets the hosting SuperElevationSectionNamedEntity.
        /// </summary>
        public SuperElevationSectionNamedEntity ParentSuperElevationSection
        {
            // Resolved through ParentSuperElevationSectionRule, so it is null whenever this entity
            // is not hosted in a set that has a section rule.
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return null;

                return ParentSuperElevationSectionRule.TargetSuperElevationSection;
            }
        }

        /// <summary>
        /// Gets the hosting SuperElevationSectionNamedEntityRule.
        /// </summary>
        public SuperElevationSectionNamedEntityRule ParentSuperElevationSectionRule
        {
            // Every section-level member of this class goes through this chain: parent set, then
            // section rule. A break anywhere makes all of them return null or 0.
            get
            {
                if (ParentSuperElevationSet == null)
                    return null;

                return ParentSuperElevationSet.ParentSuperElevationSectionRule;
            }
        }

        /// <summary>
        /// Gets the base horizontal.
        /// </summary>
        public LinearEntity2dInPlan BaseHorizontal
        {
            // The section rule's base horizontal is cast to the in-plan type, so this is null when
            // the base is some other LinearEntity2d. Use BaseHorizontal2d for the uncast value.
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return null;

                return ParentSuperElevationSectionRule.BaseHorizontal as LinearEntity2dInPlan;
            }
        }

        /// <summary>
        /// Gets the base horizontal 2d - in any plane.
        /// </summary>
        public LinearEntity2d BaseHorizontal2d
        {
            // Same lookup as BaseHorizontal without the cast, so non-plan bases are returned as
            // well.
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return null;

                return ParentSuperElevationSectionRule.BaseHorizontal;
            }
        }

        /// <summary>
        /// Gets the partial horizontal.
        /// </summary>
        public LinearEntity2dInPlan PartialHorizontal
        {
            // Cast like BaseHorizontal, so a partial horizontal of another 2d type reads as null.
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return null;

                return ParentSuperElevationSectionRule.PartialHorizontal as LinearEntity2dInPlan;
            }
        }

        /// <summary>
        /// Gets the adjusted start distance of this super elevation.
        /// </summary>
        public double AdjustedStartDistance
        {
            // Returns 0 when there is no rule, which cannot be told apart from a real adjusted
            // start of 0. Check Rule first when that matters.
            get
            {
                if (Rule == null)
                    return 0;

                return Rule.AdjustedStartDistance;
            }
        }

        /// <summary>
        /// Gets the distance along the minor of the super elevation rule.
        /// </summary>
        public double StartDistance
        {
            get
            {
                if (Rule == null)
                    return 0;

                return Rule.StartDistance;
            }
        }

        /// <summary>
        /// Gets the adjusted end distance of this super elevation.
        /// </summary>
        public double AdjustedEndDistance
        {
            // Same 0 fallback as AdjustedStartDistance when no rule is present.
            get
            {
                if (Rule == null)
                    return 0;

                return Rule.AdjustedEndDistance;
            }
        }

        /// <summary>
        /// Gets the distance along the minor of the super elevation rule.
        /// </summary>
        public double EndDistance
        {
            get
            {
                if (Rule == null)
                    return 0;

                return Rule.EndDistance;
            }
        }

        /// <summary>
        /// Gets the starting adjusted transition distance of this super elevation.
        /// </summary>
        public double AdjustedSectionStartDistance
        {
            // The four Section* distances describe the hosting section's range, not this line's
            // own rule range. Each returns 0 when the section rule cannot be reached.
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return 0;

                return ParentSuperElevationSectionRule.AdjustedStartDistance;
            }
        }

        /// <summary>
        /// Gets the starting distance along the baseHorizontal for the transition of this super elevation.
        /// </summary>
        public double SectionStartDistance
        {
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return 0;

                return ParentSuperElevationSectionRule.StartDistance;
            }
        }

        /// <summary>
        /// Gets the end adjusted transition distance of this super elevation.
        /// </summary>
        public double AdjustedSectionEndDistance
        {
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return 0;

                return ParentSuperElevationSectionRule.AdjustedEndDistance;
            }
        }

        /// <summary>
        /// Gets the ending distance along the baseHorizontal for the transition of this super elevation.
        /// </summary>
        public double SectionEndDistance
        {
            get
            {
                if (ParentSuperElevationSectionRule == null)
                    return 0;

                return ParentSuperElevationSectionRule.EndDistance;
            }
        }

        /// <summary>
        /// Gets the normal cross slope of the highway in this section.
        /// </summary>
        public SlopeEntry ReferenceNormalCrossSlope
        {
            // Source of NormalCrossSlope. Null here makes NormalCrossSlope read as 0.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceNormalCrossSlope;
            }
        }

        /// <summary>
        /// Gets the super elevation named entity rule.
        /// </summary>
        public SuperElevationNamedEntityRule Rule
        {
            // Lazily copies the holder's object into the cache, cast to
            // SuperElevationNamedEntityRule. If the holder holds something else, the result stays
            // null and is looked up again next time.
            get
            {
                if (m_superElevationNamedEntityRule == null)
                    m_superElevationNamedEntityRule = m_superElevationNamedEntityRuleHolder.ObjectReference as SuperElevationNamedEntityRule;

                return m_superElevationNamedEntityRule;
            }
        }

        /// <summary>
        /// Gets a list of SuperElevationTransitionEntities that represent places where the road transitions from 
        /// normal crown to full super, and so on.
        /// </summary>
        public IList SuperTransitions
        {
            // Unsorted, untyped collection straight from the rule. CopyTransitions indexes into
            // the source line's collection and removes entries from this line's collection through
            // it.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.SuperTransitions;
            }
        }

        /// <summary>
        /// The List of SuperTransitions that are sorted by increasing distance.
        /// </summary>
        public IList<SuperElevationTransitionEntity> SuperTransitionsSortedList
        {
            // Sorted by increasing distance. Naming, XML export and radius lookup all walk this
            // order, so suffixes like _1 depend on it.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.SuperTransitionsSortedList;
            }
        }

        /// <summary>
        /// The List of SuperTransitions that are sorted by increasing distance,
        /// and with invalid super transitions removed.
        /// </summary>
        public List<SuperElevationTransitionEntity> SuperTransitionsSortedCleanList
        {
            // Sorted and stripped of invalid entries. GetTransitionValue and
            // GetNonLinearStrokingList work only from this list.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.SuperTransitionsSortedCleanList;
            }
        }

        /// <summary>
        /// A sorted list of informational records about linear/arc curve sets, which are internally needed
        /// for calculation of transition objects to represent lane rotations in the RoadwayDesigner application.
        /// </summary>
        public List<SuperElevationHelpers.CurveInfo> CurveInfo
        {
            // Indexed by transition CurveSetID in GetRadiusAtTransition.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.CurveInfo;
            }
        }

        /// <summary>
        /// Gets the side of centerline entry.
        /// </summary>
        public OptionEntry<Bentley.RalmeNo.Geometry.Side> SideOfCenterlineEntry
        {
            // Reads and writes pass straight to the rule. With no rule, get returns null and set
            // does nothing.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.SideOfCenterlineEntry;
            }
            set
            {
                if (Rule != null)
                {
                    Rule.SideOfCenterlineEntry = value;
                }
            }
        }

        /// <summary>
        /// Gets the super type entry.
        /// </summary>
        public OptionEntry<SuperElevationType> SuperTypeEntry
        {
            // Same pass-through pattern as SideOfCenterlineEntry, mapped to the rule's SuperType
            // entry.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.SuperType;
            }
            set
            {
                if (Rule != null)
                {
                    Rule.SuperType = value;
                }
            }
        }

        /// <summary>
        /// Returns the side of the road that this super elevation occurs on.
        /// </summary>
        public Bentley.RalmeNo.Geometry.Side SideOfCenterline
        {
            // Defaults to Left when no side entry is available.
            get
            {
                if (SideOfCenterlineEntry == null)
                    return Bentley.RalmeNo.Geometry.Side.Left;
                else
                    return SideOfCenterlineEntry.Value;
            }
        }

        /// <summary>
        /// Returns the type of the super.
        /// </summary>
        public SuperElevationType Type
        {
            // Defaults to Primary when no type entry is available.
            get
            {
                if (SuperTypeEntry == null)
                    return SuperElevationType.Primary;
                else
                    return SuperTypeEntry.Value; 
            }
        }

        /// <summary>
        /// Gets the normal cross slope.
        /// </summary>
        public double NormalCrossSlope
        {
            // Falls back to 0 when no reference slope exists. GetTransitionValue starts from this
            // value and returns it for stations outside any transition.
            get
            {
                if (ReferenceNormalCrossSlope != null)
                    return ReferenceNormalCrossSlope.Value;
                else
                    return 0;
            }
        }

        /// <summary>
        /// Gets the inside edge offset.
        /// </summary>
        public double InsideEdgeOffset
        {
            // Unlike the distance members, the offset and width members fall back to NaN rather
            // than 0 when there is no rule. Callers must test with double.IsNaN, because NaN
            // compares unequal to everything.
            get
            {
                if (Rule == null)
                    return double.NaN;
                
                return Rule.InsideEdgeOffset; 
            }
        }

        /// <summary>
        /// Gets the outside edge offset.
        /// </summary>
        public double OutsideEdgeOffset
        {
            get
            {
                if (Rule == null)
                    return double.NaN;
                
                return Rule.OutsideEdgeOffset;  
            }
        }

        /// <summary>
        /// Gets the width of the transition.
        /// </summary>
        public double Width 
        {
            get
            {
                if (Rule == null)
                    return double.NaN;
                
                return Rule.Width;
            }
        }

        /// <summary>
        /// Copy transitions for a given lane to another. This function is used by the copy and graded start functions.
        /// </summary>
        /// <param name="outsideCurvePoints">The outside transitions in the irregular lane case</param>
        /// <param name="startCurve">Start curve.</param>
        /// <param name="endCurve">End curve.</param>
        /// <param name="bSpecifiedRunout">Specified runout.</param>
        /// <param name="laneInfo">Lane info.</param>
        /// <param name="curveSetID">Curve set ID.</param>
        /// <param name="transitionType">Transition type.</param>
        /// <param name="nonLinearLength">Non-linear curve length</param>
        /// <param name="startInsideLaneRotationWithOutside"> We always start with outside lane rotations, and rotate inside lanes as late as possible, and rotate inside only until it matches the outside at that position (subject to some calc resource failsafes). For the earlier flattening approach, you could set this member true to revert to the earlier way of rotation until reaching your desired slope for inside lanes.</param>
        /// <param name="outsideNormalCrown">The outside transitions' normal cross slope in the irregular lane case</param>
        public void CopyTransitions2(List<SuperElevationTransitionEntity> outsideCurvePoints,bool startCurve, bool endCurve, bool bSpecifiedRunout, SuperElevationHelpers.LaneInfo laneInfo, int curveSetID, OptionEntry<SuperElevationTransitionType> transitionType, double nonLinearLength, bool startInsideLaneRotationWithOutside, double outsideNormalCrown)
        {
            // The outside lane's normal crown slope, used both to classify the crown as irregular
            // and to compare with this lane's normal slope.
            double currentOutsideNormalCrown = outsideNormalCrown;
            // Stays 0 if the outside list has no FullSuper point.
            double firstFullSuperRate = 0;

            bool irregularOutsideCrown = false;
            // Every index arithmetic below (i + 1, i - 1, last index) is bounded by this count.
            int outsidePointCount = outsideCurvePoints.Count;

            bool got = false;

            // Takes the cross slope of the first FullSuper point only. The loop breaks right after
            // the first match.
            for (int i = 0; i < outsidePointCount; i++)
            {
                if (outsideCurvePoints[i].RDPointType == RDSuperPointType.FullSuper)
                {
                    firstFullSuperRate = outsideCurvePoints[i].CrossSlope;
                    got = true;
                }
                if (got)
                    break;
            }

            // The crown is irregular when the first full super rate and the outside normal crown
            // have strictly opposite signs. Example: crown -0.02 and full super 0.06 give -0.0012
            // < 0, so it is irregular. If either value is 0 the product is 0 and it counts as
            // regular.
            if (firstFullSuperRate * currentOutsideNormalCrown < 0)
            {
                irregularOutsideCrown = true;
            }

            //This method copies a given set of outside lane transitions into the transition collection of this destination (usually the source section is transformed before the call to copy transitions.)
            RDSuperPointType prev = RDSuperPointType.StartPoint;
            // Last transition added by this call. It is used to skip a point that would repeat the
            // previous one's distance and slope.
            SuperElevationTransitionEntity lastTransition = null;

            // Each outside point is classified by its RDPointType, may produce one new point on
            // this lane, and updates prev, which tracks whether the walk is entering or leaving
            // the superelevated range.
            for (int i = 0; i  < outsidePointCount; i++)
            {
                // Per-point outputs: whether to add a point, where and at what slope, with lt and
                // gt as optional constraint partners in the outside list.
                bool write = false;
                double distance = 0;
                double slope = 0;
                RDSuperPointType curPointType = RDSuperPointType.UndefinedType;
                // This lane's normal slope, with its sign flipped when the lane's side matches its
                // pivot edge. Example: NormalCrossSlope 0.02 with Side Left and Pivot LeftEdge
                // gives -0.02. With Pivot RightEdge it stays 0.02.
                double insideNCS = ((laneInfo.Side == Geometry.Side.Left && laneInfo.Pivot == PivotEdgeType.LeftEdge) || (laneInfo.Side == Geometry.Side.Right && laneInfo.Pivot == PivotEdgeType.RightEdge)) ? -(laneInfo.NormalCrossSlope) : laneInfo.NormalCrossSlope;
                SuperElevationTransitionEntity outsideTransition = outsideCurvePoints[i];
                SuperElevationTransitionEntity lt = null;
                SuperElevationTransitionEntity gt = null;

                // Normal crown points are handled here only when they are not planar overlap
                // adjustments. Planar ones match no branch and add nothing.
                if (outsideTransition.RDPointType == RDSuperPointType.NormalCrown && !(outsideTransition.OverlapAdjustmentType == SuperElevationOverlapAdjustmentType.Planar))
                {
                    // Default result for a normal crown: this lane keeps its own normal slope.
                    curPointType = RDSuperPointType.NormalCrown;
                    slope = insideNCS;

                    // prev becomes NormalCrownIn at the first normal crown after the start. A
                    // later normal crown stays In only if prev was already In. Otherwise the walk
                    // is on the way out.
                    if (prev == RDSuperPointType.StartPoint)
                        prev = RDSuperPointType.NormalCrownIn;
                    else if (prev != RDSuperPointType.NormalCrownIn)
                        prev = RDSuperPointType.NormalCrownOut;

                    // The first point of a starting curve, the last point of an ending curve, or
                    // any point when inside lanes rotate with the outside lane, is placed at the
                    // outside point's own station. No lt is set, so no constraint is attached
                    // later.
                    if (((i == 0 && startCurve) || (i == outsidePointCount - 1 && endCurve)) || startInsideLaneRotationWithOutside)
                    {
                        write = true;
                        distance = outsideTransition.Distance;
                        
                    }
                    else if (laneInfo.Pivot == outsideTransition.PivotEdge.Value)
                    {
                        // When the outside crown already equals this lane's slope or the first
                        // full super rate, no rotation is needed to reach it. The point goes at
                        // the outside station, and lt makes a zero-offset distance constraint
                        // later.
                        if (ComparisonHelpers.SlopesNearEqual(currentOutsideNormalCrown, insideNCS) || ComparisonHelpers.SlopesNearEqual(currentOutsideNormalCrown, firstFullSuperRate))
                        {
                            distance = outsideTransition.Distance;
                            write = true;
                            curPointType = RDSuperPointType.NormalCrown;
                            lt = outsideTransition;
                        }
                        else
                        {
                            // sign aligns outside slopes with the direction of insideNCS before
                            // comparing them. It is -1 for an irregular crown that is positive, or
                            // for a regular crown whose first full super is negative.
                            double sign = 1;

                            // Irregular lane locate here
                            if ((irregularOutsideCrown && currentOutsideNormalCrown > 0) || (!irregularOutsideCrown && firstFullSuperRate < 0))
                            {
                                sign = -1.0;
                            }

                            // Entering the curve: search forward for the first outside point whose
                            // signed slope reaches insideNCS. The search stops at the first
                            // FullSuper or at the second-to-last index.
                            if (prev == RDSuperPointType.NormalCrownIn || prev == RDSuperPointType.StartPoint)
                            {
                                int j = i + 1;
                                SuperElevationTransitionEntity last = outsideTransition;

                                do
                                {
                                    gt = outsideCurvePoints[j];

                                    if (gt.CrossSlope*sign >= insideNCS)
                                    {
                                        write = true;
                                        break;
                                    }

                                    last = gt;
                                    j++;
                                } while (gt.RDPointType != RDSuperPointType.FullSuper && j < outsidePointCount - 1);

                                if (write)
                                {
                                    // Linear interpolation between last and gt. Example: last at
                                    // 100 with -0.02, gt at 150 with 0.03 gives a rate of 0.001
                                    // per unit. For insideNCS 0 the offset is 20, so the point
                                    // lands at 120.
                                    double temp = (gt.CrossSlope - last.CrossSlope) / (gt.Distance - last.Distance);
                                    double deltaDistance = (insideNCS - last.CrossSlope) / temp;

                                    distance = last.Distance + deltaDistance;
                                    // lt and gt now bracket the computed station and later become
                                    // a vector-slope constraint pair.
                                    lt = last;
                                }
                            }
                            else
                            {
                                // Leaving the curve: search backward from the previous point for
                                // one whose signed slope reaches insideNCS, stopping at a
                                // FullSuper or at index 0.
                                int j = i - 1;
                                SuperElevationTransitionEntity last = outsideTransition;

                                do
                                {
                                    lt = outsideCurvePoints[j];
                                    double temp1 = lt.CrossSlope*sign;
                                    if (temp1 >= insideNCS)
                                    {
                                        write = true;
                                        break;
                                    }

                                    last = lt;
                                    j--;
                                } while (lt.RDPointType != RDSuperPointType.FullSuper && j >= 0);

                                if (write)
                                {
                                    // Same interpolation as the forward case, with lt as the found
                                    // point and last as the point just after it. gt is set to last
                                    // so the pair brackets the station.
                                    double temp = (lt.CrossSlope - last.CrossSlope)/(lt.Distance - last.Distance);
                                    double deltaDistance = (insideNCS - last.CrossSlope)/temp;

                                    distance = last.Distance + deltaDistance;
                                    gt = last;
                                }
                            }
                        }

                        // Any station found above is written with this lane's normal slope.
                        if (write)
                        {
                            slope = insideNCS;
                            curPointType = RDSuperPointType.NormalCrown;
                        }
                    }


                }
                else if (outsideTransition.RDPointType == RDSuperPointType.SuperRunoff)
                {
                    // A runoff seen before anything past normal crown marks the way in. Otherwise
                    // it marks the way out.
                    if (prev == RDSuperPointType.NormalCrownIn || prev == RDSuperPointType.StartPoint)
                    {
                        prev = RDSuperPointType.SuperRunoffIn;
                    }
                    else
                    {
                        prev = RDSuperPointType.SuperRunoffOut;
                    }

                    // Runoff is copied only for a same-pivot lane under an irregular outside crown
                    // whose normal slope has the same sign as the outside crown. It then keeps the
                    // outside station and slope, and a zero distance offset is attached later.
                    if (outsideTransition.PivotEdge.Value == laneInfo.Pivot && irregularOutsideCrown && insideNCS*currentOutsideNormalCrown > 0)
                    {
                        write = true;
                        distance = outsideTransition.Distance;
                        slope = outsideTransition.CrossSlope;
                        curPointType = RDSuperPointType.SuperRunoff;
                    }
                }
                else if (outsideTransition.RDPointType == RDSuperPointType.ReverseCrown)
                {
                    // Reverse crown counts as entering if nothing beyond normal crown or runoff on
                    // the way in has been seen yet.
                    if (prev == RDSuperPointType.NormalCrownIn || prev == RDSuperPointType.SuperRunoffIn || prev == RDSuperPointType.StartPoint)
                    {
                        prev = RDSuperPointType.ReverseCrownIn;
                    }
                    else
                    {
                        prev = RDSuperPointType.ReverseCrownOut;
                    }

                    // On the same pivot with matching crown signs, the lane reverses its own
                    // slope. Otherwise it only returns to its normal slope, typed as NormalCrown.
                    if (outsideTransition.PivotEdge.Value == laneInfo.Pivot && insideNCS*currentOutsideNormalCrown > 0)
                    {
                        slope = -insideNCS;
                        curPointType = RDSuperPointType.ReverseCrown;
                    }
                    else
                    {
                        slope = insideNCS;
                        curPointType = RDSuperPointType.NormalCrown;
                    }

                    // When inside lanes rotate with the outside lane, a plain normal-crown result
                    // needs nothing extra. Only true reverse crowns are processed then.
                    if (curPointType == RDSuperPointType.ReverseCrown || !startInsideLaneRotationWithOutside)
                    {
                        // When the lane's slope magnitude equals the outside crown's, the reverse
                        // point sits exactly at the outside station.
                        if (ComparisonHelpers.SlopesNearEqual(Math.Abs(insideNCS), Math.Abs(currentOutsideNormalCrown)))
                        {
                            write = true;
                            distance = outsideTransition.Distance;
                            lt = outsideTransition;
                        }

                        else if (Math.Abs(insideNCS) < Math.Abs(currentOutsideNormalCrown))
                        {
                            // sign follows the outside point's slope, so signed slopes rise toward
                            // it. The target is the lane slope negated into that frame.
                            double sign = outsideTransition.CrossSlope > 0 ? 1 : -1;
                            double temp2 = -sign * insideNCS;

                            if (prev == RDSuperPointType.ReverseCrownIn)
                            {
                                int j = i - 1;

                                // With no earlier point, the outside station is used, with the
                                // outside slope made positive by sign.
                                if (j < 0)
                                {
                                    distance = outsideTransition.Distance;
                                    slope = outsideTransition.CrossSlope*sign;
                                    write = true;

                                }
                                else {
                                    SuperElevationTransitionEntity ptrLastTransition = outsideCurvePoints[j];
                                    SuperElevationTransitionEntity ptrCurTransition = outsideTransition;

                                    if (ptrLastTransition != null)
                                    {
                                        double firstPointCrossSlope = ptrLastTransition.CrossSlope*sign;
                                        double secondPointCrossSlope = ptrCurTransition.CrossSlope*sign;

                                        // Interpolates only when the signed slope rises from the
                                        // previous point to this one. Example: -0.02 at 200 to
                                        // 0.01 at 220 is 0.0015 per unit. A target of -0.015 gives
                                        // an offset of 3.33, so the station is 203.33.
                                        if (firstPointCrossSlope < secondPointCrossSlope)
                                        {
                                            write = true;
                                            double temp1 = (secondPointCrossSlope - firstPointCrossSlope)/(ptrCurTransition.Distance - ptrLastTransition.Distance);
                                            double deltaDistance = (temp2 - firstPointCrossSlope)/temp1;

                                            distance = ptrLastTransition.Distance + deltaDistance;

                                            // For a reverse crown, the two points become a
                                            // vector-slope pair. For a normal crown, only lt is
                                            // set, which later gives a distance offset.
                                            lt = ptrCurTransition;
                                            if (curPointType == RDSuperPointType.ReverseCrown)
                                                gt = ptrLastTransition;

                                        }

                                    }
                                }
                            }

                            else
                            {
                                int j = i + 1;

                                // With no later point, the outside station is used, with the
                                // signed outside slope.
                                if (j >= outsidePointCount)
                                {
                                    distance = outsideTransition.Distance;
                                    slope = outsideTransition.CrossSlope*sign;
                                    write = true;
                                }

                                else
                                {
                                    SuperElevationTransitionEntity ptrLastTransition = outsideTransition;
                                    SuperElevationTransitionEntity ptrCurTransition = outsideCurvePoints[j];
                                    if (ptrCurTransition != null)
                                    {
                                        double firstPointCrossSlope = ptrLastTransition.CrossSlope*sign;
                                        double secondPointCrossSlope = ptrCurTransition.CrossSlope*sign;

                                        // On the way out the signed slope must fall from this
                                        // point to the next before interpolating between them.
                                        if (secondPointCrossSlope < firstPointCrossSlope)
                                        {
                                            write = true;
                                            double temp1 = (secondPointCrossSlope - firstPointCrossSlope)/(ptrCurTransition.Distance - ptrLastTransition.Distance);
                                            double deltaDistance = (temp2 - firstPointCrossSlope)/temp1;

                                            distance = ptrLastTransition.Distance + deltaDistance;
                                            lt = ptrLastTransition;
                                            if (curPointType == RDSuperPointType.ReverseCrown)
                                                gt = ptrCurTransition;
                                        }
                                    }
                                }
                            }
                        }
                        else if (Math.Abs(insideNCS) < Math.Abs(firstFullSuperRate))
                        {
                            double sign = outsideTransition.CrossSlope > 0 ? 1 : -1;
                            // The target is the magnitude of the lane slope, measured in the frame
                            // where the outside point's slope is positive.
                            double temp2 = Math.Abs(insideNCS);

                            if (prev == RDSuperPointType.ReverseCrownIn)
                            {
                                int j = i + 1;

                                SuperElevationTransitionEntity ptrLastTransition = null;
                                SuperElevationTransitionEntity ptrCurTransition = null;

                                // The forward neighbour exists only if this is not the last
                                // outside point. Without it nothing is written.
                                if (j < outsidePointCount)
                                {
                                    ptrCurTransition = outsideCurvePoints[j];
                                    ptrLastTransition = outsideTransition;
                                }
                                if (ptrCurTransition != null)
                                {
                                    double firstPointCrossSlope = ptrLastTransition.CrossSlope*sign;
                                    double secondPointCrossSlope = ptrCurTransition.CrossSlope*sign;

                                    // Interpolates only when the signed slope rises toward the
                                    // next point, and brackets the station with this point and the
                                    // next.
                                    if (secondPointCrossSlope > firstPointCrossSlope)
                                    {
                                        write = true;
                                        double temp1 = (secondPointCrossSlope - firstPointCrossSlope)/(ptrCurTransition.Distance - ptrLastTransition.Distance);
                                        double deltaDistance = (temp2 - firstPointCrossSlope)/temp1;

                                        distance = ptrLastTransition.Distance + deltaDistance;
                                        lt = ptrLastTransition;
                                        gt = ptrCurTransition;
                                    }
                                }
                            }
                            else
                            {
                                int j = i - 1;

                                SuperElevationTransitionEntity ptrLastTransition = null;
                                SuperElevationTransitionEntity ptrCurTransition = null;

                                // On the way out the previous outside point is the partner.
                                if (j >= 0)
                                {
                                    ptrCurTransition = outsideCurvePoints[j];
                                    ptrLastTransition = outsideTransition;
                                }
                                if (ptrCurTransition != null)
                                {
                                    double firstPointCrossSlope = ptrCurTransition.CrossSlope*sign;
                                    double secondPointCrossSlope = ptrLastTransition.CrossSlope*sign;

                                    // Needs the earlier point's signed slope to exceed this one's.
                                    // The station is measured forward from the earlier point.
                                    if (firstPointCrossSlope > secondPointCrossSlope)
                                    {
                                        write = true;
                                        double temp1 = (secondPointCrossSlope - firstPointCrossSlope)/(ptrLastTransition.Distance - ptrCurTransition.Distance);
                                        double deltaDistance = (temp2 - firstPointCrossSlope)/temp1;

                                        distance = ptrCurTransition.Distance + deltaDistance;

                                        lt = ptrCurTransition;
                                        gt = ptrLastTransition;
                                    }
                                }
                            }
                        }
                    }
                }
                else if (outsideTransition.RDPointType == RDSuperPointType.FullSuper)
                {
                    // A full super before any In-state marker other than start counts as entering.
                    // Any later one counts as leaving.
                    if (prev == RDSuperPointType.NormalCrownIn || prev == RDSuperPointType.SuperRunoffIn || prev == RDSuperPointType.ReverseCrownIn || prev == RDSuperPointType.StartPoint)
                    {
                        prev = RDSuperPointType.FullSuperIn;
                    }
                    else
                    {
                        prev = RDSuperPointType.FullSuperOut;
                    }
                    // Full super points are written by default. The checks below may cancel that.
                    write = true;
                    curPointType = RDSuperPointType.FullSuper;

                    // An outside full super equal to its own normal crown leaves this lane at its
                    // normal slope.
                    if (ComparisonHelpers.SlopesNearEqual(outsideTransition.CrossSlope, currentOutsideNormalCrown))
                    {
                        write = true;
                        slope = insideNCS;
                    }
                    else if (outsideTransition.PivotEdge.Value == laneInfo.Pivot)
                    {
                        // Same pivot: skips the point when the lane's normal slope is already
                        // steeper in the same direction than the outside full super. Otherwise it
                        // copies the outside slope.
                        if ((outsideTransition.CrossSlope > 0 && insideNCS > outsideTransition.CrossSlope) ||
                            (outsideTransition.CrossSlope < 0 && insideNCS < outsideTransition.CrossSlope))
                        {
                            write = false;
                        }
                        else
                        {
                            slope = outsideTransition.CrossSlope;
                        }
                    }
                    else
                    {
                        // Other pivot: the same test against the lane slope mirrored. Otherwise it
                        // takes the negated outside slope.
                        if ((outsideTransition.CrossSlope > 0 && -insideNCS > outsideTransition.CrossSlope) ||
                            (outsideTransition.CrossSlope < 0 && -insideNCS < outsideTransition.CrossSlope))
                        {
                            write = false;
                        }
                        else
                        {
                            slope = -outsideTransition.CrossSlope;
                        }
                    }

                    distance = outsideTransition.Distance;
                }
                else if (outsideTransition.RDPointType == RDSuperPointType.StartPoint || outsideTransition.RDPointType == RDSuperPointType.EndPoint)
                {
                    // Start and end points are always written at the outside station, with the
                    // slope negated when this lane pivots on the other edge.
                    if (laneInfo.Pivot == outsideTransition.PivotEdge.Value)
                    {
                        slope = outsideTransition.CrossSlope;
                    }
                    else
                    {
                        slope = -outsideTransition.CrossSlope;
                    }

                    distance = outsideTransition.Distance;
                    curPointType = outsideTransition.RDPointType;
                    write = true;
                }

                if (write)
                {
                    // Skips a point that repeats both the distance and the slope of the last point
                    // this call added.
                    if ((lastTransition == null || !ComparisonHelpers.DistancesNearEqual(distance, lastTransition.Distance) || !ComparisonHelpers.SlopesNearEqual(slope, lastTransition.CrossSlope)))
                    {
                        OptionEntry<PivotEdgeType> pivotEdgeType = new OptionEntry<PivotEdgeType>(laneInfo.Pivot);
                        OptionEntry<RDSuperPointType> superPointType = new OptionEntry<RDSuperPointType>(curPointType);

                        // Delegates to the rule. The new point inherits the curve set, the
                        // customization flag and the overlap adjustment type from the outside
                        // point it came from.
                        SuperElevationTransitionEntity newTransition = AddSuperTransition(new DistanceAlongEntry(distance, 4), new SlopeEntry(slope), pivotEdgeType, transitionType, superPointType, nonLinearLength, true);
                        newTransition.CurveSetID = outsideTransition.CurveSetID;
                        newTransition.AdjustedForCustomization = outsideTransition.AdjustedForCustomization;
                        newTransition.OverlapAdjustmentType = outsideTransition.OverlapAdjustmentType;

                        lastTransition = newTransition;

                        OptionEntry<SuperElevationDistanceConstraintType> distOffType = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.DistanceOffset);
                        OptionEntry<SuperElevationDistanceConstraintType> vectorSlopeType = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.VectorSlope);
                        OptionEntry<SuperElevationSlopeConstraintType> crossSlopeType = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.CrossSlope);
                        OptionEntry<SuperElevationSlopeConstraintType> mirrorCrossSlopeType = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.MirrorCrossSlope);


                        // Full super points that differ from the lane's normal slope, and all
                        // runoff points, are tied to the outside station by a zero distance
                        // offset.
                        if (((curPointType == RDSuperPointType.FullSuper) && !ComparisonHelpers.SlopesNearEqual(slope, insideNCS)) || curPointType == RDSuperPointType.SuperRunoff)
                        {

                            newTransition.SetDistanceConstraint(distOffType, outsideTransition, null, new DoubleEntry(0));
                            if (curPointType == RDSuperPointType.FullSuper)
                            {
                                // Same-sign slopes (including zero) follow the outside slope
                                // directly. Opposite signs mirror it.
                                if (newTransition.CrossSlope * outsideTransition.CrossSlope >= 0)
                                {
                                    newTransition.SetSlopeConstraint(crossSlopeType, null, outsideTransition, null);
                                }
                                else
                                {
                                    newTransition.SetSlopeConstraint(mirrorCrossSlopeType, null, outsideTransition, null);
                                }
                            }
                        }

                        else if (curPointType == RDSuperPointType.NormalCrown && lt != null)
                        {
                            if (gt == null)
                            {
                                newTransition.SetDistanceConstraint(distOffType, lt, null, new DoubleEntry(newTransition.Distance - lt.Distance));
                            }
                            else
                            {
                                newTransition.SetDistanceConstraint(vectorSlopeType, lt, gt, new DoubleEntry(0));
                            }
                        }
                        else if (curPointType == RDSuperPointType.ReverseCrown && lt != null)
                        {
                            // Reverse crown constraints: vector slope when bracketed, otherwise a
                            // zero offset from the single partner.
                            if (gt != null)
                            {
                                newTransition.SetDistanceConstraint(vectorSlopeType, lt, gt, new DoubleEntry(0));
                            }
                            else
                            {
                                newTransition.SetDistanceConstraint(distOffType, lt, null, new DoubleEntry(0));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copy transitions from a given control line to another control line.
        /// This function is used by the copy and graded start functions.
        /// Copying the transitions out of a chain control line will move it.  Copying
        /// them out of a horizontal alignment control line will do a slope constrained copy.
        /// </summary>
        /// <param name="pCtrlLine">The control line from which the control line will be copied</param>
        /// <param name="bSpecifiedRunout">A flag that indicates whether to create a linear runout using a specified length</param>
        /// A slope-constrained copy is also executed when the Chain Specified check box is selected.
        /// <param name="curveSetID">A control line can have multiple segments separated by linear segments. Each of these
        /// non-linear segments must be copied separately. These are identified using the curve set ID.</param>
        /// <param name="laneInfo">Used when a lane rotation is copied to another lane.</param>
        /// <param name="transitionType">The type of super elevation transition.</param>
        /// <param name="nonLinearLength">When the transition type is parabolic, this is the length of the parabolic curve.</param>
        /// <param name="startInsideLaneRotationWithOutside">
        /// We will always start with outside lane rotations, and rotate inside lanes as late as possible, 
        /// and rotate inside only until it matches the outside at that position (subject to some calc resource failsafes).  </param>
        public void CopyTransitions(SuperElevationNamedEntity pCtrlLine, bool bSpecifiedRunout, SuperElevationHelpers.LaneInfo laneInfo, int curveSetID, OptionEntry<SuperElevationTransitionType> transitionType, double nonLinearLength, bool startInsideLaneRotationWithOutside)
        {
            // Finds the first source transition in the requested curve set. pos counts the
            // transitions before it, except for curve set 1, which always scans from index 0.
            // Example: a match at index 3 for set 2 gives pos 3.
            SuperElevationTransitionEntity srcSuperTrans = null;
            int pos = 0;

            foreach (SuperElevationTransitionEntity curTransition in pCtrlLine.SuperTransitions)
            {
                if (curTransition.CurveSetID == curveSetID)
                {
                    srcSuperTrans = curTransition;
                    break;
                }
                else
                {
                    if (curveSetID != 1)
                        pos++;
                }
            }

            // A curve set with no transitions on the source line copies nothing.
            if (srcSuperTrans == null) {
                return;
            }

            // +1 when the source line pivots on the same edge as this lane, -1 otherwise. It
            // multiplies copied slopes and flips interpolation offsets.
            double side = srcSuperTrans.PivotEdge.Value == laneInfo.Pivot ? 1 : -1;

            // The current cross slope that we are going to match.
            double currentCrossSlope = 0;
            // Same sign rule as in CopyTransitions2: negated when the lane's side and pivot edge
            // are on the same side.
            double insideNCS = ((laneInfo.Side == Side.Left && laneInfo.Pivot == PivotEdgeType.LeftEdge) ||
                                                    (laneInfo.Side == Side.Right && laneInfo.Pivot == PivotEdgeType.RightEdge)) ? -(laneInfo.NormalCrossSlope) : laneInfo.NormalCrossSlope;

            // Transform all transitions to new location
            for (int j = pos; j < pCtrlLine.SuperTransitions.Count; j++)
            {
                bool write = false;

                SuperElevationTransitionEntity superTransition = pCtrlLine.SuperTransitions[j] as SuperElevationTransitionEntity;

                // A point qualifies by curve set or by lying at the section's start or end
                // station.
                if (superTransition.CurveSetID == curveSetID ||
                    (ComparisonHelpers.StationsNearEqual(pCtrlLine.ParentSuperElevationSection.StartDistance, superTransition.Distance)) ||
                    (ComparisonHelpers.StationsNearEqual(pCtrlLine.ParentSuperElevationSection.EndDistance, superTransition.Distance))
                )
                {
                    write = true;
                    // The flag is true only for StartPoint and EndPoint types. Those points are
                    // forced back on at the end of the filtering.
                    bool isSpecifiedRunout = superTransition.PointType.Value == RDSuperPointType.StartPoint
                        || superTransition.PointType.Value == RDSuperPointType.EndPoint;

                    if (superTransition.PointType.Value == RDSuperPointType.NormalCrown)
                    {
                        currentCrossSlope = superTransition.CrossSlope;
                    }

                    // A non-normal-crown point whose slope exactly equals the source's normal
                    // slope is filtered out. This is an exact comparison, not a near-equality
                    // test.
                    if (superTransition.PointType.Value != RDSuperPointType.NormalCrown && superTransition.CrossSlope == pCtrlLine.NormalCrossSlope)
                    {
                        write = false;
                    }
                    else if (superTransition.PointType.Value == RDSuperPointType.SuperRunoff && side > 0 && bSpecifiedRunout)
                    {
                        if (currentCrossSlope * insideNCS < 0)
                        {
                            // Write a runoff point if this is false.  If we're trying to do a runoff opposite normal crown, it has to write.
                            write = false;
                        }
                        else
                        {
                            // In the normal crown case, we don't want to write the runoff even if we're specifying runoffs.
                            write = true;
                        }
                    }
                    else if (superTransition.PointType.Value == RDSuperPointType.ReverseCrown && side < 0)
                    {
                        // Reverse crowns on the opposite pivot are dropped here. The reverse crown
                        // block below may turn them back on.
                        write = false;
                    }
                    // A non-first super that doesn't have runoff specified doesn't get copied.
                    else if (j != 0 && superTransition.CrossSlope * insideNCS >= 0)
                    {
                        write = false;
                    }

                    // Ignore reverse adjacent to super runoff.
                    bool bIgnore = false;

                    // A real reverse crown always writes with specified runout. Otherwise it
                    // writes only as the last point, or after a reverse crown from a different
                    // curve set. bIgnore then makes it copy in place.
                    if (superTransition.PointType.Value == RDSuperPointType.ReverseCrown && superTransition.CrossSlope != pCtrlLine.NormalCrossSlope)
                    {
                        if (bSpecifiedRunout)
                        {
                            write = true;
                        }
                        else
                        {
                            if (j == pCtrlLine.SuperTransitions.Count - 1)
                            {
                                write = true;
                                bIgnore = true;
                            }

                            if (j > 0 && write == false)
                            {
                                SuperElevationTransitionEntity prevTransition = pCtrlLine.SuperTransitions[j - 1] as SuperElevationTransitionEntity;

                                // if the previous point is reverse crown, and its curve set id and the current point's curveset id are different, we should write now.
                                if (prevTransition != null && prevTransition.RDPointType == RDSuperPointType.ReverseCrown && prevTransition.CurveSetID != superTransition.CurveSetID)
                                {
                                    write = true;
                                    bIgnore = true;
                                }
                            }
                        }
                    }

                    bool special = false;

                    // special marks a full super with the same sign as side*insideNCS but smaller
                    // magnitude. Example: side 1, insideNCS -0.03, slope -0.02. Its slope is later
                    // replaced by the lane slope.
                    if (superTransition.PointType.Value == RDSuperPointType.FullSuper)
                    {
                        double d0 = side * insideNCS;
                        double d1 = superTransition.CrossSlope;

                        // Don't write these points if there are any conflicting points in the middle of this range.

                        if (d1 * d0 > 0 && Math.Abs(d0) > Math.Abs(d1) && Math.Abs(d0) != Math.Abs(d1))
                        {
                            special = true;
                        }
                    }

                    // Start and end points are always written, whatever the filters above decided.
                    if (!write && isSpecifiedRunout)
                        write = true;

                    // Normal crown points enter even when filtered, because their interpolated
                    // position is still needed.
                    if (write || superTransition.PointType.Value == RDSuperPointType.NormalCrown)
                    {
                        write = true;

                        #region case1
                        double distance = 0;
                        double slope = 0;
                        RDSuperPointType cType = RDSuperPointType.NormalCrown;
                        SuperElevationTransitionEntity lt = null;
                        SuperElevationTransitionEntity gt = null;
                        int ltPosn = 0;
                        int gtPosn = 0;
                        SuperElevationTransitionEntity ptrLastTransition = null;
                        double deltaDistance = 0.0;

                        // Copies the reverse crown in place, scaled by side. On the other pivot it
                        // becomes a normal crown for this lane.
                        if (superTransition.PointType.Value == RDSuperPointType.ReverseCrown && (bSpecifiedRunout || bIgnore))
                        {
                            distance = superTransition.Distance;
                            slope = superTransition.CrossSlope * side;
                            cType = (side < 0) ? RDSuperPointType.NormalCrown : RDSuperPointType.ReverseCrown;
                        }
                        else if (superTransition.CurveSetID == 0 && !isSpecifiedRunout)    // Better way to match the outside lane configuration ?
                        {
                            distance = superTransition.Distance;
                            slope = insideNCS;
                            cType = RDSuperPointType.NormalCrown;
                        }
                        else if (superTransition.PointType.Value == RDSuperPointType.NormalCrown && startInsideLaneRotationWithOutside && superTransition.OverlapAdjustmentType == SuperElevationOverlapAdjustmentType.None)
                        {
                            distance = superTransition.Distance;
                            slope = insideNCS;
                            cType = RDSuperPointType.NormalCrown;
                            ptrLastTransition = superTransition;
                        }
                        else    // Interpolate the distance and slope for cases in which super runoff or normal crown are encountered.
                        {
                            int m;
                            bool bInterpolated = false;

                            // Planar overlap points skip interpolation and fall through to the
                            // !bInterpolated handling.
                            if (superTransition.OverlapAdjustmentType != SuperElevationOverlapAdjustmentType.Planar)
                            {
                                if (superTransition.PointType.Value == RDSuperPointType.NormalCrown ||
                                    superTransition.PointType.Value == RDSuperPointType.ReverseCrown
                                    )
                                {
                                    bInterpolated = true;
                                    bool bFound = false;

                                    // gt becomes the nearest later point that is not a
                                    // NormalCrown, or the last point if all later ones are, and
                                    // gtPosn records its index.
                                    if (j < pCtrlLine.SuperTransitions.Count - 1)
                                    {
                                        m = j;

                                        do
                                        {
                                            gt = pCtrlLine.SuperTransitions[m + 1] as SuperElevationTransitionEntity;

                                            gtPosn = m + 1;

                                            ++m;
                                        } while (gt.RDPointType == RDSuperPointType.NormalCrown && m < pCtrlLine.SuperTransitions.Count - 1);
                                    }

                                    // lt is found the same way looking backward, ending at index 0
                                    // at the latest.
                                    if (j > 0)
                                    {
                                        m = j;

                                        do
                                        {
                                            lt = pCtrlLine.SuperTransitions[m - 1] as SuperElevationTransitionEntity;

                                            ltPosn = m - 1;

                                            --m;
                                        } while (lt.RDPointType == RDSuperPointType.NormalCrown && m > 0);
                                    }

                                    // The forward neighbour is used when it is a runoff or full
                                    // super, or when there is no backward neighbour.
                                    if (gt != null)
                                    {
                                        if (gt.PointType.Value == RDSuperPointType.SuperRunoff
                                            || gt.PointType.Value == RDSuperPointType.FullSuper
                                            || lt == null)
                                        {
                                            bFound = true;

                                            // Specifed runoff in a slope constrained copy, so there'll be linear runoff added.
                                            if (bSpecifiedRunout && ComparisonHelpers.SlopesNearEqual(superTransition.CrossSlope,
                                                ((superTransition.PointType.Value == RDSuperPointType.ReverseCrown) ? (-1.0 * insideNCS) : (1.0 * insideNCS))))
                                            {
                                                distance = superTransition.Distance;
                                            }
                                            else
                                            {
                                                SuperElevationTransitionEntity nextSuperTransition = null;
                                                // A runoff followed by a reverse crown moves the
                                                // point to that reverse crown's station. The slope
                                                // is left alone so the runoff segment is not broken.
                                                if (gt.RDPointType == RDSuperPointType.SuperRunoff) // If we're adding a runoff, adjust the insertion offset accordingly.
                                                {
                                                    if ((gtPosn + 1) < pCtrlLine.SuperTransitions.Count)
                                                    {
                                                        nextSuperTransition = pCtrlLine.SuperTransitions[gtPosn + 1] as SuperElevationTransitionEntity;
                                                    }
                                                    if (nextSuperTransition != null && nextSuperTransition.RDPointType == RDSuperPointType.ReverseCrown)
                                                    {
                                                        distance = nextSuperTransition.Distance;
                                                        ptrLastTransition = nextSuperTransition;
                                                        // We don't adjust the slope constraint at all here, because we don't want to break the runoff.
                                                    }
                                                    else
                                                    {
                                                        nextSuperTransition = null;
                                                    }
                                                }
                                                if (nextSuperTransition == null)
                                                {
                                                    // Interpolates only across a non-zero span. If the
                                                    // source and gt share a station, the point stays at
                                                    // the source station.
                                                    if (!ComparisonHelpers.DistancesNearEqual(gt.Distance, superTransition.Distance))
                                                    {
                                                        double temp = ((double)gt.CrossSlope - (double)superTransition.CrossSlope) / ((double)gt.Distance - (double)superTransition.Distance);
                                                        if (!ComparisonHelpers.SlopesNearEqual(temp, 0))
                                                        {
                                                            // Example: source at 100 with -0.02, gt at 150 with
                                                            // 0.04, side 1, insideNCS -0.01. The rate is 0.0012,
                                                            // and (0.04 + 0.01) / 0.0012 gives 41.67.
                                                            deltaDistance = ((double)gt.CrossSlope * side - ((superTransition.PointType.Value == RDSuperPointType.ReverseCrown) ? (-1.0) : (1.0)) * ((double)insideNCS)) / temp;
                                                        }
                                                        else {
                                                            deltaDistance = 0;
                                                        }
                                                        // The offset is made positive, then flipped for the
                                                        // other pivot, and flipped again when the source
                                                        // slope (negated for reverse crown) has the opposite
                                                        // sign to the lane slope or is zero.
                                                        if (deltaDistance < 0)
                                                            deltaDistance = -deltaDistance;
                                                        if (side < 0)
                                                            deltaDistance = -deltaDistance;
                                                        if ((((double)superTransition.CrossSlope * ((superTransition.PointType.Value == RDSuperPointType.ReverseCrown) ? (-1.0) : (1.0))) * insideNCS <= 0))
                                                        {
                                                            deltaDistance = -deltaDistance;
                                                        }
                                                        // Measured back from gt. In the example 150 - 41.67
                                                        // = 108.33, where the straight line from -0.02
                                                        // reaches -0.01.
                                                        distance = gt.Distance - deltaDistance;
                                                    }
                                                    else
                                                    {
                                                        distance = superTransition.Distance;
                                                    }
                                                    ptrLastTransition = gt;
                                                }
                                            }
                                        }
                                    }

                                    // No usable forward neighbour, so the backward neighbour lt
                                    // supplies the interpolation.
                                    if (!bFound)
                                    {
                                        // This is to match the current outside lane configuration behavior when runoffs are specified.
                                        if (bSpecifiedRunout && ComparisonHelpers.SlopesNearEqual(superTransition.CrossSlope, ((superTransition.PointType.Value == RDSuperPointType.ReverseCrown) ? (-1.0 * insideNCS) : (1.0 * insideNCS))))
                                        {
                                            distance = superTransition.Distance;
                                        }
                                        else
                                        {
                                            SuperElevationTransitionEntity previousTransition = null;
                                            // Mirror of the forward case: a runoff preceded by a
                                            // reverse crown snaps the point to that reverse
                                            // crown's station.
                                            if (lt.RDPointType == RDSuperPointType.SuperRunoff) // If we're adding a runoff, adjust the insertion offset accordingly.
                                            {
                                                if ((ltPosn - 1) >= 0)
                                                {
                                                    previousTransition = pCtrlLine.SuperTransitions[ltPosn - 1] as SuperElevationTransitionEntity;
                                                }
                                                if (previousTransition != null && previousTransition.RDPointType == RDSuperPointType.ReverseCrown)
                                                {
                                                    distance = previousTransition.Distance;
                                                    ptrLastTransition = previousTransition;
                                                    // We don't adjust the slope constraint at all here, because we don't want to break the runoff.
                                                }
                                                else
                                                {
                                                    previousTransition = null;
                                                }
                                            }

                                            if (previousTransition == null)
                                            {
                                                // Same offset rules as the forward case, but
                                                // measured forward from lt. A zero rate leaves the
                                                // offset at 0, so the point sits at lt's station.
                                                if (lt != null && !ComparisonHelpers.DistancesNearEqual(lt.Distance, superTransition.Distance))
                                                {
                                                    double temp = ((double)superTransition.CrossSlope - (double)lt.CrossSlope) / ((double)superTransition.Distance - (double)lt.Distance);
                                                    if (temp != 0)
                                                    {
                                                        deltaDistance = ((double)lt.CrossSlope * side - (double)insideNCS) / temp;
                                                    }
                                                    else {
                                                        deltaDistance = 0;
                                                    }
                                                    if (deltaDistance < 0)
                                                        deltaDistance = -deltaDistance;
                                                    if (side < 0)
                                                        deltaDistance = -deltaDistance;
                                                    if ((double)superTransition.CrossSlope * insideNCS <= 0)
                                                    {
                                                        deltaDistance = -deltaDistance;
                                                    }
                                                    distance = lt.Distance + deltaDistance;
                                                }
                                                else
                                                {
                                                    distance = superTransition.Distance;
                                                }
                                                ptrLastTransition = lt;
                                            }
                                        }
                                    }

                                    // Set far and near pivots to the same value here.
                                    slope = superTransition.PointType.Value == RDSuperPointType.NormalCrown ? insideNCS : -insideNCS;
                                    // Both interpolation paths give the lane's normal slope for a
                                    // normal crown and its negation for a reverse crown, and the
                                    // point keeps the source type.
                                    cType = superTransition.PointType.Value;
                                }
                            }

                            if (!bInterpolated)
                            {
                                if (superTransition.PointType.Value == RDSuperPointType.FullSuper ||
                                    superTransition.PointType.Value == RDSuperPointType.SuperRunoff)
                                {
                                    // Non-interpolated full super and runoff points keep the
                                    // source station. Their slope is scaled by side, or set to
                                    // -insideNCS*side for special points.
                                    cType = superTransition.PointType.Value;
                                    distance = superTransition.Distance;
                                    slope = special ? -insideNCS * side : superTransition.CrossSlope * side;

                                    // A point whose slope equals the lane slope, after a full
                                    // super with slope at least -insideNCS, moves along the line
                                    // through those two adjusted stations to where it reaches
                                    // -insideNCS. Example: 0.06 at 200, 0.02 at 240, insideNCS
                                    // 0.02 gives 280.
                                    if (ComparisonHelpers.SlopesNearEqual(superTransition.CrossSlope, insideNCS))
                                    {
                                        if (j > 0)
                                        {
                                            SuperElevationTransitionEntity prevTransition = pCtrlLine.SuperTransitions[j - 1] as SuperElevationTransitionEntity;
                                            if (prevTransition != null && prevTransition.RDPointType == RDSuperPointType.FullSuper && prevTransition.CrossSlope >= -insideNCS)
                                            {
                                                distance = prevTransition.AdjustedDistance + (superTransition.AdjustedDistance - prevTransition.AdjustedDistance) / (superTransition.CrossSlope - prevTransition.CrossSlope) * (-insideNCS - prevTransition.CrossSlope);
                                                slope = insideNCS;
                                            }
                                        }
                                    }
                                }
                                else if (isSpecifiedRunout)
                                {
                                    distance = superTransition.Distance;
                                    slope = (superTransition.CrossSlope < side * insideNCS) ? insideNCS : superTransition.CrossSlope * side;
                                    cType = superTransition.PointType.Value;
                                }
                                else
                                {
                                    // Any other non-interpolated point is dropped.
                                    write = false;
                                }
                            }
                        }

                        #endregion // case1
                        if (write)
                        {
                            OptionEntry<PivotEdgeType> pivotEdgeType = new OptionEntry<PivotEdgeType>(laneInfo.Pivot);
                            OptionEntry<RDSuperPointType> superPointType = new OptionEntry<RDSuperPointType>(cType);

                            // Added through the rule and stamped with the source point's curve
                            // set, customization flag and overlap adjustment type.
                            SuperElevationTransitionEntity superElevationTransitionEntity = AddSuperTransition(new DistanceAlongEntry(distance, 4), new SlopeEntry(slope),
                                pivotEdgeType, transitionType, superPointType, nonLinearLength, true);
                            superElevationTransitionEntity.CurveSetID = superTransition.CurveSetID;
                            superElevationTransitionEntity.AdjustedForCustomization = superTransition.AdjustedForCustomization;
                            superElevationTransitionEntity.OverlapAdjustmentType = superTransition.OverlapAdjustmentType;

                            bool adjusted = false;

                            // For a new normal crown, the source line is walked from j to find a
                            // pair of neighbours whose slopes strictly bracket the new slope, so
                            // the point can be moved to keep the twist tangent.
                            if (cType == RDSuperPointType.NormalCrown)
                            {
                                // Adjust the ratio twist to be tangent after the crown point or before it
                                bool bReversed = false;
                                SuperElevationTransitionEntity pst = null;
                                SuperElevationTransitionEntity pend = null;
                                int posn = j;
                                int adj = 0;

                                do
                                {
                                    // The walk stops at either end of the source list without
                                    // adjusting.
                                    if (posn == 0 || posn == (pCtrlLine.SuperTransitions.Count - 1))
                                        break;

                                    pst = pCtrlLine.SuperTransitions[posn - 1] as SuperElevationTransitionEntity;
                                    pend = pCtrlLine.SuperTransitions[posn] as SuperElevationTransitionEntity;

                                    // The direction is fixed once from the first pair: step back
                                    // when the slopes change away from the new slope's sign,
                                    // forward otherwise.
                                    if (!bReversed)
                                    {
                                        if ((pst.CrossSlope > pend.CrossSlope && slope >= 0) || (pst.CrossSlope < pend.CrossSlope && slope <= 0))
                                            adj = -1;
                                        else
                                            adj = 1;

                                        bReversed = true;
                                    }

                                    posn += adj;

                                    // A strict bracket on either side ends the walk with adjusted
                                    // set. Otherwise the walk continues until pend's base type is
                                    // FullSuper.
                                    if ((pst.CrossSlope < slope && pend.CrossSlope > slope) /* First case */
                                        ||
                                        (pst.CrossSlope > slope && pend.CrossSlope < slope)) /* Second case */
                                    {
                                        adjusted = true;
                                        break;
                                    }

                                } while (pend.BaseRDPointType != RDSuperPointType.FullSuper);

                                if (adjusted)
                                {
                                    double dDist = 0.0;

                                    // The shift is the straight-line length in (distance, slope)
                                    // space from the bracketing end to the new point, signed by
                                    // the slope's sign. Example: pend at 130 with 0.0, new point
                                    // at 120 with -0.02, gives about -10.
                                    if (pst.CrossSlope < slope && pend.CrossSlope > slope)
                                    {
                                        dDist = Math.Sqrt(Math.Pow(pend.Distance - superElevationTransitionEntity.Distance, 2.0) + Math.Pow(pend.CrossSlope - superElevationTransitionEntity.CrossSlope, 2.0));

                                        if (slope <= 0)
                                            dDist = -dDist;
                                    }
                                    else if (pst.CrossSlope > slope && pend.CrossSlope < slope)
                                    {
                                        dDist = Math.Sqrt(Math.Pow(pst.Distance - superElevationTransitionEntity.Distance, 2.0) + Math.Pow(pst.CrossSlope - superElevationTransitionEntity.CrossSlope, 2.0));

                                        if (slope >= 0)
                                            dDist = -dDist;
                                    }

                                    superElevationTransitionEntity.Distance += dDist;
                                }
                            }

                            OptionEntry<SuperElevationDistanceConstraintType> distanceOffset = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.DistanceOffset);
                            OptionEntry<SuperElevationDistanceConstraintType> vectorSlope = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.VectorSlope);
                            OptionEntry<SuperElevationSlopeConstraintType> crossSlope = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.CrossSlope);
                            OptionEntry<SuperElevationSlopeConstraintType> mirrorCrossSlope = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.MirrorCrossSlope);

                            // Same constraint rules as CopyTransitions2 for full super and runoff
                            // points, tied to the source point.
                            if ((cType == RDSuperPointType.FullSuper && !ComparisonHelpers.SlopesNearEqual(slope, insideNCS)) || cType == RDSuperPointType.SuperRunoff)
                            {
                                superElevationTransitionEntity.SetDistanceConstraint(distanceOffset, superTransition, null, new DoubleEntry(0));
                                if (cType == RDSuperPointType.FullSuper)
                                {
                                    if (superElevationTransitionEntity.CrossSlope * superTransition.CrossSlope >= 0)
                                    {
                                        superElevationTransitionEntity.SetSlopeConstraint(crossSlope, null, superTransition, null);
                                    }
                                    else
                                    {
                                        superElevationTransitionEntity.SetSlopeConstraint(mirrorCrossSlope, null, superTransition, null);
                                    }
                                }
                            }

                            else if (cType == RDSuperPointType.NormalCrown && !adjusted)
                            {
                                // Without specified runout on the same pivot, the point follows
                                // the vector slope between the source point and the partner chosen
                                // above.
                                if ((!bSpecifiedRunout) && side > 0)
                                {
                                    superElevationTransitionEntity.SetDistanceConstraint(vectorSlope, superTransition, ptrLastTransition, new DoubleEntry(0));
                                }
                                else // This is added to deal with the case when outside lane specifies normal crown and inside lane adjacent specify runoff.
                                {
                                    // Otherwise any other transition at the same station on any
                                    // line of the source section becomes its zero-offset anchor.
                                    // The first match found wins.
                                    SuperElevationTransitionEntity transitionToSubtract = null;

                                    foreach (SuperElevationNamedEntity ppCtrlLine in pCtrlLine.ParentSuperElevationSection.SuperElevationNameSet)
                                    {
                                        bool found = false;
                                        for (int k = 0; k < ppCtrlLine.SuperTransitions.Count; k++)
                                        {
                                            SuperElevationTransitionEntity transition = ppCtrlLine.SuperTransitions[k] as SuperElevationTransitionEntity;

                                            if (transition != null && transition != superElevationTransitionEntity && ComparisonHelpers.DistancesNearEqual(transition.Distance, superElevationTransitionEntity.Distance))
                                            {
                                                transitionToSubtract = transition;
                                                found = true;
                                                break;
                                            }
                                        }
                                        if (found)
                                            break;
                                    }
                                    if (transitionToSubtract != null)
                                    {
                                        superElevationTransitionEntity.SetDistanceConstraint(distanceOffset, transitionToSubtract, null, new DoubleEntry(0));
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // We also adjust the ratio twist to be tangent at the local crown.

            for (int j = 1; j < SuperTransitions.Count - 1; j++)
            {
                // Second pass over this line's own transitions, skipping the ends. An
                // unconstrained, uncustomized reverse crown between a full super and a runoff or
                // normal crown, in either order, is tied by vector slope to its neighbours.
                SuperElevationTransitionEntity superTransition0 = SuperTransitions[j] as SuperElevationTransitionEntity;

                if (superTransition0.PointType.Value == RDSuperPointType.ReverseCrown && !superTransition0.AdjustedForCustomization)
                {
                    SuperElevationTransitionEntity lt = SuperTransitions[j - 1] as SuperElevationTransitionEntity;
                    SuperElevationTransitionEntity gt = SuperTransitions[j + 1] as SuperElevationTransitionEntity;
                    if (lt != null && !lt.AdjustedForCustomization && gt != null && !gt.AdjustedForCustomization && !superTransition0.IsConstrained)
                    {
                        if (((lt.PointType.Value == RDSuperPointType.SuperRunoff || lt.PointType.Value == RDSuperPointType.NormalCrown)   // It was superrunoff or normal crown previously
                            && gt.PointType.Value == RDSuperPointType.FullSuper)                    // It was full super previously
                            ||
                            (lt.PointType.Value == RDSuperPointType.FullSuper                    // it was full super previously    
                            && (gt.PointType.Value == RDSuperPointType.SuperRunoff || gt.PointType.Value == RDSuperPointType.NormalCrown)))   // It was superrunoff or normal crown previously
                        {
                            OptionEntry<SuperElevationDistanceConstraintType> vectorSlope = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.VectorSlope);

                            superTransition0.SetDistanceConstraint(vectorSlope, lt, gt, new DoubleEntry(0));
                        }
                    }
                }
            }

            //
            // Other operations needed to help evaluation engine a bit 
            //
            for (int i = 1; i <= SuperTransitions.Count - 1; i++)
            {
                // Cleanup pass from index 1. Points sharing a station collapse to one, and
                // unconstrained points that lie flat between equal neighbours are removed.
                SuperElevationTransitionEntity trans0 = SuperTransitions[i] as SuperElevationTransitionEntity;
                SuperElevationTransitionEntity trans1 = SuperTransitions[i - 1] as SuperElevationTransitionEntity;
                SuperElevationTransitionEntity trans2 = ((i < SuperTransitions.Count - 1) ? SuperTransitions[i + 1] as SuperElevationTransitionEntity : null);
                
                // Delete invalid records.
                if (trans1.Distance == trans0.Distance)
                {
                    // An exact duplicate station removes the earlier point. Stepping i back
                    // re-examines the point that now sits at index i.
                    SuperTransitions.Remove(trans1);
                    i--;
                }
                else if (trans2 != null && trans0.Distance == trans2.Distance)
                {
                    // When the next point shares this station, the next point is dropped if this
                    // one continues the previous slope. Otherwise this one is dropped.
                    if (ComparisonHelpers.SlopesNearEqual(trans0.CrossSlope, trans1.CrossSlope))
                    {
                        SuperTransitions.Remove(trans2);
                        i--;
                    }
                    else
                    {
                        SuperTransitions.Remove(trans0);
                        i--;
                    }
                }
                else if (trans0.DistanceConstraintOffsetEntry == null)
                {
                    // Only points without a distance offset, and with no slope constraint or a
                    // plain cross slope constraint, count as redundant.
                    if (trans0.SlopeConstraintTypeEntry == null || (trans0.SlopeConstraintTypeEntry != null && trans0.SlopeConstraintTypeEntry.Value == SuperElevationSlopeConstraintType.CrossSlope))
                    {
                        if (trans2 != null)
                        {
                            // Example: slopes -0.02 at 100, 120 and 140 with the middle point
                            // unconstrained, so the middle point at 120 is removed.
                            if (ComparisonHelpers.SlopesNearEqual(trans1.CrossSlope, trans0.CrossSlope) &&
                                ComparisonHelpers.SlopesNearEqual(trans2.CrossSlope, trans0.CrossSlope)
                                )
                            {
                                SuperTransitions.Remove(trans0);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Add a super transition to the super transitions collection.
        /// </summary>
        /// <param name="distanceAlongEntry">The distance where the transition occurs.</param>
        /// <param name="slopeEntry">Slope at transition.</param>
        /// <param name="pivotEdge">Pivot edge of the transition.</param>
        /// <param name="transitionType">Transition type.</param>
        /// <param name="pointType">Point type of the transition.</param>
        /// <param name="nonLinearCurveLength">Length of the NonLinear curve at this super transition, if applicable.</param>
        /// <param name="fromEngine">Indicates that this call was initiated by the DesignGraph - i.e. make sure not to create another TL from this call</param>
        /// <returns>Returns a super transition that can be used to build constraints.</returns>
        public SuperElevationTransitionEntity AddSuperTransition(DistanceAlongEntry distanceAlongEntry, SlopeEntry slopeEntry, OptionEntry<PivotEdgeType> pivotEdge,
            OptionEntry<SuperElevationTransitionType> transitionType, OptionEntry<RDSuperPointType> pointType, double nonLinearCurveLength, bool fromEngine)
        {
            // Returns null when there is no rule. Otherwise the rule creates and stores the
            // transition.
            if (Rule == null)
                return null;

            return Rule.AddSuperTransition(distanceAlongEntry, slopeEntry, pivotEdge, transitionType, pointType, nonLinearCurveLength, fromEngine);
        }

        /// <summary>
        /// Add a super transition to the super transitions collection. This function is only called by the engine.
        /// </summary>
        /// <param name="distanceAlongEntry">The distance where the transition occurs.</param>
        /// <param name="slopeEntry">Slope at transition.</param>
        /// <param name="pivotEdge">Pivot edge of the transition.</param>
        /// <param name="transitionType">Transition type.</param>
        /// <param name="pointType">Point type of the transition.</param>
        /// <param name="nonLinearCurveLength">Length of the NonLinear curve at this super transition, if applicable.</param>
        /// <param name="fromEngine">Indicates that this call was initiated by the DesignGraph - i.e. make sure not to create another TL from this call</param>
        /// <returns>Returns a super transition that can be used to build constraints.</returns>
        public SuperElevationTransitionEntity AddSuperTransitionNeedsAdjusting(DistanceAlongEntry distanceAlongEntry, SlopeEntry slopeEntry,
            OptionEntry<PivotEdgeType> pivotEdge, OptionEntry<SuperElevationTransitionType> transitionType, 
            OptionEntry<RDSuperPointType> pointType, double nonLinearCurveLength, bool fromEngine)
        {
            if (Rule == null)
                return null;

            // Unlike AddSuperTransition, this also passes the base horizontal, which is null when
            // the section is unreachable or not in plan.
            return Rule.AddSuperTransitionNeedsAdjusting(distanceAlongEntry, slopeEntry, pivotEdge, transitionType, pointType, nonLinearCurveLength, fromEngine, BaseHorizontal);
        }

        /// <summary>
        /// Returns a list of station strings for each transition/point control rule in this super elevation section.
        /// </summary>
        /// <returns>Returns a list of station strings for each transition/point control rule in this super elevation section.</returns>
        public List<string> GetPointNames()
        {
            // Names come out in the order of SuperTransitionsSortedList.
            List<string> transitionPoints = new List<string>();

            foreach (SuperElevationTransitionEntity superTransition in this.SuperTransitionsSortedList)
            {
                transitionPoints.Add(superTransition.Name);
            }

            return transitionPoints;
        }

        /// <summary>
        /// The point controls that may refer to this super elevation transition.
        /// </summary>
        /// <param name="objectSpace">The object space of where the objects are stored.</param>
        /// <returns>A list of point controls that may refer to this super elevation's transition.</returns>
        public List<PointControl> GetRelatedPointControls(IObjectTracker objectSpace)
        {
            // Returns an empty list when objectSpace is null. Otherwise it collects the
            // PointControl targets of every PointControlRule that references this entity.
            List<PointControl> relatedControls = new List<PointControl>();

            if (objectSpace != null)
            {
                // The rule references are copied into a list before they are enumerated.
                List<PointControlRule> pointControlRules = new List<PointControlRule>(GetRuleReferences<PointControlRule>());

                foreach (PointControlRule pctrlRule in pointControlRules)
                {
                    if (pctrlRule.TargetBaseCorridorElement != null)
                    {
                        if (pctrlRule.TargetBaseCorridorElement is PointControl)
                        {
                            relatedControls.Add(pctrlRule.TargetBaseCorridorElement as PointControl);
                        }
                    }
                }
            }

            return relatedControls;
        }

        /// <summary>
        /// The point controls that may refer to this super elevation transition, subset by corridor.
        /// </summary>
        /// <param name="objectSpace">The object space of where the objects are stored.</param>
        /// <param name="corridorRule">The corridor to subset the returned list by.</param>
        /// <returns>A list of point controls that may refer to this super elevation's transition.</returns>
        public List<PointControl> GetRelatedPointControls(IObjectTracker objectSpace, CorridorRule corridorRule)
        {
            List<PointControl> relatedControls = new List<PointControl>();

            // Both arguments must be non-null, or the result is empty.
            if ((objectSpace != null) && (corridorRule != null))
            {
                List<PointControlRule> pointControlRules = new List<PointControlRule>(GetRuleReferences<PointControlRule>());

                foreach (PointControlRule pctrlRule in pointControlRules)
                {
                    if (pctrlRule.TargetBaseCorridorElement != null)
                    {
                        if (pctrlRule.TargetBaseCorridorElement is PointControl)
                        {
                            // Keeps only controls whose corridor rule is the given one, compared
                            // with ==.
                            if ((pctrlRule.TargetBaseCorridorElement as PointControl).CorridorRule == corridorRule)
                            {
                                relatedControls.Add(pctrlRule.TargetBaseCorridorElement as PointControl);
                            }
                        }
                    }
                }
            }

            return relatedControls;
        }

        /// <summary>
        /// Gets the transition with the given name. 
        /// </summary>
        /// <param name="name">The name of the transition to look for.</param>
        /// <param name="entity">On success, the entity with the given input name.</param>
        /// <returns>True when a transition with the given name was found, else false.</returns>
        public bool GetTransitionByName(string name, ref SuperElevationTransitionEntity entity)
        {
            // Null or empty names match nothing. Otherwise the first transition in sorted order
            // whose name matches, ignoring case, is returned, and entity is untouched on failure.
            if (!string.IsNullOrEmpty(name))
            {
                foreach (SuperElevationTransitionEntity superTransition in this.SuperTransitionsSortedList)
                {
                    if (string.Compare(name, superTransition.Name, true) == 0)
                    {
                        entity = superTransition;
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns a group of points that are between an adjusted start and end distance.
        /// </summary>
        /// <param name="adjustedStartDistance">Start distance.</param>
        /// <param name="adjustedEndDistance">End distance.</param>
        /// <returns>Returns a group of points that are between an adjusted start and end distance.</returns>
        public List<SuperElevationTransitionEntity> GetTransitions(double adjustedStartDistance, double adjustedEndDistance)
        {
            // Null without a rule, so callers cannot iterate the result unchecked.
            if (Rule == null)
                return null;

            return Rule.GetTransitions(adjustedStartDistance, adjustedEndDistance);
        }

        /// <summary>
        /// Returns a group of points that are between an adjusted start and end distance.
        /// </summary>
        /// <param name="adjustedStartDistance">Start distance.</param>
        /// <param name="adjustedEndDistance">End distance.</param>
        /// <returns>Returns a group of points that are between an adjusted start and end distance.</returns>
        public List<SuperElevationTransitionEntity> GetAllTransitions(double adjustedStartDistance, double adjustedEndDistance)
        {
            if (Rule == null)
                return null;

            return Rule.GetAllTransitions(adjustedStartDistance, adjustedEndDistance);
        }

        /// <summary>
        /// Gets the adjacent transitions.
        /// </summary>
        /// <param name="distance">The distance where the transition occurs.</param>
        /// <param name="leftAdjSuper">Returns the super elevation transition that's adjacent to this one</param>
        /// <param name="rightAdjSuper">Returns the super elevation transition that's adjacent to this one.</param>
        public void GetAdjacentSuperelevation(double distance, ref SuperElevationNamedEntity leftAdjSuper, ref SuperElevationNamedEntity rightAdjSuper)
        {
            // Without a rule, both ref arguments keep whatever the caller passed in.
            if (Rule != null)
                Rule.GetAdjacentSuperelevation(distance, ref leftAdjSuper, ref rightAdjSuper);
        }

        /// <summary>
        /// Get adjacent superelevations. Used for left and right overlap arrows in RoadwayDesigner.
        /// </summary>
        /// <param name="leftAdjSupers">The left adj supers.</param>
        /// <param name="rightAdjSupers">The right adj supers.</param>
        public void GetAdjacentSuperelevations(ref List<SuperElevationNamedEntity> leftAdjSupers, ref List<SuperElevationNamedEntity> rightAdjSupers)
        {
            if (Rule != null)
                Rule.GetAdjacentSuperelevations(ref leftAdjSupers, ref rightAdjSupers);
        }

        /// <summary>
        /// Sets the values for pivot and transition types at a given match distance.
        /// </summary>
        /// <param name="adjustedDistance">Match distance.</param>
        /// <param name="pivotType">Pivot type.</param>
        /// <param name="transitionType">Transition type.</param>
        /// <returns>Returns true if match found.</returns>
        public bool GetAdjacentTransitionDataAtDistance(double adjustedDistance, ref PivotEdgeType pivotType, ref SuperElevationTransitionType transitionType)
        {
            // Without a rule it reports no match, and the ref arguments are left unchanged.
            if (Rule == null)
                return false;

            return Rule.GetAdjacentTransitionDataAtDistance(adjustedDistance, ref pivotType, ref transitionType);
        }

        /// <summary>
        /// Gets a non-linear stroking list, a list of points between adjacent points whose slopes will be matched
        /// via linear or regression interpolation methods.
        /// 
        /// Before we used this list to get a regression to match, we went from one point to another, matching a regression
        /// between them, with no blend.  However this resulted in discontinuities in super elevation between these 
        /// points.
        /// </summary>
        /// <returns>See description above.</returns>
        public List<SuperElevationStationPoint> GetNonLinearStrokingList()
        {
            // Null means there is nothing to stroke: either the line has no transitions or every
            // clean transition is Linear.
            List<SuperElevationStationPoint> nonLinearStations = null;
            
            if (this.SuperTransitions.Count > 0)
            {
                List<SuperElevationTransitionEntity> transitions = this.SuperTransitionsSortedCleanList;
                bool bAnyNonLinear = false;
                // Scans the clean list for any non-Linear type. An all-linear line returns null
                // before any list is built.
                for (int i = 0; i < transitions.Count && !bAnyNonLinear; ++i)
                {
                    if (transitions[i].Type != SuperElevationTransitionType.Linear)
                        bAnyNonLinear = true;
                }
                if (!bAnyNonLinear)
                {
                    return null;
                }
                
                int pos = 0;
                nonLinearStations = new List<SuperElevationStationPoint>();
                SuperElevationTransitionEntity previous = transitions[0];

                // Collects the leading run of valid Linear transitions as plain station points and
                // advances pos. The run stops at the first non-linear or invalid point, or at the
                // second-to-last index.
                for (
                    ;
                    /*
                     * previous is not null, previous is valid, previous is linear, 
                     * not at end
                     */
                    previous != null
                    && previous.IsValid()
                    && previous.Type == SuperElevationTransitionType.Linear
                    && pos < (transitions.Count - 1)
                    ;
                    pos++, previous = transitions[pos])
                {
                    SuperElevationStationPoint superStation = new SuperElevationStationPoint(
                        previous.Distance,
                        previous.CrossSlope,
                        previous.PivotEdge.Value
                        );

                    nonLinearStations.Add(superStation);
                }
                // When more than two points remain after the leading run, the list is started over
                // from previous and the rest is stroked. Otherwise the leading points are kept and
                // only the end point is added.
                if (pos < (transitions.Count - 2))
                {
                    nonLinearStations = new List<SuperElevationStationPoint>();
                    SuperElevationStationPoint superStation = new SuperElevationStationPoint(
                        previous.Distance,
                        previous.CrossSlope,
                        previous.PivotEdge.Value
                        );
                    nonLinearStations.Add(superStation);

                    ++pos;

                    for (
                        ;
                        pos < transitions.Count;
                        pos++
                        )
                    {
                        SuperElevationTransitionEntity transition = transitions[pos];

                        // Stroking applies only between consecutive points that share type and
                        // pivot edge. Other pairs add the later point as-is.
                        if ((transition.Type == previous.Type)
                            && (transition.PivotEdge.Value == previous.PivotEdge.Value))
                        {


                            // Parabolic pairs are always stroked. Other types are stroked only
                            // when the slope actually changes.
                            if (previous.Type == SuperElevationTransitionType.Parabolic
                                || (!ComparisonHelpers.SlopesNearEqual(previous.CrossSlope, transition.CrossSlope))
                                )
                            {
                                // A parabolic blend needs a point two back on the same pivot. A
                                // parabolic point without one adds nothing in this branch.
                                if (previous.Type == SuperElevationTransitionType.Parabolic && pos > 1 && transitions[pos - 2].PivotEdge.Value == previous.PivotEdge.Value)
                                {
                                    double prevTransitionLength = previous.Distance - transitions[pos - 2].Distance;

                                    double nextTransitionLength = transition.Distance - previous.Distance;

                                    //	Get the non-linear curve length in Working Units

                                    double meterToUnits = FormatSettingsConstants.GetMasterUnitsToMeters();
                                    // The stored curve length is scaled by the factor from
                                    // GetMasterUnitsToMeters, then capped by both adjoining spans.
                                    // Example: 20 scaled by 1, with spans of 30 and 15, gives 15.
                                    double nonLinearLengthInUnits = previous.NonLinearCurveLength * meterToUnits;

                                    //	Only apply transition if we have room to do it and the distances are greater than zero

                                    double curveLength = (nonLinearLengthInUnits < prevTransitionLength) ? nonLinearLengthInUnits : prevTransitionLength;
                                    curveLength = (curveLength < nextTransitionLength) ? curveLength : nextTransitionLength;

                                    //	If there is actually a non-linear transition to apply
                                    if (curveLength > 0.0)
                                    {
                                        //	Number of strokes for the algorithm
                                        const int iNumberOfStrokes = 9;

                                        //	Divide the distance up
                                        double dStrokeSize = curveLength / ((double)(iNumberOfStrokes - 1));

                                        //	Set our starting distance
                                        double dStartDistance = previous.Distance - (curveLength / 2.0);

                                        //	Loop to calculate the values and add them to our output array
                                        for (int iStroke = 0; iStroke < iNumberOfStrokes; iStroke++)
                                        {
                                            //	Calculate
                                            double dCalcDistance = dStartDistance + (iStroke * dStrokeSize);
                                            // Nine samples spaced curveLength / 8 apart and
                                            // centred on previous. Example: length 16 at station
                                            // 200 gives 192, 194, ..., 208, each valued by
                                            // GetTransitionValue.
                                            double dCalcValue = 0.0;
                                            GetTransitionValue(dCalcDistance, out dCalcValue);

                                            //	Pack the structure with the values we just calculated
                                            SuperElevationStationPoint superElevationStation = new SuperElevationStationPoint(dCalcDistance, dCalcValue,
                                                previous.PivotEdge.Value);

                                            nonLinearStations.Add(superElevationStation);
                                        }

                                        //	Get the last one
                                        if ((pos == (transitions.Count - 1) || (pos < (transitions.Count - 1) && transitions[pos + 1].PivotEdge.Value != transition.PivotEdge.Value)))
                                        {
                                            SuperElevationStationPoint superStationPt = new SuperElevationStationPoint(transition.Distance, transition.CrossSlope,
                                                transition.PivotEdge.Value);
                                            nonLinearStations.Add(superStationPt);
                                        }
                                    }

                                        //	Do it linear
                                    else
                                    {
                                        // No room for a curve, so the point is kept as a plain
                                        // linear station.
                                        SuperElevationStationPoint superStationPt = new SuperElevationStationPoint(previous.Distance, previous.CrossSlope,
                                                previous.PivotEdge.Value);
                                        nonLinearStations.Add(superStationPt);
                                    }
                                }
                                else if (previous.Type != SuperElevationTransitionType.Parabolic)
                                {
                                    //	Perform a simple linear interpolation
                                    double distanceInterval = 0.1 * (transition.Distance - previous.Distance);

                                    // Ten samples at tenths of the span, excluding previous and
                                    // ending at transition. Example: 100 to 150 gives 105, 110,
                                    // ..., 150.
                                    for (int i = 1; i <= 10; ++i)
                                    {
                                        double newDistance = previous.Distance + (distanceInterval * i);
                                        double newCrossSlope = previous.CrossSlope;
                                        GetTransitionValue(newDistance, out newCrossSlope);

                                        SuperElevationStationPoint superStationPt = new SuperElevationStationPoint(newDistance, newCrossSlope,
                                                            previous.PivotEdge.Value);
                                        nonLinearStations.Add(superStationPt);
                                    }
                                }

                                // Done with this non-linear segment (and nothing else to do)
                            }
                            else
                            {
                                // previous.Type is not parabolic and the slopes are near equal

                                // Add transition to collection
                                SuperElevationStationPoint superStationPt = new SuperElevationStationPoint(transition.Distance, transition.CrossSlope,
                                        transition.PivotEdge.Value);
                                // Flat non-parabolic pair: only the end point is needed.
                                nonLinearStations.Add(superStationPt);
                            }
                        }

                            // Add transition to collection
                        else
                        {
                            SuperElevationStationPoint superStationPt = new SuperElevationStationPoint(transition.Distance, transition.CrossSlope,
                                                transition.PivotEdge.Value);
                            nonLinearStations.Add(superStationPt);
                        }

                        // This needs to be set here in case the for loop hadn't been entered
                        previous = transition;
                    }
                }

                // Even if we're Linear all the way through, we add this one.
                var endTransition = transitions[transitions.Count - 1];

                // The last clean transition is appended in every case. In the stroking branch it
                // can follow a sample at the same station.
                var superElevationStationPoint = new SuperElevationStationPoint(endTransition.Distance, endTransition.CrossSlope,
                                        endTransition.PivotEdge.Value);
                nonLinearStations.Add(superElevationStationPoint);
            }

            return nonLinearStations;
        }

        /// <summary>
        /// Gets the super elevation value at the given distance.
        /// </summary>
        /// <param name="distance">The distance (station) to get the value at.</param>
        /// <param name="value">When successful, this argument will hold the slope.</param>
        /// <returns>True if the given distance is with a valid transition range (start/end included).</returns>
        public bool GetTransitionValue(double distance, out double value)
        {
            // Starts at the normal slope. That value is returned unchanged, with true, when there
            // are no transitions.
            value = this.NormalCrossSlope;
            if (this.SuperTransitions.Count > 0)
            {
                // Factor used below to scale each transition's NonLinearCurveLength before
                // comparing it with station spans.
                double tension = FormatSettingsConstants.GetMasterUnitsToMeters(); // In metres
                List<SuperElevationTransitionEntity> transitions = this.SuperTransitionsSortedCleanList; //Perf - it may be better to refactor into just using this list each time, to avoid all the collection changed checks

                SuperElevationTransitionEntity previousPrevious = null;
                SuperElevationTransitionEntity previous = null;
                SuperElevationTransitionEntity next = null;
                SuperElevationTransitionEntity nextNext = null;

                // Finds the pair previous <= distance <= next. Example with 100, 150, 200 and
                // distance 170: previous is 150, next is 200, previousPrevious is 100 and nextNext
                // is null.
                for (int i = 0; i < transitions.Count; ++i)
                {
                    if (i > 0) previousPrevious = transitions[i - 1];

                    previous = transitions[i];
                    next = null;
                    nextNext = null;

                    // A distance before the current valid point, or an invalid point, returns
                    // false. Example: distance 90 with a first station of 100.
                    if (previous != null && previous.IsValid() && previous.Distance <= distance)
                    {
                        if (i + 1 < transitions.Count)
                        {
                            next = transitions[i + 1];
                            if (next != null && next.IsValid() && next.Distance >= distance)
                            {
                                if (i + 2 < transitions.Count)
                                {
                                    nextNext = transitions[i + 2];

                                    break;
                                }
                                else break;
                            }

                            // Next does not yet reach the distance, so the scan moves one pair
                            // forward.
                            continue;
                        }
                        else break;
                    }

                    return false;
                }

                if (previous != null && previous.IsValid())
                {
                    // An exact station hit returns the stored slope, except on a parabolic point
                    // with a length, where the blend moves the value away from it.
                    if (previous.Type != SuperElevationTransitionType.Parabolic ||
                        (previous.Type == SuperElevationTransitionType.Parabolic && previous.NonLinearCurveLength == 0.0))
                    {
                        if (ComparisonHelpers.StationsNearEqual(distance, previous.Distance))
                        {
                            value = previous.CrossSlope;
                            return true;
                        }
                    }

                    if (next != null)
                    {
                        if (next.Type != SuperElevationTransitionType.Parabolic ||
                            (next.Type == SuperElevationTransitionType.Parabolic && next.NonLinearCurveLength == 0.0))
                        {
                            if (ComparisonHelpers.StationsNearEqual(distance, next.Distance))
                            {
                                value = next.CrossSlope;
                                return true;
                            }
                        }
                    }

                    // Interpolation needs a next point on the same pivot edge. Otherwise the
                    // station is reported as not covered.
                    if (next == null || previous.PivotEdge.Value != next.PivotEdge.Value)
                        return false;

                    // Linear baseline terms: deltaXY is the span, deltaX the offset into it,
                    // ratioX their ratio, and deltaY the slope change.
                    double previousCrossSlope = previous.CrossSlope;
                    double nextCrossSlope = next.CrossSlope;
                    double deltaXY = Math.Abs(next.Distance - previous.Distance);
                    double deltaX = distance - previous.Distance;
                    double ratioX = deltaX / deltaXY;
                    double deltaY = (nextCrossSlope - previousCrossSlope);

                    // Let the linear case fall through for these cases - it seems they should be handled above.
                    bool special = false;

                    // For a linear-to-linear pair, exact ends and flat spans are answered directly
                    // and skip all blending below.
                    if (previous.Type == SuperElevationTransitionType.Linear && next.Type == SuperElevationTransitionType.Linear)
                    {
                        if (ComparisonHelpers.DistancesNearEqual(previous.Distance, distance))
                        {
                            value = previous.CrossSlope;
                            special = true;
                        }
                        else if (ComparisonHelpers.DistancesNearEqual(next.Distance, distance))
                        {
                            value = next.CrossSlope;
                            special = true;
                        }
                        else if (ComparisonHelpers.SlopesNearEqual(previousCrossSlope, nextCrossSlope))
                        {
                            value = previousCrossSlope;
                            special = true;
                        }
                    }

                    if (!special)
                    {
                        // Example: -0.02 at 150 to 0.04 at 200, distance 170, gives ratio 0.4 and
                        // a value of -0.02 + 0.024 = 0.004. The shaped cases below overwrite it.
                        value = previousCrossSlope + (ratioX * deltaY);

                        // A parabolic blend around previous covers the first half curve length
                        // after its station, bridging the incoming grade from previousPrevious to
                        // the outgoing grade.
                        if (previous.Type == SuperElevationTransitionType.Parabolic && 
                            previous.NonLinearCurveLength > 0 && previousPrevious != null && previousPrevious.IsValid())
                        {
                            // non-linear curve with predecessor
                            double curveLength = previous.NonLinearCurveLength * tension;
                            

                            // The curve length is capped by both spans next to previous, so the
                            // blend never reaches past a neighbour.
                            if (curveLength > previous.Distance - previousPrevious.Distance) curveLength = previous.Distance - previousPrevious.Distance;
                            if (curveLength > next.Distance - previous.Distance) curveLength = next.Distance - previous.Distance;

                            if (distance < (previous.Distance + (0.5 * curveLength)))
                            {
                                double biasPreviousCrossSlope = (previous.PivotEdge.Value != next.PivotEdge.Value ? previousPrevious.CrossSlope * -1 : previousPrevious.CrossSlope);
                                // slope1 is the incoming grade and slope2 the grade change per
                                // unit of curve length. dXp is measured from the curve's start,
                                // half a length before previous.
                                double slope1 = (previousCrossSlope - biasPreviousCrossSlope) / (previous.Distance - previousPrevious.Distance);
                                double slope2 = ((nextCrossSlope - previousCrossSlope) / (next.Distance - previous.Distance) - slope1) / curveLength;
                                double dXp = distance - (previous.Distance - (0.5 * curveLength));

                                value = previous.CrossSlope - (0.5 * slope1 * curveLength) + (0.5 * slope2 * dXp * dXp) + (slope1 * dXp);
                            }
                        }
                        // Symmetric blend near next, over the last half curve length before it,
                        // bridging into the grade toward nextNext.
                        if (next.Type == SuperElevationTransitionType.Parabolic && next.NonLinearCurveLength > 0)
                        {
                            if (nextNext != null && nextNext.IsValid())
                            {
                                // non-linear curve with successor
                                double curveLength = next.NonLinearCurveLength * tension;

                                // Capped by the spans on both sides of next.
                                if ((curveLength > next.Distance - previous.Distance))
                                    curveLength = next.Distance - previous.Distance;
                                
                                if ((curveLength > nextNext.Distance - next.Distance))
                                    curveLength = nextNext.Distance - next.Distance;

                                if (distance > (next.Distance - (0.5 * curveLength)))
                                {
                                    double biasPreviousCrossSlope = (nextCrossSlope - previousCrossSlope) / (next.Distance - previous.Distance);
                                    double slope1 = ((nextNext.CrossSlope - nextCrossSlope) / (nextNext.Distance - next.Distance) - biasPreviousCrossSlope) / curveLength;
                                    double dXp = distance - (next.Distance - (0.5 * curveLength));

                                    value = next.CrossSlope - (0.5 * biasPreviousCrossSlope * curveLength) + (0.5 * slope1 * dXp * dXp) + (biasPreviousCrossSlope * dXp);
                                }
                            }
                        }
                        else if (next.Type == SuperElevationTransitionType.ReverseParabolic)
                        {
                            // The shape is taken from next's type. A reverse parabola uses the
                            // stroked two-half parabola helper.
                            value = GetReverseParabolicSlopeValue(previous.Distance, previousCrossSlope, next.Distance, nextCrossSlope, distance);
                        }
                        else if (next.Type == SuperElevationTransitionType.ReverseBiquadratic)
                        {
                            // Quadratic ease in and out. Example: ratio 0.25 with deltaY 0.04 adds
                            // 0.005, and ratio 0.75 adds 0.035, symmetric about the midpoint.
                            value = previousCrossSlope + (2.0 * Math.Pow(ratioX, 2) * deltaY);

                            if (ratioX > 0.5)
                            {
                                value = previousCrossSlope + deltaY - (2.0 * deltaY * Math.Pow((deltaXY - deltaX), 2) / Math.Pow(deltaXY, 2));
                            }
                        }
                        else if (next.Type == SuperElevationTransitionType.ReverseCubic)
                        {
                            // Cubic ease r²(3 - 2r). At ratio 0.5 it gives exactly half of deltaY.
                            value = previousCrossSlope + (Math.Pow(ratioX, 2) * deltaY * (3 - (2 * ratioX)));
                        }
                        else if (next.Type == SuperElevationTransitionType.ReverseParabolicSymmetrical ||
                                    next.Type == SuperElevationTransitionType.ReverseParabolicNonSymmetrical1 ||
                                    next.Type == SuperElevationTransitionType.ReverseParabolicNonSymmetrical2
                                    )
                        {
                            // A flat span needs no shaping.
                            if (deltaY == 0)
                                value = previousCrossSlope;
                            else
                            {
                                double leftMeters = 0, rightMeters = 0;

                                if (next.Type == SuperElevationTransitionType.ReverseParabolicSymmetrical)
                                {
                                    // Symmetrical case
                                    double curveLength = next.NonLinearCurveLength * tension; // Change from metres to working units.

                                    // The constraint works this way: the left side has to be half specified length long, or if it's wider than the transition width, it's half the transition width.

                                    if (curveLength > (0.5 * deltaXY))
                                        curveLength = (0.5 * deltaXY);

                                    // Symmetric arcs use the scaled curve length, capped at half
                                    // the span, on both ends.
                                    leftMeters = rightMeters = curveLength;
                                }
                                else
                                {
                                    // Non-symmetrical cases

                                    string sagLengthStr = string.Empty;
                                    string crestLengthStr = string.Empty;
                                    // Arc lengths are read from named settings. When a setting is
                                    // missing or empty, the defaults are 45/55 for variant 1 and
                                    // 30/40 for variant 2.
                                    if (next.Type == SuperElevationTransitionType.ReverseParabolicNonSymmetrical1)
                                    {
                                        sagLengthStr = NamedSettings.GetExpandedVariable("CIVIL_SUPER_REVERSE_PARABOLIC_NONSYMMETRICAL_1_SAG");
                                        if (string.IsNullOrEmpty(sagLengthStr))
                                            sagLengthStr = "45";

                                        crestLengthStr = NamedSettings.GetExpandedVariable("CIVIL_SUPER_REVERSE_PARABOLIC_NONSYMMETRICAL_1_CREST");
                                        if (string.IsNullOrEmpty(crestLengthStr))
                                            crestLengthStr = "55";
                                    }
                                    else
                                    {
                                        sagLengthStr = NamedSettings.GetExpandedVariable("CIVIL_SUPER_REVERSE_PARABOLIC_NONSYMMETRICAL_2_SAG");
                                        if (string.IsNullOrEmpty(sagLengthStr))
                                            sagLengthStr = "30";

                                        crestLengthStr = NamedSettings.GetExpandedVariable("CIVIL_SUPER_REVERSE_PARABOLIC_NONSYMMETRICAL_2_CREST");
                                        if (string.IsNullOrEmpty(crestLengthStr))
                                            crestLengthStr = "40";
                                    }

                                    // Parsed with the invariant culture. A value that fails to
                                    // parse leaves 0.
                                    double nonsymmetricSag = 0, nonsymmetricCrest = 0;
                                    double.TryParse(crestLengthStr, System.Globalization.NumberStyles.Number, CultureInfo.InvariantCulture, out nonsymmetricSag);
                                    double.TryParse(sagLengthStr, System.Globalization.NumberStyles.Number, CultureInfo.InvariantCulture, out nonsymmetricCrest);

                                    // When both arcs together exceed the span, they are scaled
                                    // proportionally. Example: 45 + 55 over a span of 80 become 36
                                    // and 44.
                                    if (nonsymmetricSag + nonsymmetricCrest > deltaXY)
                                    {
                                        double sumTotal = nonsymmetricSag + nonsymmetricCrest;
                                        nonsymmetricSag = nonsymmetricSag * deltaXY / sumTotal;
                                        nonsymmetricCrest = nonsymmetricCrest * deltaXY / sumTotal;
                                    }

                                    // The longer or shorter arc is placed first depending on
                                    // whether the slope rises or falls across the span.
                                    if (previousCrossSlope < nextCrossSlope)
                                    {
                                        leftMeters = nonsymmetricCrest;
                                        rightMeters = nonsymmetricSag;
                                    }
                                    else
                                    {
                                        leftMeters = nonsymmetricSag;
                                        rightMeters = nonsymmetricCrest;
                                    }
                                }

                                double rightDistance = (deltaXY - rightMeters);
                                double absDeltaY = Math.Abs(deltaY);

                                // tanA0 is the straight section's rate, and tanA1 and tanA2 are
                                // the rises covered by the two arcs. Example: span 100, change
                                // 0.04, arcs of 20 give 0.0005, 0.005 and 0.005.
                                double tanA0 = (2.0 * absDeltaY) / (((2 * deltaXY)) - (leftMeters + rightMeters));
                                double tanA1 = (leftMeters * absDeltaY) / (((2 * deltaXY)) - (leftMeters + rightMeters));
                                double tanA2 = (rightMeters * absDeltaY) / (((2 * deltaXY)) - (leftMeters + rightMeters));

                                // Radii of the end arcs. A zero arc length gives radius 0. In the
                                // example, r0 = (400 + 0.000025) / 0.01, about 40000.
                                double r0 = (tanA1 == 0) ? 0 : ((leftMeters * leftMeters) + (tanA1 * tanA1)) / (2.0 * tanA1);
                                double r2 = (tanA2 == 0) ? 0 : ((rightMeters * rightMeters) + (tanA2 * tanA2)) / (2.0 * tanA2);

                                if (deltaX <= leftMeters)
                                {
                                    // Inside the left arc. At deltaX 20 this gives about 0.005,
                                    // which equals tanA1, so the arc meets the straight section
                                    // smoothly.
                                    double y = Math.Abs(r0) - Math.Sqrt(Math.Pow(r0, 2.0) - Math.Pow(deltaX, 2.0));

                                    if (nextCrossSlope >= previousCrossSlope)
                                    {
                                        value = previousCrossSlope + y;
                                    }
                                    else
                                    {
                                        value = previousCrossSlope - y;
                                    }

                                }
                                else if (leftMeters <= deltaX && deltaX <= rightDistance)
                                {
                                    // Straight section. In the example deltaX 80 gives 0.005 +
                                    // 0.0005 * 60 = 0.035.
                                    double y = tanA1 + (tanA0 * (deltaX - leftMeters));

                                    if (nextCrossSlope >= previousCrossSlope)
                                    {
                                        value = previousCrossSlope + y;
                                    }
                                    else
                                    {
                                        value = previousCrossSlope - y;
                                    }
                                }
                                else if (deltaX >= rightDistance)
                                {
                                    // Inside the right arc, measured back from the end. At deltaX
                                    // 80 it gives 0.04 - 0.005 = 0.035, matching the straight
                                    // section.
                                    double y = absDeltaY - (Math.Abs(r2) - Math.Sqrt(Math.Pow(r2, 2.0) - Math.Pow(deltaXY - deltaX, 2.0)));

                                    if (nextCrossSlope >= previousCrossSlope)
                                    {
                                        value = previousCrossSlope + y;
                                    }
                                    else
                                    {
                                        value = previousCrossSlope - y;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // True for every covered station, including when there are no transitions and the
            // normal slope was returned.
            return true;
        }

        /// <summary>
        /// Gets the hash, sorted by key, of names of SuperElevationTransitionEntity objects and a class with data
        /// as input values for XML Schema objects.
        /// </summary>
        public void GetXmlPointData(ref Dictionary<string, TransitionData> list)
        {
            // Exports each valid, non-ignored transition in sorted order, keyed by section name, a
            // space and the transition name.
            foreach (SuperElevationTransitionEntity transition in SuperTransitionsSortedList)
            {
                if (transition.IsValid() && !transition.Ignore)
                {
                    string key = ParentSuperElevationSection.Name + " " + transition.Name;

                    // Duplicate keys get the first free numeric suffix. Example: if K and K_1 both
                    // exist, the new key is K_2.
                    if (list.ContainsKey(key))
                    {
                        int i = 0;

                        while (list.ContainsKey(key + "_" + ++i))
                        {
                            //We can't ever infinitely loop here.
                            continue;
                        }

                        key += "_" + i;
                    }

                    // Every field is assigned before the Add. The slope constraint value is always
                    // 0, and the station uses the adjusted distance.
                    TransitionData data;

                    // Constraint parents are exported by name, with an empty string when the
                    // parent is missing.
                    data.DistanceConstraintParent1 = transition.DistanceConstraintTransition1 != null
                        ? transition.DistanceConstraintTransition1.Name
                        : string.Empty;
                    data.DistanceConstraintParent2 = transition.DistanceConstraintTransition2 != null
                    ? transition.DistanceConstraintTransition2.Name
                    : string.Empty;
                    data.DistanceConstraintType = transition.DistanceConstraintType;
                    data.DistanceConstraintValue = transition.DistanceConstraintOffset;
                    data.IsDistanceConstrained = transition.IsDistanceConstrained;
                    data.IsLeftPivot = transition.IsLeftEdgePivot;
                    data.IsSlopeConstrained = transition.IsSlopeConstrained;
                    data.NonLinearCurveLength = transition.NonLinearCurveLength;
                    data.SlopeConstraintParent1 = transition.SlopeConstraintTransition1 != null
                    ? transition.SlopeConstraintTransition1.Name : string.Empty;
                    data.SlopeConstraintParent2 = transition.SlopeConstraintTransition2 != null
                    ? transition.SlopeConstraintTransition2.Name : string.Empty;
                    data.SlopeConstraintType = transition.SlopeConstraintType;
                    data.SlopeConstraintValue = 0;
                    data.Station = transition.AdjustedDistance;
                    data.TransitionType = transition.Type;
                    data.PointType = transition.BaseRDPointType;
                    data.Value = transition.CrossSlope;

                    // The suffix loop above guarantees the key is new, so Add does not hit a
                    // duplicate.
                    list.Add(key, data);
                }
            }
        }

        /// <summary>
        /// Gets the radius at the given super transition.
        /// </summary>
        /// <param name="transition">The transition to check for the radius.</param>
        /// <returns>The radius at the given transition; 0 if the given transition is not valid.</returns>
        public double GetRadiusAtTransition(SuperElevationTransitionEntity transition)
        {
            SuperElevationHelpers.CurveInfo curveInfo = null;
            ArcInfo secArc = null;

            //The curve set id is checked against the curve info count before it is used as an index.
            if (SuperTransitionsSortedList.Contains(transition) && transition.CurveSetID >= 0 && transition.CurveSetID < CurveInfo.Count)
            {
                curveInfo = CurveInfo[transition.CurveSetID];
            }
            else
            {
                return 0.0;
            }

            // The first arc is the default choice.
            if (curveInfo.Arcs.Count > 0 && curveInfo.Arcs[0] != null)
            {
                secArc = curveInfo.Arcs[0];
            }

            // Each later arc is chosen when the transition's adjusted station is at or beyond the
            // previous arc's stop station. Example: stops at 200 and 300 with a transition at 250
            // choose the second arc. At 320 they choose the third.
            for (int i = 1; i < curveInfo.Arcs.Count; ++i)
            {
                if (transition.AdjustedDistance >= curveInfo.Arcs[i - 1].m_dStopStn)
                {
                    secArc = curveInfo.Arcs[i];
                }
            }

            // Returns 0 when the curve set has no arcs.
            if (secArc != null)
            {
                return secArc.m_radius;
            }
            else
            {
                return 0.0;
            }
        }

        /// <summary>
        /// Determine if this element has been edited directly by a user, and
        /// who modified it.
        /// Used when figuring out whether we can move a control line, and who to ask if they want to let us do this.
        /// </summary>
        /// <param name="objectSpace">The IObjectTracker that allows us to verify that other objects are still valid.</param>
        /// <returns>Boolean, True is this object is unresolved, False otherwise.</returns>
        public bool IsUnresolved(IObjectTracker objectSpace)
        {
            // A missing rule also counts as unresolved.
            return Rule == null || Rule.IsUnresolved(objectSpace);
        }

        /// <summary>
        /// Project a 3D data space point onto the chain control line of this super elevation section.
        /// </summary>
        /// <param name="point">The 3D point to project.</param>
        /// <returns>Returns the closest projection onto the control line, null if something goes wrong.</returns>
        public LinearPoint ProjectPointToSuperStation(Bentley.GeometryNET.DPoint3d point)
        {
            // Null when the section rule is unreachable. Otherwise the section rule does the
            // projection.
            if (ParentSuperElevationSectionRule == null)
                return null;

            return ParentSuperElevationSectionRule.ProjectPointToSuperStation(point);
        }

        /// <summary>
        /// Returns the linear control point of the given control line, provided the input station.
        /// </summary>
        /// <param name="station">The station to match.</param>
        /// <param name="element">The element where the point will be created at.</param>
        /// <returns>Returns the linear control point of the given element, provided the input station.</returns>
        public LinearPoint ProjectSuperStationToLinearElement(double station, LinearElement element)
        {
            if (ParentSuperElevationSectionRule == null)
                return null;

            return ParentSuperElevationSectionRule.ProjectSuperStationToLinearElement(station, element);
        }

        /// <summary>
        /// Forces this element to call persistchanges when it's done being modified.
        /// </summary>
        /// <param name="objectSpace">The IObjectTracker of the model.</param>
        public void ReDraw(IObjectTracker objectSpace)
        {
            // The touch count is raised before persisting, so the persisted state carries the new
            // count.
            this.Touch();
            objectSpace.PersistChanges(this);
        }

        /// <summary>
        /// Remove the super transitions collection within the international super elevation rule.
        /// </summary>
        public void RemoveSuperTransitions()
        {
            if (Rule != null)
                Rule.RemoveSuperTransitions();
        }

        /// <summary>
        /// Sets the name of this super elevation, and makes sure it's available.
        /// </summary>
        /// <param name="objectSpace">The IObjectTracker of the model.</param>
        /// <param name="name">Proposed new name.</param>
        public void SetName(IObjectTracker objectSpace, string name)
        {
            // Does nothing without an object tracker or a hosting set.
            if (objectSpace != null && NamedEntitySet != null)
            {
                // The set chooses a free name based on the proposed one, renames this entity from
                // its current name, and then the set itself is persisted.
                string newName = NamedEntitySet.GetNextAvailableName(name, string.Empty);
                NamedEntitySet.Rename(this.Name, newName);

                objectSpace.PersistChanges(this.NamedEntitySet);
            }
        }

        /// <summary>
        /// Gets the point name of the given super elevation transition.
        /// </summary>
        /// <param name="entity">The entity to return the name of.</param>
        /// <returns>On success, the name of the given entity, otherwise an empty string.</returns>
        internal string GetPointName(SuperElevationTransitionEntity entity)
        {
            // Rebuilds every point name in sorted order, so the suffix depends on position.
            // Example: two transitions that round to the same station S get S and S_1.
            if (entity != null)
            {
                List<string> uniqueNames = new List<string>();

                // The section is put into compute mode for the whole scan. Each exit path below
                // calls EndCompute to keep the pair balanced.
                this.ParentSuperElevationSection.BeginCompute(true);

                foreach (SuperElevationTransitionEntity superTransition in this.SuperTransitionsSortedList)
                {
                    // Names come from the transition's station, rounded and formatted against the
                    // base horizontal's stationing.
                    string uniqueName = GetStationForPointName(BaseHorizontal, superTransition.DistanceEntry);

                    //Ensure uniqueness of all names with underscore and integer suffix.
                    if (uniqueNames.Contains(uniqueName))
                    {
                        int i = 0;

                        while (uniqueNames.Contains(uniqueName + "_" + ++i))
                        {
                            //We can't ever infinitely loop here.
                            continue;
                        }

                        uniqueName += "_" + i;
                    }

                    // Returns as soon as the requested entity is reached, so later names are never
                    // computed.
                    if (superTransition == entity)
                    {
                        this.ParentSuperElevationSection.EndCompute();

                        return uniqueName;
                    }

                    uniqueNames.Add(uniqueName);
                }

                this.ParentSuperElevationSection.EndCompute();
            }

            // Empty when the entity is null or is not among this line's sorted transitions.
            return string.Empty;
        }

        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        internal void Touch()
        {
            // Raises the counter read through TouchCount. ReDraw calls it before persisting.
            m_touchCount = m_touchCount + 1;
        }

        /// <summary>
        /// Calculates the super at a given distance on a reverse parabolic curve.
        /// </summary>
        /// <param name="point">The start point (distance, slope) of the half of the reverse parabolic curve</param>
        /// <param name="r">The steepness of the parabola</param>
        /// <param name="distance">The distance at which to calculate a super</param>
        /// <param name="firstCurve">Whether this distance occurs on the first half or the second half of the parabola</param>
        /// <returns>The super at the given distance</returns>
        private double CalculateSlopeOnReverseParabolicCurve(DPoint2d point, double r, double distance, bool firstCurve)
        {
            // The first half rises from the start point as y0 + r(x - x0)². The second half comes
            // down into the end point as y0 - r(x - x0)². Together they meet at the midpoint.
            if (firstCurve)
                return point.Y + r * Math.Pow(distance - point.X, 2.0);
            else
                return point.Y - r * Math.Pow(distance - point.X, 2.0);
        }

        private string GetStationForPointName(LinearEntity2dInPlan horizontal, DistanceAlongEntry distanceEntry)
        {
            string station = string.Empty;

            if (distanceEntry != null)
            {
                // Rounds the distance to a whole value and formats it with the provider registered
                // under the fixed key, using the horizontal's stationing when one exists.
                station = FormattingProvidersManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"].FormatValue(Math.Round(distanceEntry.Value), horizontal != null && horizontal.StationingEntity != null ? horizontal.StationingEntity.Stationing : null);

                // Anything from the first period on is cut off, leaving the whole-station text.
                if (station.Contains("."))
                {
                    return station.Substring(0, station.IndexOf("."));
                }
            }

            return station;
        }

        /// <summary>
        /// Evaluates a reverse parabola made of two halves meeting at the midpoint. The curve is
        /// sampled every sixteenth of the span and read by linear interpolation between samples.
        /// </summary>
        private double GetReverseParabolicSlopeValue(double startDistance, double startCrossSlope, double endDistance, double endCrossSlope, double distance)
        {
            DPoint2d point1 = new DPoint2d(startDistance, startCrossSlope);
            DPoint2d point2 = new DPoint2d(endDistance, endCrossSlope);
            DPoint2d midPoint = new DPoint2d(0.5 * (startDistance + endDistance), 0.5 * (startCrossSlope + endCrossSlope));

            double deltaDistance = point2.X - point1.X;
            double deltaSlope = point2.Y - point1.Y;

            // r makes each half cover half the slope change. Example: 0 to 0.04 over 100 gives r =
            // 8e-6, and at the midpoint 50 the value is 8e-6 * 2500 = 0.02.
            double r = (2 * deltaSlope) / Math.Pow(deltaDistance, 2);
            //Stroke size is in distance since these are all linear points.
            double strokeSize = (deltaDistance / 16);

            //If our distance is the midpoint, special case it.
            if (distance == midPoint.X)
            {
                return CalculateSlopeOnReverseParabolicCurve(point1, r, midPoint.X, true);
            }

            // Before the midpoint, the sample interval containing the distance is found. Example:
            // distance 10 lies between 6.25 and 12.5, giving 0.0003125 + 0.0009375 * 0.6 =
            // 0.000875.
            if (distance < midPoint.X)
            {
                //if our distance is before the midpoint, use the first half of the reverse parabola
                for (double i = point1.X; i <= midPoint.X; i += strokeSize)
                {
                    double j = i + strokeSize;

                    // Exact matches on a sample station return the curve value directly. These are
                    // exact double comparisons.
                    if (distance == i)
                    {
                        return CalculateSlopeOnReverseParabolicCurve(point1, r, i, true);
                    }
                    else if (distance == j)
                    {
                        return CalculateSlopeOnReverseParabolicCurve(point1, r, j, true);
                    }
                    else if (distance > i && distance < j)
                    {
                        DPoint2d low = new DPoint2d(i, CalculateSlopeOnReverseParabolicCurve(point1, r, i, true));
                        DPoint2d upper = new DPoint2d(j, CalculateSlopeOnReverseParabolicCurve(point1, r, j, true));

                        double slope = low.Y + (upper.Y - low.Y) * (distance - low.X) / (upper.X - low.X);

                        return slope;
                    }
                }

            }
            else
            {
                //If the distance is after the midpoint, use the second half of the reverse parabola
                for (double i = midPoint.X; i <= point2.X; i += strokeSize)
                {
                    double j = i + strokeSize;

                    if (distance == i)
                    {
                        return CalculateSlopeOnReverseParabolicCurve(point2, r, i, false);
                    }
                    else if (distance == j)
                    {
                        return CalculateSlopeOnReverseParabolicCurve(point2, r, j, false);
                    }
                    else if (distance > i && distance < j)
                    {
                        DPoint2d low = new DPoint2d(i, CalculateSlopeOnReverseParabolicCurve(point2, r, i, false));
                        DPoint2d upper = new DPoint2d(j, CalculateSlopeOnReverseParabolicCurve(point2, r, j, false));

                        double slope = low.Y + (upper.Y - low.Y) * (distance - low.X) / (upper.X - low.X);

                        return slope;
                    }
                }
            }

            //Should never get here.
            return 0.0;
        }

        /// <summary>
        /// Builds sample points every sixteenth of the span: first half from the start up to the
        /// midpoint, then second half after the midpoint up to the end.
        /// </summary>
        private List<DPoint2d> StrokeReverseParabolic(double startDistance, double startCrossSlope, double endDistance, double endCrossSlope)
        {
            List<DPoint2d> points = new List<DPoint2d>();
            DPoint2d point1 = new DPoint2d(startDistance, startCrossSlope);
            DPoint2d point2 = new DPoint2d(endDistance, endCrossSlope);

            DPoint2d midPoint = new DPoint2d(0.5 * (startDistance + endDistance), 0.5 * (startCrossSlope + endCrossSlope));

            double deltaDistance = point2.X - point1.X;
            double deltaSlope = point2.Y - point1.Y;

            double r = (2 * deltaSlope) / Math.Pow(deltaDistance, 2);

            //Stroke size is in distance since these are all linear points.
            double strokeSize = (deltaDistance / 16);

            if (point1.X < midPoint.X)
            {
                DPoint2d point = new DPoint2d();
                int counter = 0;
                bool done = false;

                while (!done)
                {
                    point.X = point1.X + strokeSize * counter;

                    if (point.X > midPoint.X)
                    {
                        done = true;
                    }
                    else if (point.X >= point1.X)
                    {
                        point.Y = CalculateSlopeOnReverseParabolicCurve(point1, r, point.X, true);
                        points.Add(point);
                    }

                    counter++;
                }
            }

            if (point2.X >= midPoint.X)
            {
                DPoint2d point = new DPoint2d();
                int counter = 1;
                bool done = false;

                while (!done)
                {
                    point.X = midPoint.X + strokeSize * counter;

                    if (point.X > point2.X)
                    {
                        done = true;
                    }
                    else if (point.X > midPoint.X)
                    {
                        point.Y = CalculateSlopeOnReverseParabolicCurve(point2, r, point.X, false);
                        points.Add(point);
                    }

                    counter++;
                }
            }

            return points;
        }

        /// <summary>
        /// Replacing the holder does not clear the cached rule. Rule reads the holder only while
        /// its cached field is still null.
        /// </summary>
        internal IObjectHolder SuperElevationNamedEntityRuleHolder
        {
            get { return m_superElevationNamedEntityRuleHolder; }
            set { m_superElevationNamedEntityRuleHolder = value; }
        }
    }
}
