/*
 * Represents one transition point of a super elevation, and most of its data and behaviour comes
 * from two rule objects reached through object holders: its own transition rule (Rule) and the
 * parent super elevation rule (ParentSuperElevationRule). Each rule is read from its holder on
 * first use and cached in a field, and the parent super elevation and section are reached from the
 * parent rule, one link after another. Nearly every accessor first checks that the rule it needs
 * exists. When it doesn't, a getter returns a fixed fallback (null, 0, NaN, false, an empty string
 * or a default enum value) and a setter does nothing. The entity itself stores only a few local
 * values: an internal point name, a curve set ID, an overlap adjustment type, a customization flag
 * and a touch counter. GetCurveNumber turns the transition's point type and distance into a
 * one-based curve index, using the curve list of the parent rule.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// Super elevation transition entity.
    /// </summary>
    public class SuperElevationTransitionEntity : Entity
    {
        /// <summary>
        /// Counter that only Touch raises and only the internal TouchCount setter can reset; it
        /// starts at zero for every new entity.
        /// </summary>
        private int m_touchCount = 0;
        /// <summary>
        /// Cached point name without the super elevation prefix; while it is null or empty, Name
        /// asks the parent super elevation for it again, and UpdateName always overwrites it.
        /// </summary>
        private string m_name = String.Empty;

        /// <summary>
        /// Stored as given through OverlapAdjustmentType; it starts at None and nothing in this
        /// class reads it.
        /// </summary>
        private SuperElevationOverlapAdjustmentType m_overlapAdjustmentType = SuperElevationOverlapAdjustmentType.None;
        /// <summary>
        /// Plain flag exposed through AdjustedForCustomization; nothing in this class reads it.
        /// </summary>
        private bool m_adjustedForCustomization = false;

        /// <summary>
        /// Holder for the parent super elevation rule; ParentSuperElevationRule reads it through
        /// the internal property, so replacing the holder takes effect only while no rule has been
        /// cached yet.
        /// </summary>
        private IObjectHolder m_superElevationNamedEntityRuleHolder = new ObjectHolder();
        /// <summary>
        /// Holder for this transition's own rule; the special constructor fills it, and Rule reads
        /// it through the internal property.
        /// </summary>
        private IObjectHolder m_superElevationTransitionEntityRuleHolder = new ObjectHolder();

        /// <summary>
        /// Cache for ParentSuperElevationRule; once it holds a rule, later changes to the holder or
        /// its reference are no longer seen.
        /// </summary>
        private SuperElevationNamedEntityRule m_superElevationNamedEntityRule;
        /// <summary>
        /// Cache for Rule; once set, it keeps the first non-null rule found in the transition rule
        /// holder, even if the holder changes later.
        /// </summary>
        private SuperElevationTransitionEntityRule m_superElevationTransitionEntityRule;

        /// <summary>
        /// Plain stored ID set from outside; this class only stores it and returns it.
        /// </summary>
        private int m_curveSetID;

        /// <summary>
        /// Constructor
        /// </summary>
        protected SuperElevationTransitionEntity()
        { ; }

        /// <summary>
        /// Internal function to create.
        /// </summary>
        /// <returns>New super elevation transition entity.</returns>
        internal static SuperElevationTransitionEntity Create()
        {
            // Puts nothing in either holder, so until a caller sets the holders, Rule and
            // ParentSuperElevationRule depend only on what the default ObjectHolder returns.
            return new SuperElevationTransitionEntity();
        }

        /// <summary>
        /// Constructor to create special transitions.
        /// </summary>
        /// <param name="civilModel">Civil model.</param>
        /// <param name="distanceAlong">Distance.</param>
        /// <param name="crossSlope">Cross slope.</param>
        /// <param name="pivotEdge">Pivot edge.</param>
        /// <param name="transitionType">Transition type.</param>
        /// <param name="pointType">Point type.</param>
        /// <param name="nonLinearCurveLength">Non linear curve length.</param>
        /// <param name="reference">Reference - which is used to create link between internal distance.</param>
        internal SuperElevationTransitionEntity(CivilModel civilModel,
                                                DistanceAlongEntry distanceAlong,
                                                SlopeEntry crossSlope,
                                                OptionEntry<PivotEdgeType> pivotEdge,
                                                OptionEntry<SuperElevationTransitionType> transitionType,
                                                OptionEntry<RDSuperPointType> pointType,
                                                double nonLinearCurveLength,
                                                LinearEntity2dInPlan reference)
        {
            // Builds this transition's own rule from the given entries and stores it in the
            // transition rule holder, so Rule can find it on first access; the parent rule holder
            // keeps its default and must be set separately before any parent-based value becomes
            // available.
            m_superElevationTransitionEntityRuleHolder.ObjectReference = new SuperElevationTransitionEntityRule(civilModel, distanceAlong, crossSlope, pivotEdge, transitionType, pointType, nonLinearCurveLength, reference);
        }

        /// <summary>
        /// Gets/Set Name.
        /// </summary>
        public string InternalName
        {
            // Returns the stored name as it is, with no lookup; Name is the accessor that fills it
            // in when it is empty.
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// Set/Gets curve Set ID
        /// </summary>
        public int CurveSetID
        {
            // No check or side effect; any integer is accepted.
            get { return m_curveSetID; }
            set { m_curveSetID = value; }
        }

        /// <summary>
        /// Gets/Set overlap Adjustment Type
        /// </summary>
        public SuperElevationOverlapAdjustmentType OverlapAdjustmentType
        {
            // Stored only; setting it does not touch either rule.
            get { return m_overlapAdjustmentType; }
            set { m_overlapAdjustmentType = value; }
        }

        /// <summary>
        /// Gets/Set adjusted for customization
        /// </summary>
        public bool AdjustedForCustomization
        {
            // Stored only; setting it does not touch either rule.
            get { return m_adjustedForCustomization; }
            set { m_adjustedForCustomization = value; }
        }

        /// <summary>
        /// Parent super elevation section.
        /// </summary>
        public SuperElevationSectionNamedEntity ParentSuperElevationSection
        {
            // Goes up two links, first to the parent super elevation and then to its section, and
            // returns null if the parent super elevation is missing.
            get
            {
                if (ParentSuperElevation == null)
                    return null;

                return ParentSuperElevation.ParentSuperElevationSection;
            }
        }

        /// <summary>
        /// Parent super elevation section rule.
        /// </summary>
        public SuperElevationSectionNamedEntityRule ParentSuperElevationSectionRule
        {
            // Same path as ParentSuperElevationSection, but returns the section's rule object
            // instead of the section entity.
            get
            {
                if (ParentSuperElevation == null)
                    return null;

                return ParentSuperElevation.ParentSuperElevationSectionRule;
            }
        }

        /// <summary>
        /// Parent super elevation.
        /// </summary>
        public SuperElevationNamedEntity ParentSuperElevation
        {
            // The parent super elevation is not stored on this entity; it is the target of the
            // parent rule, so it is null whenever that rule can't be found.
            get
            {
                if (ParentSuperElevationRule == null)
                    return null;

                return ParentSuperElevationRule.TargetSuperElevation;
            }
        }

        /// <summary>
        /// Gets super elevation entity rule.
        /// </summary>
        public SuperElevationNamedEntityRule ParentSuperElevationRule
        {
            // Lazy lookup: while the cache is null, every call reads the holder again, and the
            // "as" cast turns a reference of any other type into null instead of throwing.
            get
            {
                if (m_superElevationNamedEntityRule == null)
                    m_superElevationNamedEntityRule = SuperElevationNamedEntityRuleHolder.ObjectReference as SuperElevationNamedEntityRule;

                return m_superElevationNamedEntityRule;
            }
        }

        /// <summary>
        /// Gets super elevation transition rule.
        /// </summary>
        public SuperElevationTransitionEntityRule Rule
        {
            // Lazy lookup, as with the parent rule: nothing is cached until the holder returns an
            // actual SuperElevationTransitionEntityRule, so the accessors below keep retrying on
            // every call until then.
            get
            {
                if (m_superElevationTransitionEntityRule == null)
                    m_superElevationTransitionEntityRule = SuperElevationTransitionEntityRuleHolder.ObjectReference as SuperElevationTransitionEntityRule;

                return m_superElevationTransitionEntityRule;
            }
        }

        /// <summary>
        /// Gets cross slope entry
        /// </summary>
        public SlopeEntry CrossSlopeEntry
        {
            // Passes the rule's entry through directly; the numeric value with its NaN fallback is
            // in CrossSlope.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.CrossSlopeEntry;
            }
        }

        /// <summary>
        /// Gets distance entry
        /// </summary>
        public DistanceAlongEntry DistanceEntry
        {
            // Returns the rule's distance entry itself; the Distance property reads the number
            // through the rule instead.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.DistanceEntry;
            }
        }

        /// <summary>
        /// Gets/Set PivotEdge
        /// </summary>
        public OptionEntry<PivotEdgeType> PivotEdge
        {
            get
            {
                if (Rule == null)
                    return null;

                return Rule.PivotEdge;
            }
            // With no rule, the assigned value is dropped without any error, so a caller can't
            // tell whether the pivot edge was stored.
            set
            {
                if (Rule != null)
                    Rule.PivotEdge = value;
            }
        }

        /// <summary>
        /// Get/Set Transition type
        /// </summary>
        public OptionEntry<SuperElevationTransitionType> TransitionType
        {
            get
            {
                if (Rule == null)
                    return null;

                return Rule.TransitionType;
            }
            // Does nothing when no rule exists; otherwise assigns the entry object to the rule.
            set
            {
                if (Rule != null)
                    Rule.TransitionType = value;
            }
        }

        /// <summary>
        /// Get/Set RDPointType
        /// </summary>
        public OptionEntry<RDSuperPointType> PointType
        {
            get
            {
                if (Rule == null)
                    return null;

                return Rule.PointType;
            }
            // Does nothing when no rule exists; BaseRDPointType and GetCurveNumber read this
            // entry, so changing it changes their results.
            set
            {
                if (Rule != null)
                    Rule.PointType = value;
            }
        }

        /// <summary>
        /// Get/Set NonLinearCurveLength
        /// </summary>
        public double NonLinearCurveLength
        {
            // Falls back to 0, not NaN, when there is no rule, unlike RuleNonLinearCurveLength
            // below.
            get
            {
                if (Rule == null)
                    return 0;

                return Rule.NonLinearCurveLength;
            }
            set
            {
                if (Rule != null)
                    Rule.NonLinearCurveLength = value;
            }
        }

        /// <summary>
        /// Get/Set Ignore
        /// </summary>
        public bool Ignore
        {
            get
            {
                if (Rule == null)
                    return false;

                return Rule.Ignore;
            }
            // With no rule, the flag is not stored anywhere, and the getter keeps returning false.
            set
            {
                if (Rule != null)
                    Rule.Ignore = value;
            }
        }

        /// <summary>
        /// Gets whether the pivot is the left edge.
        /// </summary>
        public bool IsLeftEdgePivot
        {
            // A missing pivot entry counts as a left-edge pivot, matching the LeftEdge fallback in
            // PivotType.
            get
            {
                if (PivotEdge == null)
                    return true;

                return PivotEdge.Value == PivotEdgeType.LeftEdge;
            }
        }

        /// <summary>
        /// Gets cross slope
        /// </summary>
        public double CrossSlope
        {
            // NaN, not 0, marks a missing slope, so arithmetic done with it yields NaN instead of
            // a real-looking zero.
            get
            {
                if (CrossSlopeEntry == null)
                    return double.NaN;

                return CrossSlopeEntry.Value;
            }
        }

        /// <summary>
        /// Gets pivotType
        /// </summary>
        public PivotEdgeType PivotType
        {
            // Same fallback as IsLeftEdgePivot; SuperOffset and PivotOffset pick their edge from
            // this value.
            get
            {
                if (PivotEdge == null)
                    return PivotEdgeType.LeftEdge;

                return PivotEdge.Value;
            }
        }

        /// <summary>
        /// Gets transition type
        /// </summary>
        public SuperElevationTransitionType Type
        {
            // With no transition type entry, the transition is reported as Linear.
            get
            {
                if (TransitionType == null)
                    return SuperElevationTransitionType.Linear;

                return TransitionType.Value;
            }
        }

        /// <summary>
        /// Gets RD point type
        /// </summary>
        public RDSuperPointType RDPointType
        {
            // UndefinedType is returned when there is no point type entry, which makes
            // GetCurveNumber return 0.
            get
            {
                if (PointType == null)
                    return RDSuperPointType.UndefinedType;

                return PointType.Value;
            }
        }

        /// <summary>
        /// Gets base RD point type, ignoring the in/out variant.
        /// </summary>
        public RDSuperPointType BaseRDPointType
        {
            // Folds each In and Out variant into its base type; for example, FullSuperOut and
            // FullSuperIn both give FullSuper, and NormalCrownIn gives NormalCrown.
            get
            {
                if (PointType != null)
                {
                    switch (PointType.Value)
                    {
                        case RDSuperPointType.FullSuper:
                        case RDSuperPointType.FullSuperIn:
                        case RDSuperPointType.FullSuperOut:
                            return RDSuperPointType.FullSuper;

                        case RDSuperPointType.NormalCrown:
                        case RDSuperPointType.NormalCrownIn:
                        case RDSuperPointType.NormalCrownOut:
                            return RDSuperPointType.NormalCrown;

                        case RDSuperPointType.ReverseCrown:
                        case RDSuperPointType.ReverseCrownIn:
                        case RDSuperPointType.ReverseCrownOut:
                            return RDSuperPointType.ReverseCrown;

                        case RDSuperPointType.SuperRunoff:
                        case RDSuperPointType.SuperRunoffIn:
                        case RDSuperPointType.SuperRunoffOut:
                            return RDSuperPointType.SuperRunoff;

                        // Start and end points have no In or Out variants and are returned
                        // unchanged.
                        case RDSuperPointType.StartPoint:
                            return RDSuperPointType.StartPoint;

                        case RDSuperPointType.EndPoint:
                            return RDSuperPointType.EndPoint;
                    }
                }

                // Reached when there is no point type entry, or when the value matches none of the
                // cases above, including UndefinedType itself.
                return RDSuperPointType.UndefinedType;
            }
        }

        /// <summary>
        /// Gets base horizontal linear element in un-transformed space
        /// </summary>
        public LinearEntity2d BaseHorizontal2d
        {
            // The geometry belongs to the parent super elevation rule; the transition keeps no
            // copy of it.
            get
            {
                if (ParentSuperElevationRule == null)
                    return null;

                return ParentSuperElevationRule.BaseHorizontal2d;
            }
        }

        /// <summary>
        /// Gets base horizontal linear element in transformed space
        /// </summary>
        public LinearEntity2dInPlan BaseHorizontal
        {
            // Same source as BaseHorizontal2d, but in the transformed plan space.
            get
            {
                if (ParentSuperElevationRule == null)
                    return null;

                return ParentSuperElevationRule.BaseHorizontal;
            }
        }

        /// <summary>
        /// Gets partial horizontal element cut-off by transitions.
        /// </summary>
        public LinearEntity2dInPlan PartialHorizontal
        {
            // Taken from the parent rule; null when that rule is missing.
            get
            {
                if (ParentSuperElevationRule == null)
                    return null;

                return ParentSuperElevationRule.PartialHorizontal;
            }
        }

        /// <summary>
        /// Gets/Set Adjusted Distance
        /// </summary>
        public double AdjustedDistance
        {
            // With no transition rule, this falls back to the parent's adjusted start distance,
            // which is 0 when the parent rule is missing too; the setter is ignored in that case.
            get
            {
                if (Rule == null)
                    return AdjustedStartDistance;

                return Rule.AdjustedDistance;
            }
            set
            {
                if (Rule != null)
                    Rule.AdjustedDistance = value;
            }
        }

        /// <summary>
        /// Get/Set distance.
        /// </summary>
        public double Distance
        {
            // Uses the same fallback as AdjustedDistance, the parent's adjusted start distance and
            // not its raw StartDistance. GetCurveNumber compares curve ranges against this value.
            get
            {
                if (Rule == null)
                    return AdjustedStartDistance;

                return Rule.Distance;
            }
            set
            {
                if (Rule != null)
                    Rule.Distance = value;
            }
        }

        /// <summary>
        /// Gets adjusted start distance
        /// </summary>
        public double AdjustedStartDistance
        {
            // Returns 0 when there is no parent rule, and that 0 is also what Distance and
            // AdjustedDistance then return.
            get
            {
                if (ParentSuperElevationRule == null)
                    return 0;

                return ParentSuperElevationRule.AdjustedStartDistance;
            }
        }

        /// <summary>
        /// Gets start distance
        /// </summary>
        public double StartDistance
        {
            // Returns 0 when there is no parent rule, the same as the other three start and end
            // distances.
            get
            {
                if (ParentSuperElevationRule == null)
                    return 0;

                return ParentSuperElevationRule.StartDistance;
            }
        }

        /// <summary>
        /// Gets adjusted end distance
        /// </summary>
        public double AdjustedEndDistance
        {
            // Returns 0 when there is no parent rule, so a missing rule can't be told apart from a
            // real zero.
            get
            {
                if (ParentSuperElevationRule == null)
                    return 0;

                return ParentSuperElevationRule.AdjustedEndDistance;
            }
        }

        /// <summary>
        /// Gets end distance
        /// </summary>
        public double EndDistance
        {
            // Returns 0 when there is no parent rule.
            get
            {
                if (ParentSuperElevationRule == null)
                    return 0;

                return ParentSuperElevationRule.EndDistance;
            }
        }

        /// <summary>
        /// Gets name of Point in Super elevation.
        /// </summary>
        public string Name
        {
            // Builds "<super elevation name> - <point name>" and fills the point name on first
            // use; for example, a super elevation named SE1 with point name NC gives "SE1 - NC".
            get
            {
                if (ParentSuperElevation != null)
                {
                    // Don't want to keep calling unnecessarily.
                    if (string.IsNullOrEmpty(InternalName))
                        InternalName = ParentSuperElevation.GetPointName(this);

                    // If GetPointName returns an empty string, InternalName stays empty and the
                    // lookup runs again on the next call.
                    return ParentSuperElevation.Name + " - " + InternalName;
                }

                // With no parent super elevation, the name is empty and InternalName is left
                // unchanged.
                return string.Empty;
            }
        }

        /// <summary>
        /// Gets super offset.
        /// </summary>
        public double SuperOffset
        {
            // Chooses the inside or outside edge offset from the pivot type and the side of the
            // centerline. Left pivot with a left side gives the inside offset, left pivot with any
            // other side gives the outside offset, and for any other pivot type the choice is
            // reversed.
            get
            {
                if (ParentSuperElevation != null)
                {
                    if (PivotType == PivotEdgeType.LeftEdge)
                    {
                        // The two enums are compared by their underlying integer values, because
                        // SideOfCenterline and Geometry.Side are separate types.
                        if ((int)ParentSuperElevation.SideOfCenterline == (int)Bentley.RalmeNo.Geometry.Side.Left)
                            return ParentSuperElevation.InsideEdgeOffset;

                        return ParentSuperElevation.OutsideEdgeOffset;
                    }

                    // Every pivot type other than LeftEdge takes this branch, so the outside and
                    // inside choices are the reverse of the left-edge case.
                    if ((int)ParentSuperElevation.SideOfCenterline == (int)Bentley.RalmeNo.Geometry.Side.Left)
                        return ParentSuperElevation.OutsideEdgeOffset;

                    return ParentSuperElevation.InsideEdgeOffset;
                }

                // Returns 0 with no parent super elevation, the same as PivotOffset.
                return 0;
            }
        }

        /// <summary>
        /// Gets Pivot offset.
        /// </summary>
        public double PivotOffset
        {
            // Always picks the edge opposite to the one SuperOffset picks, for the same pivot type
            // and side, so the two properties together give both edge offsets.
            get
            {
                if (ParentSuperElevation != null)
                {
                    if (PivotType == PivotEdgeType.LeftEdge)
                    {
                        if ((int)ParentSuperElevation.SideOfCenterline == (int)Bentley.RalmeNo.Geometry.Side.Left)
                            return ParentSuperElevation.OutsideEdgeOffset;

                        return ParentSuperElevation.InsideEdgeOffset;
                    }

                    // Every pivot type other than LeftEdge takes this branch, which reverses the
                    // left-edge choice.
                    if ((int)ParentSuperElevation.SideOfCenterline == (int)Bentley.RalmeNo.Geometry.Side.Left)
                        return ParentSuperElevation.InsideEdgeOffset;

                    return ParentSuperElevation.OutsideEdgeOffset;
                }

                return 0;
            }
        }

        /// <summary>
        /// Gets/Sets Distance constraint type
        /// </summary>
        public OptionEntry<SuperElevationDistanceConstraintType> DistanceConstraintTypeEntry
        {
            // Passes the entry through to the rule in both directions; the setter does nothing
            // when there is no rule.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.DistanceConstraintTypeEntry;
            }
            set
            {
                if (Rule != null)
                    Rule.DistanceConstraintTypeEntry = value;
            }
        }

        /// <summary>
        /// Gets/Sets slope constraint type entry
        /// </summary>
        public OptionEntry<SuperElevationSlopeConstraintType> SlopeConstraintTypeEntry
        {
            // Passes the entry through to the rule in both directions; the setter does nothing
            // when there is no rule.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.SlopeConstraintTypeEntry;
            }
            set
            {
                if (Rule != null)
                    Rule.SlopeConstraintTypeEntry = value;
            }
        }

        /// <summary>
        /// Gets distance constraint type
        /// </summary>
        public SuperElevationDistanceConstraintType DistanceConstraintType
        {
            // None is returned both when there is no rule and when the rule has no entry.
            get
            {
                if (DistanceConstraintTypeEntry == null)
                    return SuperElevationDistanceConstraintType.None;

                return DistanceConstraintTypeEntry.Value;
            }
        }

        /// <summary>
        /// Gets slope constraint type
        /// </summary>
        public SuperElevationSlopeConstraintType SlopeConstraintType
        {
            // None is returned both when there is no rule and when the rule has no entry.
            get
            {
                if (SlopeConstraintTypeEntry == null)
                    return SuperElevationSlopeConstraintType.None;

                return SlopeConstraintTypeEntry.Value;
            }
        }

        /// <summary>
        /// Gets/Sets distance constraint transition1.
        /// </summary>
        public SuperElevationTransitionEntity DistanceConstraintTransition1
        {
            // The getter reads a rule property, but the setter goes through a rule method, so
            // assigning here runs whatever that method does and not a plain property store.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceDistanceConstraintTransitionEntity1;
            }
            set
            {
                if (Rule != null)
                    Rule.SetReferenceDistanceConstraintTransitionEntity1(value);
            }
        }

        /// <summary>
        /// Gets/Sets distance constraint transition2.
        /// </summary>
        public SuperElevationTransitionEntity DistanceConstraintTransition2
        {
            // Second reference transition; it is used when the constraint type involves two
            // transitions, and like the first it is set through a rule method.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceDistanceConstraintTransitionEntity2;
            }
            set
            {
                if (Rule != null)
                    Rule.SetReferenceDistanceConstraintTransitionEntity2(value);
            }
        }

        /// <summary>
        /// Gets/Sets slope constraint transition1.
        /// </summary>
        public SuperElevationTransitionEntity SlopeConstraintTransition1
        {
            // Read from the rule's reference property; set through a rule method.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceSlopeConstraintTransitionEntity1;
            }
            set
            {
                if (Rule != null)
                    Rule.SetReferenceSlopeConstraintTransitionEntity1(value);
            }
        }

        /// <summary>
        /// Gets/Sets slope constraint transition2.
        /// </summary>
        public SuperElevationTransitionEntity SlopeConstraintTransition2
        {
            // Read from the rule's reference property; set through a rule method.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceSlopeConstraintTransitionEntity2;
            }
            set
            {
                if (Rule != null)
                    Rule.SetReferenceSlopeConstraintTransitionEntity2(value);
            }
        }

        /// <summary>
        /// Gets/Sets slope constraint link
        /// </summary>
        public SuperElevationNamedEntity SlopeConstraintSuperElevation
        {
            // Links this transition's slope constraint to a super elevation entity held by the
            // rule; it is null when there is no rule.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceSlopeConstraintSuperElevationEntity;
            }
            set
            {
                if (Rule != null)
                    Rule.SetReferenceSlopeConstraintSuperElevationEntity(value);
            }
        }

        /// <summary>
        /// Gets/Sets distance constraint offset entry
        /// </summary>
        public DoubleEntry DistanceConstraintOffsetEntry
        {
            // Entry holding the distance value of the constraint; DistanceConstraintOffset reads
            // its number.
            get
            {
                if (Rule == null)
                    return null;

                return Rule.ReferenceDistanceConstraintOffsetEntry;
            }
            set
            {
                if (Rule != null)
                    Rule.SetReferenceDistanceConstraintOffsetEntry(value);
            }
        }

        /// <summary>
        /// Gets distance constraint offset
        /// </summary>
        public double DistanceConstraintOffset
        {
            // Returns 0 when there is no rule or the rule has no offset entry.
            get
            {
                if (DistanceConstraintOffsetEntry == null)
                    return 0;

                return DistanceConstraintOffsetEntry.Value;
            }
        }
        /// <summary>
        /// Gets whether the transition is constrained.
        /// </summary>
        public bool IsConstrained
        {
            // A transition with no rule counts as unconstrained.
            get
            {
                if (Rule == null)
                    return false;

                return Rule.IsConstrained;
            }
        }

        /// <summary>
        /// Gets whether the transition is distance constrained.
        /// </summary>
        public bool IsDistanceConstrained
        {
            // Returns false when there is no rule.
            get
            {
                if (Rule == null)
                    return false;

                return Rule.IsDistanceConstrained;
            }
        }

        /// <summary>
        /// Gets whether the transition is slope constrained.
        /// </summary>
        public bool IsSlopeConstrained
        {
            // Returns false when there is no rule.
            get
            {
                if (Rule == null)
                    return false;

                return Rule.IsSlopeConstrained;
            }
        }

        /// <summary>
        /// Gets rule cross slope.
        /// </summary>
        public double RuleCrossSlope
        {
            // Unlike CrossSlope, this returns the rule's own value and not the current entry. NaN
            // marks a missing rule.
            get
            {
                if (Rule == null)
                    return double.NaN;

                return Rule.RuleCrossSlope;
            }
        }

        /// <summary>
        /// Gets rule distance.
        /// </summary>
        public double RuleDistance
        {
            // NaN when there is no rule; compare it with Distance, which falls back to a start
            // distance instead.
            get
            {
                if (Rule == null)
                    return double.NaN;

                return Rule.RuleDistance;
            }
        }

        /// <summary>
        /// Gets rule non linear curve length.
        /// </summary>
        public double RuleNonLinearCurveLength
        {
            // NaN when there is no rule, while NonLinearCurveLength returns 0 in the same case.
            get
            {
                if (Rule == null)
                    return double.NaN;

                return Rule.RuleNonLinearCurveLength;
            }
        }

        /// <summary>
        /// Gets rule ignore flag.
        /// </summary>
        public bool RuleIgnoreFlag
        {
            // Returns false when there is no rule.
            get
            {
                if (Rule == null)
                    return false;

                return Rule.RuleIgnoreFlag;
            }
        }

        /// <summary>
        ///  Gets rule is left edge pivot flag
        /// </summary>
        public bool RuleIsLeftEdgePivotFlag
        {
            // Returns false when there is no rule, which is the opposite of IsLeftEdgePivot, where
            // a missing entry counts as a left edge.
            get
            {
                if (Rule == null)
                    return false;

                return Rule.RuleIsLeftEdgePivotFlag;
            }
        }

        /// <summary>
        /// Returns Rule Point Type.
        /// </summary>
        public string RulePointType
        {
            // Text form of the rule's point type; it is an empty string when there is no rule.
            get
            {
                if (Rule == null)
                    return String.Empty;

                return Rule.RulePointType;
            }
        }

        /// <summary>
        /// Returns Transition Type.
        /// </summary>
        public string RuleTransitionType
        {
            // Text form of the rule's transition type; it is an empty string when there is no
            // rule.
            get
            {
                if (Rule == null)
                    return String.Empty;

                return Rule.RuleTransitionType;
            }
        }

        /// <summary>
        /// Gets curve number for this transition.
        /// </summary>
        /// <returns>One-based curve number, or 0 if none found.</returns>
        public int GetCurveNumber()
        {
            // Without a parent rule there is no curve list, so the method goes straight to
            // returning 0.
            if (ParentSuperElevationRule != null)
            {
                List<SuperElevationHelpers.CurveInfo> curveInfo = ParentSuperElevationRule.CurveInfo;

                // Only In and Out variants are handled; base types such as FullSuper, NormalCrown,
                // StartPoint, EndPoint and UndefinedType match no case and give 0.
                RDSuperPointType pointType = RDPointType;
                switch (pointType)
                {
                    case RDSuperPointType.NormalCrownIn:
                    case RDSuperPointType.SuperRunoffIn:
                    case RDSuperPointType.ReverseCrownIn:
                        {
                            // An In-side crown or runoff point takes its curve number from the
                            // next FullSuperIn transition that the parent rule finds; if there is
                            // none, the result is 0.
                            SuperElevationTransitionEntity transition = ParentSuperElevationRule.GetNextTransitionByType(this, RDSuperPointType.FullSuperIn);
                            if (transition != null)
                                return transition.GetCurveNumber();
                        }
                        break;

                    case RDSuperPointType.FullSuperIn:
                    case RDSuperPointType.FullSuperOut:
                        {
                            // First pass: returns the first curve whose range contains Distance,
                            // with near-equal tolerance at both ends; for example, with curves
                            // [100,200] and [300,400], a distance of 200.0 gives 1.
                            for (int ii = 0; ii < curveInfo.Count; ii++)
                            {
                                if (ComparisonHelpers.DistancesNearEqual(curveInfo[ii].StartDistance, Distance) ||
                                    ComparisonHelpers.DistancesNearEqual(curveInfo[ii].StopDistance, Distance) ||
                                    (curveInfo[ii].StartDistance < Distance && Distance < curveInfo[ii].StopDistance))
                                {
                                    return (ii + 1);
                                }
                            }

                            // Second pass, used when no curve contains the distance: a FullSuperIn
                            // point takes the first curve that starts after it; with the curves
                            // above, a distance of 250 gives 2.
                            if (RDPointType == RDSuperPointType.FullSuperIn)
                            {
                                for (int ii = 0; ii < curveInfo.Count; ii++)
                                {
                                    if (Distance < curveInfo[ii].StartDistance)
                                        return (ii + 1);
                                }
                            }
                            else
                            {
                                // A FullSuperOut point scans backwards for the last curve that
                                // ends before it; with the curves above, a distance of 250 gives
                                // 1, and a distance below 100 finds nothing and gives 0.
                                for (int ii = curveInfo.Count - 1; ii >= 0; ii--)
                                {
                                    if (Distance > curveInfo[ii].StopDistance)
                                        return (ii + 1);
                                }
                            }
                        }
                        break;

                    case RDSuperPointType.NormalCrownOut:
                    case RDSuperPointType.SuperRunoffOut:
                    case RDSuperPointType.ReverseCrownOut:
                        {
                            // Mirror of the In case: an Out-side point takes its curve number from
                            // the previous FullSuperOut transition that the parent rule finds, or
                            // gives 0 if there is none.
                            SuperElevationTransitionEntity transition = ParentSuperElevationRule.GetPreviousTransitionByType(this, RDSuperPointType.FullSuperOut);
                            if (transition != null)
                                return transition.GetCurveNumber();
                        }
                        break;
                }
            }
            return 0;
        }

        /// <summary>
        /// checks if rule is unresolved.
        /// </summary>
        /// <param name="objectSpace">Object tracker</param>
        /// <returns>Unresolved or not</returns>
        public bool IsUnresolved(IObjectTracker objectSpace)
        {
            // A missing rule counts as unresolved, so callers treat the transition as not yet
            // linked up.
            if (Rule == null)
                return true;

            return Rule.IsUnresolved(objectSpace);
        }

        /// <summary>
        /// Checks if the rule is valid.
        /// </summary>
        /// <returns>True if valid</returns>
        public bool IsValid()
        {
            // A missing rule makes the transition invalid, so this and IsUnresolved both report a
            // problem in that case.
            if (Rule == null)
                return false;

            return Rule.IsValid();
        }

        /// <summary>
        /// Project given point in model to super station.
        /// </summary>
        /// <param name="point">Point</param>
        /// <returns>Result for projection</returns>
        public LinearPoint ProjectPointToSuperStation(DPoint3d point)
        {
            // Projection is done entirely by the parent rule; this returns null when there is no
            // parent rule.
            if (ParentSuperElevationRule == null)
                return null;

            return ParentSuperElevationRule.ProjectPointToSuperStation(point);
        }

        /// <summary>
        /// Project super station to linear element.
        /// </summary>
        /// <param name="station">Station</param>
        /// <param name="element">Linear element</param>
        /// <returns>Result for projection</returns>
        public LinearPoint ProjectSuperStationToLinearElement(double station, LinearElement element)
        {
            // Returns null when there is no parent rule; otherwise it passes the station and
            // element through unchanged.
            if (ParentSuperElevationRule == null)
                return null;

            return ParentSuperElevationRule.ProjectSuperStationToLinearElement(station, element);
        }

        /// <summary>
        /// Sets distance constraint.
        /// </summary>
        /// <param name="type">Distance constraint type</param>
        /// <param name="transition1">Transition is used for constraint</param>
        /// <param name="transition2">Transition is used for constraint when distance constraint type is for two transitions</param>
        /// <param name="value">Value of distance between transitions</param>
        public void SetDistanceConstraint(OptionEntry<SuperElevationDistanceConstraintType> type, SuperElevationTransitionEntity transition1, SuperElevationTransitionEntity transition2, DoubleEntry value)
        {
            // All four arguments go to the rule together; with no rule the call does nothing, and
            // nothing is reported back.
            if (Rule != null)
                Rule.SetDistanceConstraint(type, transition1, transition2, value);
        }

        /// <summary>
        /// Sets Slope Constraint
        /// </summary>
        /// <param name="type">Constraint type</param>
        /// <param name="super">Super elevation</param>
        /// <param name="transition1">Transition is used for constraint</param>
        /// <param name="transition2">Transition is used for constraint when slope constraint type is for two transitions</param>
        public void SetSlopeConstraint(OptionEntry<SuperElevationSlopeConstraintType> type, SuperElevationNamedEntity super, SuperElevationTransitionEntity transition1, SuperElevationTransitionEntity transition2)
        {
            // The call does nothing when there is no rule; otherwise the rule receives the type,
            // the super elevation and both transitions together.
            if (Rule != null)
                Rule.SetSlopeConstraint(type, super, transition1, transition2);
        }

        /// <summary>
        /// store super elevation rule data in super elevation rule
        /// </summary>
        public void StoreRuleData()
        {
            // Calls the rule's StoreRuleData; with no rule it does nothing.
            if (Rule != null)
                Rule.StoreRuleData();
        }

        /// <summary>
        /// Internal access to the counter; its setter lets code in the same assembly reset or
        /// overwrite the count that Touch increases.
        /// </summary>
        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        internal void Touch()
        {
            // Increments by one with no upper bound check.
            m_touchCount++;
        }

        internal void UpdateName()
        {
            // Unlike Name, this always asks the parent again, even when a name is already stored;
            // with no parent, the old name stays.
            if (ParentSuperElevation != null)
                InternalName = ParentSuperElevation.GetPointName(this);

        }

        /// <summary>
        /// Replacing this holder has no effect once ParentSuperElevationRule has cached a rule.
        /// </summary>
        internal IObjectHolder SuperElevationNamedEntityRuleHolder
        {
            get { return m_superElevationNamedEntityRuleHolder; }
            set { m_superElevationNamedEntityRuleHolder = value; }
        }

        /// <summary>
        /// Replacing this holder has no effect once Rule has cached a rule.
        /// </summary>
        internal IObjectHolder SuperElevationTransitionEntityRuleHolder
        {
            get { return m_superElevationTransitionEntityRuleHolder; }
            set { m_superElevationTransitionEntityRuleHolder = value; }
        }
    }

}
