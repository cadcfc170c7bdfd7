/*
 * Keeps one superelevation transition point on a road baseline and works out its distance along
 * the baseline and its cross slope. Each value comes either from a stored entry or from an
 * optional constraint that ties it to other transitions or to another superelevation. Entries and
 * links to other entities are kept in the base rule under the ReferenceTag keys, and the
 * constrained point is kept under TargetTag. The computed-flags cache a result only while the
 * parent superelevation section is in a compute session. Evaluate calls EvaluateTarget, which
 * opens that session, clamps the distance, updates the cross slope, posts integrity warnings as
 * object statuses, saves the rule and its target, and closes the session.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// This rule achieves transition point parameterization between stations defined in superelevation.
    /// </summary>
    /// 
    public sealed class SuperElevationTransitionEntityRule : BaseConstrainedPointOwnerRule
    {
        /// <summary>
        /// Holds the transition entity this rule drives. TargetSuperElevationTransition reads its
        /// ObjectReference and keeps the first non-null result in m_superElevationTransitionEntity.
        /// The internal TargetSuperElevationTransitionEntityHolder accessor can swap this holder
        /// for another.
        /// </summary>
        private Bentley.RalmeNo.Objects.IObjectHolder m_targetSuperElevationTransitionEntityHolder = new ObjectHolder();
        /// <summary>
        /// Length of the non-linear curve, set by the constructor or NonLinearCurveLength.
        /// StoreRuleData copies it into RuleNonLinearCurveLength; nothing in this class uses it to
        /// compute a distance or a slope.
        /// </summary>
        private double m_nonLinearCurveLength = 0.0;
        /// <summary>
        /// Starts as Linear. The constructor replaces it with the caller's OptionEntry object
        /// itself, not a copy, so later changes to that object show up here.
        /// </summary>
        private OptionEntry<SuperElevationTransitionType> m_transitionType = new OptionEntry<SuperElevationTransitionType>(SuperElevationTransitionType.Linear);
        /// <summary>
        /// Backing field for Ignore. It is read only by StoreRuleData, which copies it into
        /// m_ruleIgnore.
        /// </summary>
        private bool m_ignore = false;
        /// <summary>
        /// Starts as LeftEdge. StoreRuleData turns it into the boolean RuleIsLeftEdgePivotFlag,
        /// which is true only when the value is LeftEdge.
        /// </summary>
        private OptionEntry<PivotEdgeType> m_pivotEdge = new OptionEntry<PivotEdgeType>(PivotEdgeType.LeftEdge);
        /// <summary>
        /// Starts as UndefinedType. The constructor replaces it with the caller's entry, and
        /// StoreRuleData stores its enum name as text in RulePointType.
        /// </summary>
        private OptionEntry<RDSuperPointType> m_pointType = new OptionEntry<RDSuperPointType>(RDSuperPointType.UndefinedType);
        /// <summary>
        /// Holds None while no distance constraint is set. DistanceEntry and CheckIntegrity branch
        /// on this value. SetDistanceConstraint and SetDistanceConstraintTypeByLocalizedString
        /// change it.
        /// </summary>
        private OptionEntry<SuperElevationDistanceConstraintType> m_distanceConstraintType = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.None);
        /// <summary>
        /// Holds None while no slope constraint is set. UpdateCrossSlope and CheckIntegrity branch
        /// on this value. SetSlopeConstraint and SetSlopeConstraintTypeByLocalizedString change it.
        /// </summary>
        private OptionEntry<SuperElevationSlopeConstraintType> m_slopeConstraintType = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.None);
        /// <summary>
        /// Snapshot of the cross slope written by StoreRuleData. m_dCrossSlope is the working value
        /// that UpdateCrossSlope overwrites on every call. Both stay NaN until they are first
        /// written.
        /// </summary>
        private double m_ruleCrossSlope = double.NaN;
        /// <summary>
        /// Working cross slope. After each UpdateCrossSlope call it equals
        /// ReferenceCrossSlopeEntry.Value, because the last step of that method always reads the
        /// entry back.
        /// </summary>
        private double m_dCrossSlope = double.NaN;
        
        /// <summary>
        /// Snapshot of the stored distance written by StoreRuleData. It is separate from
        /// m_dDistance, which the DistanceEntry getters overwrite with their latest result.
        /// </summary>
        private double m_ruleDistance = double.NaN;
        /// <summary>
        /// Latest distance found by DistanceEntry or DistanceEntryUnConstrained. It may hold a
        /// constrained candidate that failed the range check until the getter's fallback overwrites
        /// it with the stored value.
        /// </summary>
        private double m_dDistance = double.NaN;

        /// <summary>
        /// Snapshot fields filled only by StoreRuleData. The two strings hold enum names produced
        /// by ToString, not localized text.
        /// </summary>
        private double m_ruleNonLinearCurveLength = double.NaN;
        private string m_rulePointType = string.Empty;
        private string m_ruleTransitionType = string.Empty;

        /// <summary>
        /// Cache behind TargetSuperElevationTransition. While it is null, each read asks the holder
        /// again, so a target that cannot be resolved is looked up on every access.
        /// </summary>
        private SuperElevationTransitionEntity m_superElevationTransitionEntity = null;

        /// <summary>
        /// Computed-flags for the cross slope and the distance. Their setters keep true only while
        /// the target's parent section reports IsComputing. At any other time they reset to false,
        /// so the values are worked out again on every read.
        /// </summary>
        private bool m_bCrossSlopeComputed = false;
        private bool m_bDistanceComputed = false;

        /// <summary>
        /// Snapshot flags written by StoreRuleData. RuleIsLeftEdgePivot is true exactly when
        /// PivotEdge.Value is LeftEdge.
        /// </summary>
        private bool m_ruleIgnore = false;
        private bool m_ruleIsLeftEdgePivot = false;

        /// <summary>
        /// Filled on the first ReferenceDistanceEntry read that finds an entry. After that the base
        /// rule is not asked again. While no entry exists it stays null and each read looks it up
        /// again.
        /// </summary>
        private DistanceAlongEntry m_cachedReferenceDistanceEntry = null;

        /// <summary>
        /// Keys under which this rule stores its entries and its links to other entities in the
        /// base rule. The numbers are the stored keys themselves, so changing one makes the getters
        /// read a different stored item.
        /// </summary>
        private enum ReferenceTag : uint
        {
            ReferenceDistanceEntry = 1,
            ReferenceCrossSlopeEntry = 2,
            ReferenceDistanceConstraintTransitionEntity1 = 3,
            ReferenceDistanceConstraintTransitionEntity2 = 4,
            ReferenceDistanceConstraintOffsetEntry = 5,
            ReferenceSlopeConstraintTransitionEntity1 = 6,
            ReferenceSlopeConstraintTransitionEntity2 = 7,
            ReferenceSlopeConstraintSuperElevationEntity = 8
        }

        /// <summary>
        /// Key for the single constrained point the constructor adds on the base horizontal.
        /// </summary>
        private enum TargetTag : uint
        {
            ConstrainedPoint = 1,
        }

        #region internal assistant methods

        /// <summary>
        /// Leaves every field at its default: Linear transition, left-edge pivot, undefined point
        /// type, no constraints, NaN snapshots, and no entries or constrained point. Only Create
        /// calls it.
        /// </summary>
        private SuperElevationTransitionEntityRule()
        {
        }

        /// <summary>
        /// Factory for an empty rule with no model, entries or constrained point. The caller must
        /// fill these in before EvaluateTarget can pass its null guard.
        /// </summary>
        internal static SuperElevationTransitionEntityRule Create()
        {
            return new SuperElevationTransitionEntityRule();
        }

        #endregion internal assistant methods

        #region constructor code

        ///   <summary>
        ///   Initializes a new instance of the <see cref="T:SuperElevationTransitionEntityRule"/> class
        ///   fully populated.
        ///   </summary>
        /// 
        /// <param name="civilModel"></param>
        /// <param name="distance"></param>
        /// <param name="crossSlope"></param>
        /// <param name="pivotEdge"></param>
        /// <param name="transitionType"></param>
        /// <param name="pointType"></param>
        /// <param name="nonLinearCurveLength"></param>
        /// <param name="reference"></param>
        /// 
        public SuperElevationTransitionEntityRule(CivilModel civilModel, DistanceAlongEntry distance, SlopeEntry crossSlope, OptionEntry<PivotEdgeType> pivotEdge, OptionEntry<SuperElevationTransitionType> transitionType, OptionEntry<RDSuperPointType> pointType, double nonLinearCurveLength, LinearEntity2dInPlan reference) : base(civilModel)
        {
            // The distance entry is stored only when it is non-null, but distance.Value and
            // distance.Parameter are read unconditionally at the end of the constructor. In
            // practice both distance and reference must be supplied.
            if (null != distance)
                base.AddEntry((uint)ReferenceTag.ReferenceDistanceEntry, distance);
            // A null crossSlope leaves no cross slope entry. In that state IsValid and
            // EvaluateTarget return false, and CrossSlopeEntry returns null without computing
            // anything.
            if (null != crossSlope)
                base.AddEntry((uint)ReferenceTag.ReferenceCrossSlopeEntry, crossSlope);

            // Stores the caller's OptionEntry objects themselves. The localized-string setters
            // change Value on the same object when one exists, so any holder of these instances
            // sees those changes.
            m_pivotEdge = pivotEdge;
            m_transitionType = transitionType;
            m_pointType = pointType;
            // Kept only for StoreRuleData. No distance or slope calculation in this class reads
            // it.
            m_nonLinearCurveLength = nonLinearCurveLength;

            // Starts with no distance constraint. On a new rule nothing is stored yet, so each of
            // the Set...(null) calls below falls through all three branches and does nothing.
            m_distanceConstraintType = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.None);
            SetReferenceDistanceConstraintTransitionEntity1(null);
            SetReferenceDistanceConstraintTransitionEntity2(null);
            SetReferenceDistanceConstraintOffsetEntry(null);

            // Starts with no slope constraint, in the same way as the distance constraint above.
            // The three clearing calls are no-ops on a rule that has no references yet.
            m_slopeConstraintType = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.None);
            SetReferenceSlopeConstraintSuperElevationEntity(null);
            SetReferenceSlopeConstraintTransitionEntity1(null);
            SetReferenceSlopeConstraintTransitionEntity2(null);

            // Constrain the transition point on the BaseHorizontal
            LinearPoint point = reference.BaseGeometry.GetPointAtDistanceOffset(distance.Value, 0.0);
            DPoint3d pt = point.Coordinates;
            base.AddConstrainedPoint((int)TargetTag.ConstrainedPoint, reference, pt, distance.Parameter);
        }

        #endregion constructor code

        /// <summary>
        /// Entry containing the distance to the superelevation transition along the baseline
        /// </summary>
        public DistanceAlongEntry ReferenceDistanceEntry
        {
            // Returns null while the base rule holds no entry under ReferenceDistanceEntry. Once
            // an entry is found it is cached and returned on every later read.
            get
            {
                // If there is no encapsulated distance entry, attempt to retrieve one.
                if (null == m_cachedReferenceDistanceEntry)
                {
                    m_cachedReferenceDistanceEntry = (DistanceAlongEntry)base.GetEntry((uint)ReferenceTag.ReferenceDistanceEntry);
                }

                return m_cachedReferenceDistanceEntry;
            }
        }

        /// <summary>
        /// Indicates whether distance along has been computed
        /// </summary>
        public bool DistanceComputed
        {
            // True only when the last set happened during a compute session of the parent section.
            // DistanceEntry then returns the stored entry without recomputing it.
            get
            {
                return m_bDistanceComputed;
            }
            // Stores the given value only if the target, its parent section and that section's
            // IsComputing flag all hold. Otherwise it stores false, so setting true outside a
            // session has no effect.
            set
            {
                if (null != this.TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection && TargetSuperElevationTransition.ParentSuperElevationSection.IsComputing)
                    m_bDistanceComputed = value;
                else
                    m_bDistanceComputed = false;
            }
        }

        /// <summary>
        /// Indicates whether cross slope has been computed
        /// </summary>
        public bool CrossSlopeComputed
        {
            // Read by UpdateCrossSlope to skip recomputing. Like the distance flag, it can be true
            // only while the parent section is computing.
            get
            {
                return m_bCrossSlopeComputed;
            }
            // Same rule as the DistanceComputed setter: a true value sticks only during a compute
            // session of the parent section.
            set
            {
                if (null != this.TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection && TargetSuperElevationTransition.ParentSuperElevationSection.IsComputing)
                    m_bCrossSlopeComputed = value;
                else
                    m_bCrossSlopeComputed = false;
            }
        }

        /// <summary>
        /// Makes sure that the distance and cross slope will start again being computed from zero
        /// </summary>
        /// 
        public void ResetComputeFlag()
        {
            // Writes the fields directly, bypassing the IsComputing check in the setters. The next
            // DistanceEntry or UpdateCrossSlope call then recomputes even in the middle of a
            // compute session.
            m_bDistanceComputed = false;
            m_bCrossSlopeComputed = false;
        }

        /// <summary>
        /// Distance along in ref line unconstrained
        /// </summary>
        public DistanceAlongEntry DistanceEntryUnConstrained
        {
            // Skips every distance constraint. It records the stored value in m_dDistance and
            // marks the distance as computed, which sticks only inside a session. A DistanceEntry
            // read later in that session then returns this unconstrained value.
            get
            {
                m_dDistance = this.ReferenceDistanceEntry.Value;
                DistanceComputed = true;
                return this.ReferenceDistanceEntry;
            }
        }

        /// <summary>
        /// Entry containing the distance along the BaseHorizontal to the transition
        /// </summary>
        public DistanceAlongEntry DistanceEntry
        {
            // Resolves the transition distance. Inside a session an already computed value is
            // returned at once. Otherwise a valid distance constraint is tried, and a result is
            // written into the stored entry only if it falls inside the target's adjusted
            // start–end range. In every other case the stored value is used.
            get
            {
                if (null != this.TargetSuperElevationTransition)
                {
                    var parent = this.TargetSuperElevationTransition.ParentSuperElevationSection;
                }
                // This short-cut works only during a compute session. Outside one the flag is
                // always false, so every read runs the constraint logic again and can overwrite
                // the stored entry.
                if (DistanceComputed)
                    return this.ReferenceDistanceEntry;
                // Both parts must hold. A constraint type without its references, for example
                // DistanceOffset with no reference transition, goes straight to the stored-value
                // fallback at the end.
                if (IsDistanceConstrained && IsDistanceConstraintValid())
                {
                    // With no target both bounds are 0.0, so only a candidate near 0.0 passes the
                    // range check below.
                    double adjustedStartDistance = this.AdjustedStartDistance;
                    double adjustedEndDistance = this.AdjustedEndDistance;
                    switch (DistanceConstraintTypeEntry.Value)
                    {
                        case SuperElevationDistanceConstraintType.None:
                            break;

                        case SuperElevationDistanceConstraintType.DistanceOffset:
                            // Candidate distance is the first reference transition's adjusted
                            // distance plus the offset. Example: reference at 100.0 and offset
                            // 25.0 give 125.0. With bounds 50.0 and 200.0 it is accepted. With an
                            // offset of 150.0 the candidate is 250.0, which is rejected, and the
                            // stored value is kept.
                            m_dDistance = ReferenceDistanceConstraintTransitionEntity1.AdjustedDistance + ReferenceDistanceConstraintOffsetEntry.Value;
                            // The range is inclusive with a tolerance: a candidate near-equal to
                            // either bound passes even if it lies slightly outside, and any value
                            // strictly between the bounds also passes.
                            if (ComparisonHelpers.DistancesNearEqual(adjustedStartDistance, m_dDistance) ||
                                 ComparisonHelpers.DistancesNearEqual(adjustedEndDistance, m_dDistance) ||
                                 (adjustedStartDistance < m_dDistance && m_dDistance < adjustedEndDistance))
                            {
                                // only store the distance if it is valid
                                this.DistanceComputed = true;
                                // The accepted constrained distance overwrites the stored entry.
                                // After this the constrained result and the stored value are the
                                // same, and StoreRuleData copies it as the rule distance.
                                this.ReferenceDistanceEntry.Value = m_dDistance;
                                return this.ReferenceDistanceEntry;
                            }
                            break;

                        // Vector-slope distance: finds where this transition's cross slope meets
                        // the slope line between the two reference transitions, using the plan
                        // length of the base horizontal. If there is no base horizontal, the
                        // intersection stays null and the stored value is used.
                        case SuperElevationDistanceConstraintType.VectorSlope:
                            LinearIntersection intersection = null;
                            // The call reads CrossSlopeEntry, which runs UpdateCrossSlope. The
                            // slope must therefore be resolved before the distance for this
                            // constraint type.
                            if (null != BaseHorizontal && null != BaseHorizontal.PlanGeometry)
                                intersection = SuperElevationHelpers.FindVectorSlopeCrossSlopeIntersection(this.BaseHorizontal.PlanGeometry.Length, CrossSlopeEntry.Value, ReferenceDistanceConstraintTransitionEntity1.Distance, ReferenceDistanceConstraintTransitionEntity1.CrossSlope, ReferenceDistanceConstraintTransitionEntity2.Distance, ReferenceDistanceConstraintTransitionEntity2.CrossSlope);
                            if (null != intersection)
                            {
                                // The intersection gives a distance along the base horizontal's
                                // own line. It is converted to a distance along the base before
                                // the range check, because the adjusted bounds are measured that
                                // way.
                                m_dDistance = this.BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(intersection.PointOn1.DistanceAlong);
                                if (ComparisonHelpers.DistancesNearEqual(adjustedStartDistance, m_dDistance) ||
                                     ComparisonHelpers.DistancesNearEqual(adjustedEndDistance, m_dDistance) ||
                                    (adjustedStartDistance < m_dDistance && m_dDistance < adjustedEndDistance))
                                {
                                    // only store the distance if it is valid
                                    DistanceComputed = true;
                                    this.ReferenceDistanceEntry.Value = m_dDistance;
                                    return this.ReferenceDistanceEntry;
                                }
                            }
                            break;
                    }
                }
                // Fallback whenever there is no constraint, the constraint is invalid, there is no
                // intersection, or the candidate is out of range. The stored value is used as it
                // is and marked computed for the session.
                m_dDistance = this.ReferenceDistanceEntry.Value;
                DistanceComputed = true;
                return this.ReferenceDistanceEntry;
            }
        }

        /// <summary>
        /// Entry containing the cross slope of the transition
        /// </summary>
        public SlopeEntry ReferenceCrossSlopeEntry
        {
            get
            {
                // Looked up in the base rule on every read; unlike the distance entry it is not
                // cached. It returns null when no cross slope entry was stored.
                return (SlopeEntry)this.GetEntry((uint)ReferenceTag.ReferenceCrossSlopeEntry);
            }
        }

        /// <summary>
        /// Updates the cross slope value
        /// </summary>
        public void UpdateCrossSlope()
        {
            // if already calculated or constraint invalid, nothing to do, otherwise calculate it
            if (!CrossSlopeComputed && IsSlopeConstrained && IsSlopeConstraintValid())
            {
                // Each branch writes its result into ReferenceCrossSlopeEntry, which replaces the
                // stored slope. Branches that find no value leave the entry unchanged.
                switch (this.SlopeConstraintTypeEntry.Value)
                {
                    case SuperElevationSlopeConstraintType.CrossSlope:
                        // CrossSlope copies the first reference transition's slope as it is. For
                        // example, 0.02 gives 0.02.
                        m_dCrossSlope = this.ReferenceSlopeConstraintTransitionEntity1.CrossSlope;
                        this.CrossSlopeComputed = true;
                        this.ReferenceCrossSlopeEntry.Value = m_dCrossSlope;
                        break;

                    case SuperElevationSlopeConstraintType.MirrorCrossSlope:
                        // MirrorCrossSlope flips the sign of the reference slope. For example, a
                        // reference of 0.02 gives −0.02, and −0.06 gives 0.06.
                        m_dCrossSlope = this.ReferenceSlopeConstraintTransitionEntity1.CrossSlope * (-1.0);
                        this.CrossSlopeComputed = true;
                        this.ReferenceCrossSlopeEntry.Value = m_dCrossSlope;
                        break;

                    case SuperElevationSlopeConstraintType.MatchSuperElevation:
                        // MatchSuperElevation: the slope is taken from the referenced
                        // superelevation at this point, but only if this transition's adjusted
                        // distance lies inside the target's adjusted range, with the same
                        // inclusive tolerance test as DistanceEntry.
                        double adjustedStartDistance = this.AdjustedStartDistance;
                        double adjustedEndDistance = this.AdjustedEndDistance;
                        // AdjustedDistance reads DistanceEntry, so any distance constraint is
                        // resolved here first and may rewrite the stored distance entry.
                        double dDistance = this.AdjustedDistance;
                        if ((ComparisonHelpers.DistancesNearEqual(adjustedStartDistance, dDistance) ||
                             ComparisonHelpers.DistancesNearEqual(adjustedEndDistance, dDistance) ||
                             (adjustedStartDistance < dDistance && dDistance < adjustedEndDistance)) &&
                             this.ReferenceSlopeConstraintSuperElevationEntity.GetTransitionValue(this.Distance, out m_dCrossSlope))
                        {
                            // apparently we found the appropriate value
                            this.CrossSlopeComputed = true;
                            this.ReferenceCrossSlopeEntry.Value = m_dCrossSlope;
                        }
                        break;

                    case SuperElevationSlopeConstraintType.VectorSlope:
                        // The vertical line at this transition's Distance is intersected with the
                        // line through the two reference transitions plotted as distance against
                        // cross slope. A null result leaves the stored slope in place.
                        LinearIntersection intersection = SuperElevationHelpers.FindVectorSlopeDistanceIntersection(this.Distance, this.ReferenceSlopeConstraintTransitionEntity1.Distance, this.ReferenceSlopeConstraintTransitionEntity1.CrossSlope, this.ReferenceSlopeConstraintTransitionEntity2.Distance, this.ReferenceSlopeConstraintTransitionEntity2.CrossSlope);
                        if (null != intersection)
                        {
                            // The intersection point's Y coordinate is the cross slope at that
                            // distance. For example, reference points (100, 0.02) and (200, −0.02)
                            // give 0.0 at a distance of 150.
                            m_dCrossSlope = intersection.PointOn1.Coordinates.Y;

                            this.CrossSlopeComputed = true;

                            this.ReferenceCrossSlopeEntry.Value = m_dCrossSlope;
                        }
                        break;
                }
            }

            // use rule or super value if not computed
            m_dCrossSlope = this.ReferenceCrossSlopeEntry.Value;
            // The flag is set true at the end of each call, but it only sticks during a compute
            // session.
            this.CrossSlopeComputed = true;
        }

        /// <summary>
        /// Entry of the computed cross slope
        /// </summary>
        public SlopeEntry CrossSlopeEntry
        {
            get
            {
                // Returns the cross slope entry after bringing it up to date through
                // UpdateCrossSlope. When no cross slope entry exists it returns null without
                // computing.
                if (null != TargetSuperElevationTransition)
                {
                    var parent = this.TargetSuperElevationTransition.ParentSuperElevationSection;
                }
                // The null check matters because UpdateCrossSlope reads and writes
                // ReferenceCrossSlopeEntry.Value without checking it.
                if (null != ReferenceCrossSlopeEntry)
                    UpdateCrossSlope();
                return this.ReferenceCrossSlopeEntry;
            }
        }

        /// <summary>
        /// Pivot edge of the transition
        /// </summary>
        public OptionEntry<PivotEdgeType> PivotEdge
        {
            get
            {
                return m_pivotEdge;
            }

            set
            {
                m_pivotEdge = value;
            }
        }

        /// <summary>
        /// Type of superelevation transition
        /// </summary>
        public OptionEntry<SuperElevationTransitionType> TransitionType
        {
            get
            {
                return m_transitionType;
            }

            set
            {
                m_transitionType = value;
            }
        }

        /// <summary>
        /// Type of point
        /// </summary>
        public OptionEntry<RDSuperPointType> PointType
        {
            get
            {
                return m_pointType;
            }

            set
            {
                m_pointType = value;
            }
        }

        #region non-persisted properties

        /// <summary>
        /// Returns the target SuperElevationTransitionEntity
        /// </summary>
        public SuperElevationTransitionEntity TargetSuperElevationTransition
        {
            // Resolves the target lazily from the holder. A non-null result is kept, so later
            // changes to the holder's reference are not seen once a target has been cached.
            get
            {
                if (null == m_superElevationTransitionEntity)
                    m_superElevationTransitionEntity = m_targetSuperElevationTransitionEntityHolder.ObjectReference as SuperElevationTransitionEntity;
                return m_superElevationTransitionEntity;
            }
        }

        /// <summary>
        /// Return the geometry associated with the DistanceAlongEntry
        /// </summary>
        public LinearEntity2d BaseHorizontal2d
        {
            // This and the two horizontal getters below return null when there is no target.
            // Distance and the vector-slope branch check for that null before using the geometry.
            get
            {
                if (null != this.TargetSuperElevationTransition)
                    return this.TargetSuperElevationTransition.BaseHorizontal2d;
                return null;
            }
        }

        /// <summary>
        /// Return the geometry associated with the DistanceAlongEntry
        /// </summary>
        public LinearEntity2dInPlan BaseHorizontal
        {
            get
            {
                if (null != this.TargetSuperElevationTransition)
                    return this.TargetSuperElevationTransition.BaseHorizontal;
                return null;
            }
        }

        /// <summary>
        /// Return the partial line from the BaseHorizontal this TransitionEntry is constraint in
        /// </summary>
        public LinearEntity2dInPlan PartialHorizontal
        {
            get
            {
                if (null != this.TargetSuperElevationTransition)
                    return this.TargetSuperElevationTransition.PartialHorizontal;
                return null;
            }
        }

        /// <summary>
        /// The length of the Non-linear curve.
        /// </summary>
        public double NonLinearCurveLength
        {
            get
            {
                return m_nonLinearCurveLength;
            }

            set
            {
                m_nonLinearCurveLength = value;
            }
        }

        /// <summary>
        /// Distance along the BaseGeometry in a superelevation including the Start and End Distance offsets
        /// </summary>
        public double AdjustedDistance
        {
            // Reading this can trigger constraint evaluation through DistanceEntry, which may
            // rewrite the stored distance. It returns NaN only if DistanceEntry yields null,
            // meaning no distance entry is stored.
            get
            {
                if (DistanceEntry != null)
                {
                    return this.DistanceEntry.Value;
                }
                else
                {
                    return double.NaN;
                }
            }

            // Clamps the new value into the target's adjusted range before writing it. Example:
            // with bounds 50.0 and 200.0, setting 30.0 stores 50.0, 250.0 stores 200.0, and 120.0
            // stores 120.0. With no target both bounds are 0.0, so every value becomes 0.0.
            set
            {
                if (this.DistanceEntry != null)
                {
                    // Clamp to valid values
                    if (AdjustedStartDistance > value)
                    {
                        // Each DistanceEntry read here may first run constraint evaluation, so the
                        // entry being written is the same one that constraint logic keeps in step.
                        this.DistanceEntry.Value = AdjustedStartDistance;
                    }
                    else if (AdjustedEndDistance < value)
                    {
                        this.DistanceEntry.Value = AdjustedEndDistance;
                    }
                    else
                    {
                        this.DistanceEntry.Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Distance along the extended BaseGeometry to the transition
        /// </summary>
        public double Distance
        {
            // Converts the adjusted base distance into a distance along the extended geometry.
            // With no base horizontal the adjusted distance is returned unchanged.
            get
            {
                return (null != this.BaseHorizontal2d ? this.BaseHorizontal2d.AdjustDistanceAlongBaseToDistanceAlongExtended(this.AdjustedDistance) : this.AdjustedDistance);
            }

            set
            {
                // Converts from the extended geometry back to a base distance and then clamps
                // through AdjustedDistance. It needs a resolved target, because BaseHorizontal2d
                // is used here without a null check.
                this.AdjustedDistance = this.BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(value);
            }
        }

        /// <summary>
        /// Returns the Adjusted Start Distance from the target SuperElevationTransitionEntity
        /// </summary>
        public double AdjustedStartDistance
        {
            get
            {
                // This getter and the three like it fall back to 0.0 when there is no target.
                // Range checks made without a target therefore treat the whole range as the single
                // point 0.0.
                SuperElevationTransitionEntity parentTarget = this.TargetSuperElevationTransition;
                if (null == parentTarget)
                    return 0.0;
                return parentTarget.AdjustedStartDistance;
            }
        }

        /// <summary>
        /// Returns the Start Distance from the target SuperElevationTransitionEntity
        /// </summary>
        public double StartDistance
        {
            get
            {
                SuperElevationTransitionEntity parentTarget = this.TargetSuperElevationTransition;
                if (null == parentTarget)
                    return 0.0;
                return parentTarget.StartDistance;
            }
        }

        /// <summary>
        /// Returns the Adjusted End Distance from the target SuperElevationTransitionEntity
        /// </summary>
        public double AdjustedEndDistance
        {
            get
            {
                SuperElevationTransitionEntity parentTarget = this.TargetSuperElevationTransition;
                if (null == parentTarget)
                    return 0.0;
                return parentTarget.AdjustedEndDistance;
            }
        }

        /// <summary>
        /// Returns the End Distance from the target SuperElevationTransitionEntity
        /// </summary>
        public double EndDistance
        {
            get
            {
                SuperElevationTransitionEntity parentTarget = this.TargetSuperElevationTransition;
                if (null == parentTarget)
                    return 0.0;
                return parentTarget.EndDistance;
            }
        }

        /// <summary>
        /// Plain flag. In this class it is read only by StoreRuleData.
        /// </summary>
        public bool Ignore
        {
            get { return m_ignore; }
            set { m_ignore = value; }
        }

        /// <summary>
        /// Returns the superelevation offset
        /// </summary>
        public double SuperOffset
        {
            get
            {
                // Passed through from the target. It is 0.0 when there is no target, and no
                // calculation here reads it.
                SuperElevationTransitionEntity parentTarget = this.TargetSuperElevationTransition;
                if (null == parentTarget)
                    return 0.0;
                return parentTarget.SuperOffset;
            }
        }

        /// <summary>
        /// Returns the Pivot superelevation offset
        /// </summary>
        public double PivotOffset
        {
            get
            {
                SuperElevationTransitionEntity parentTarget = this.TargetSuperElevationTransition;
                if (null == parentTarget)
                    return 0.0;
                return parentTarget.PivotOffset;
            }
        }

        /// <summary>
        /// Type of distance constraint used to parameterize the transition in case there is one
        /// </summary>
        public OptionEntry<SuperElevationDistanceConstraintType> DistanceConstraintTypeEntry
        {
            // May be set to null. IsDistanceConstrained, IsDistanceConstraintValid and
            // CheckIntegrity all treat null as having no distance constraint.
            get
            {
                return m_distanceConstraintType;
            }
            set
            {
                m_distanceConstraintType = value;
            }
        }

        /// <summary>
        /// Type of slope constraint used to parameterize the transition in case there is one
        /// </summary>
        public OptionEntry<SuperElevationSlopeConstraintType> SlopeConstraintTypeEntry
        {
            // May be set to null. The slope checks treat null as having no slope constraint, and
            // UpdateCrossSlope then keeps the stored slope.
            get
            {
                return m_slopeConstraintType;
            }
            set
            {
                m_slopeConstraintType = value;
            }
        }

        /// <summary>
        /// Reference transition used to parameterize the distance constraint (first transition for distance offset or vector slope)
        /// </summary>
        public SuperElevationTransitionEntity ReferenceDistanceConstraintTransitionEntity1
        {
            get
            {
                // Reads the linked entity stored under the matching ReferenceTag. It returns null
                // when nothing is linked, and the Set...Entity methods use that null to choose
                // between adding and replacing.
                return this.GetReferenceEntity<SuperElevationTransitionEntity>((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity1);
            }
        }

        /// <summary>
        /// Reference transition used to parameterize the distance constraint (second transition for vector slope)
        /// </summary>
        public SuperElevationTransitionEntity ReferenceDistanceConstraintTransitionEntity2
        {
            get
            {
                return this.GetReferenceEntity<SuperElevationTransitionEntity>((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity2);
            }
        }

        /// <summary>
        /// Reference transition used to parameterize the slope constraint (first transition for cross slope or vector slope)
        /// </summary>
        public SuperElevationTransitionEntity ReferenceSlopeConstraintTransitionEntity1
        {
            get
            {
                return this.GetReferenceEntity<SuperElevationTransitionEntity>((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity1);
            }
        }

        /// <summary>
        /// Reference transition used to parameterize the slope constraint (second transition for vector slope)
        /// </summary>
        public SuperElevationTransitionEntity ReferenceSlopeConstraintTransitionEntity2
        {
            get
            {
                return this.GetReferenceEntity<SuperElevationTransitionEntity>((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity2);
            }
        }

        /// <summary>
        /// Reference superelevation used to parameterize the slope constraint (superelevation match)
        /// </summary>
        public SuperElevationNamedEntity ReferenceSlopeConstraintSuperElevationEntity
        {
            get
            {
                return this.GetReferenceEntity<SuperElevationNamedEntity>((uint)ReferenceTag.ReferenceSlopeConstraintSuperElevationEntity);
            }
        }

        /// <summary>
        /// Offset value of distance from a reference transition along the BaseGeometry.
        /// </summary>
        public DoubleEntry ReferenceDistanceConstraintOffsetEntry
        {
            get
            {
                // Unlike the transition links, the offset is stored as an entry rather than a
                // linked entity, so SetReferenceDistanceConstraintOffsetEntry uses the base rule's
                // entry methods.
                return (DoubleEntry)this.GetEntry((uint)ReferenceTag.ReferenceDistanceConstraintOffsetEntry);
            }
        }

        #endregion non-persisted properties

        #region non-persisted convenience properties

        /// <summary>
        /// Indicates if there is any constraint at all
        /// </summary>
        public bool IsConstrained { get { return this.IsDistanceConstrained || this.IsSlopeConstrained; } }

        /// <summary>
        /// Indicates if this transition has a distance constraint different than none
        /// </summary>
        public bool IsDistanceConstrained { get { return (null != DistanceConstraintTypeEntry && (SuperElevationDistanceConstraintType.None != DistanceConstraintTypeEntry.Value)); } }

        /// <summary>
        /// Indicates if this transition has a slope constraint different than none
        /// </summary>
        public bool IsSlopeConstrained { get { return (null != SlopeConstraintTypeEntry && (SuperElevationSlopeConstraintType.None != SlopeConstraintTypeEntry.Value)); } }

        #endregion

        #region convenience properties   

        /// <summary>
        /// Cross slope coming from the rule
        /// </summary>
        public double RuleCrossSlope
        {
            get
            {
                // This getter and the other Rule... properties only store snapshots. StoreRuleData
                // writes them, and no calculation in this class reads them back.
                return m_ruleCrossSlope;
            }

            set
            {
                m_ruleCrossSlope = value;
            }
        }

        /// <summary>
        /// Distance along in ref line coming from the rule
        /// </summary>
        public double RuleDistance
        {
            get
            {
                return m_ruleDistance;
            }

            set
            {
                m_ruleDistance = value;
            }
        }

        /// <summary>
        /// Rule NonLinear curve length
        /// </summary>
        public double RuleNonLinearCurveLength
        {
            get
            {
                return m_ruleNonLinearCurveLength;
            }

            set
            {
                m_ruleNonLinearCurveLength = value;
            }
        }

        /// <summary>
        /// The Rule ignore flag
        /// </summary>
        public bool RuleIgnoreFlag
        {
            get
            {
                return m_ruleIgnore;
            }

            set
            {
                m_ruleIgnore = value;
            }
        }

        /// <summary>
        /// The Rule is left edge pivot flag
        /// </summary>
        public bool RuleIsLeftEdgePivotFlag
        {
            get
            {
                return m_ruleIsLeftEdgePivot;
            }

            set
            {
                m_ruleIsLeftEdgePivot = value;
            }
        }

        /// <summary>
        /// Rule Point type
        /// </summary>
        public string RulePointType
        {
            get
            {
                return m_rulePointType;
            }

            set
            {
                m_rulePointType = value;
            }
        }

        /// <summary>
        /// Rule Transition type
        /// </summary>
        public string RuleTransitionType
        {
            get
            {
                return m_ruleTransitionType;
            }

            set
            {
                m_ruleTransitionType = value;
            }
        }
        #endregion convenience properties

        /// <summary>
        /// Gets the list of available superelevations, excluding the current one and any circularly dependant
        /// One will reference the rule
        /// </summary>
        /// <returns></returns>
        /// 
        public List<string> GetAvaliableSuperElevations()
        {
            //first get all
            List<string> avList = new List<string>();
            // With no target or no parent section the candidate list stays empty. The removal step
            // below still reads TargetSuperElevationTransition.ParentSuperElevation, so a target
            // is required.
            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                avList = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationNames();

            List<string> exclude = new List<string>();
            // The owning superelevation is always excluded. The helper then adds the names of
            // superelevations that would form a circular constraint if chosen.
            exclude.Add(TargetSuperElevationTransition.ParentSuperElevation.Name); // exclude itself by default
            SuperElevationHelpers.GetPossibleSuperelevationCircularConstraints(TargetSuperElevationTransition.ParentSuperElevation, ref exclude);
            // Each excluded name is removed from the candidates if present. The result lists the
            // superelevations a MatchSuperElevation constraint can refer to.
            foreach (string name in exclude)
            {
                if (avList.Contains(name))
                    avList.Remove(name);
            }

            return avList;
        }

        /// <summary>
        /// Gets the list of available points, excluding the current one and any circularly dependant
        /// One will reference the rule
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        ///
        public List<string> GetAvaliableTransitions(SuperElevationHelpers.ConstraintType type)
        {
            //first get all
            List<string> avList = new List<string>();
            // Candidates are all point names in the parent section. This transition's own name and
            // any names the helper flags as circular for the given constraint type are removed
            // next.
            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                avList = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationPointNames();

            List<string> exclude = new List<string>();
            exclude.Add(TargetSuperElevationTransition.Name); // exclude itself by default
            // The exclusion depends on the constraint type passed in, so distance and slope
            // pickers can get different lists for the same transition.
            SuperElevationHelpers.GetPossibleCircularConstraints(type, TargetSuperElevationTransition, ref exclude);
            foreach (string name in exclude)
            {
                if (avList.Contains(name))
                    avList.Remove(name);
            }

            return avList;
        }

        /// <summary>
        /// Returns a localized string for the Distance Constraint Type
        /// </summary>
        /// <returns></returns>
        public string GetDistanceConstraintTypeLocalizedString()
        {
            // Turns the current distance constraint value into display text through the enum
            // converter. It returns an empty string when the option entry is null.
            EnumTypeConverter<SuperElevationDistanceConstraintType> converter = new EnumTypeConverter<SuperElevationDistanceConstraintType>();

            if (null != converter && null != DistanceConstraintTypeEntry)
            {
                return converter.ConvertToString(DistanceConstraintTypeEntry.Value);
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns a localized string for the Slope Constraint Type
        /// </summary>
        /// <returns></returns>
        public string GetSlopeConstraintTypeLocalizedString()
        {
            EnumTypeConverter<SuperElevationSlopeConstraintType> converter = new EnumTypeConverter<SuperElevationSlopeConstraintType>();

            if (null != converter && null != SlopeConstraintTypeEntry)
            {
                return converter.ConvertToString(SlopeConstraintTypeEntry.Value);
            }
            return string.Empty;
        }

        /// <summary>
        /// Determines if transition distance constraint references are valid
        /// </summary>
        /// <returns></returns>
        /// 
        public bool IsDistanceConstraintValid()
        {
            // True only when the type's required references exist: one transition plus the offset
            // entry for DistanceOffset, or two transitions for VectorSlope. None, null and any
            // other value give false.
            if (null != DistanceConstraintTypeEntry)
            {
                switch (DistanceConstraintTypeEntry.Value)
                {
                    case SuperElevationDistanceConstraintType.DistanceOffset:
                        if (null != this.ReferenceDistanceConstraintTransitionEntity1 && null != this.ReferenceDistanceConstraintOffsetEntry)
                            return true;
                        break;

                    case SuperElevationDistanceConstraintType.VectorSlope:
                        if (null != this.ReferenceDistanceConstraintTransitionEntity1 && null != this.ReferenceDistanceConstraintTransitionEntity2)
                            return true;
                        break;
                }
            }
            return false;
        }

        /// <summary>
        /// Determines if transition slope constraint references are valid
        /// </summary>
        /// <returns></returns>
        /// 
        public bool IsSlopeConstraintValid()
        {
            // True when the required references exist: one transition for CrossSlope or
            // MirrorCrossSlope, the superelevation for MatchSuperElevation, or both transitions
            // for VectorSlope. Anything else gives false.
            if (null != SlopeConstraintTypeEntry)
            {
                switch (SlopeConstraintTypeEntry.Value)
                {
                    case SuperElevationSlopeConstraintType.CrossSlope:
                    case SuperElevationSlopeConstraintType.MirrorCrossSlope:
                        if (null != this.ReferenceSlopeConstraintTransitionEntity1)
                            return true;
                        break;

                    case SuperElevationSlopeConstraintType.MatchSuperElevation:
                        if (null != this.ReferenceSlopeConstraintSuperElevationEntity)
                            return true;
                        break;

                    case SuperElevationSlopeConstraintType.VectorSlope:
                        if (null != this.ReferenceSlopeConstraintTransitionEntity1 && null != this.ReferenceSlopeConstraintTransitionEntity2)
                            return true;
                        break;
                }
            }
            return false;
        }

        /// <summary>
        /// Sets all the distance constraint parameters
        /// </summary>
        /// <param name="type"></param>
        /// <param name="transition1"></param>
        /// <param name="transition2"></param>
        /// <param name="value"></param>
        public void SetDistanceConstraint(OptionEntry<SuperElevationDistanceConstraintType> type, SuperElevationTransitionEntity transition1, SuperElevationTransitionEntity transition2, DoubleEntry value)
        {
            // Stores the given option entry object itself and sets or clears each link to match
            // the type. References the type does not use are always removed, and type must be
            // non-null.
            switch (type.Value)
            {
                // DistanceOffset keeps transition1 and the offset entry. The second transition is
                // dropped even if one was supplied.
                case SuperElevationDistanceConstraintType.DistanceOffset:
                    DistanceConstraintTypeEntry = type;
                    SetReferenceDistanceConstraintTransitionEntity1(transition1);
                    SetReferenceDistanceConstraintTransitionEntity2(null);
                    SetReferenceDistanceConstraintOffsetEntry(value);
                    break;

                // VectorSlope keeps both transitions and drops the offset entry.
                case SuperElevationDistanceConstraintType.VectorSlope:
                    DistanceConstraintTypeEntry = type;
                    SetReferenceDistanceConstraintTransitionEntity1(transition1);
                    SetReferenceDistanceConstraintTransitionEntity2(transition2);
                    SetReferenceDistanceConstraintOffsetEntry(null);
                    break;

                // Any other value, None included, stores the type and removes all three distance
                // references.
                default:
                    DistanceConstraintTypeEntry = type;
                    SetReferenceDistanceConstraintTransitionEntity1(null);
                    SetReferenceDistanceConstraintTransitionEntity2(null);
                    SetReferenceDistanceConstraintOffsetEntry(null);
                    break;
            }
        }

        /// <summary>
        /// Sets all the slope constraint parameters
        /// </summary>
        /// <param name="type"></param>
        /// <param name="super"></param>
        /// <param name="transition1"></param>
        /// <param name="transition2"></param>
        public void SetSlopeConstraint(OptionEntry<SuperElevationSlopeConstraintType> type, SuperElevationNamedEntity super, SuperElevationTransitionEntity transition1, SuperElevationTransitionEntity transition2)
        {
            // Works like SetDistanceConstraint: the slope type decides which of the three links
            // are kept, and the rest are removed.
            switch (type.Value)
            {
                // CrossSlope and MirrorCrossSlope share one branch because both need only the
                // first transition; they differ only in UpdateCrossSlope.
                case SuperElevationSlopeConstraintType.CrossSlope:
                case SuperElevationSlopeConstraintType.MirrorCrossSlope:
                    SlopeConstraintTypeEntry = type;
                    SetReferenceSlopeConstraintSuperElevationEntity(null);
                    SetReferenceSlopeConstraintTransitionEntity1(transition1);
                    SetReferenceSlopeConstraintTransitionEntity2(null);
                    break;

                // MatchSuperElevation keeps only the superelevation link, so both transition links
                // are removed.
                case SuperElevationSlopeConstraintType.MatchSuperElevation:
                    SlopeConstraintTypeEntry = type;
                    SetReferenceSlopeConstraintSuperElevationEntity(super);
                    SetReferenceSlopeConstraintTransitionEntity1(null);
                    SetReferenceSlopeConstraintTransitionEntity2(null);
                    break;

                case SuperElevationSlopeConstraintType.VectorSlope:
                    SlopeConstraintTypeEntry = type;
                    SetReferenceSlopeConstraintSuperElevationEntity(null);
                    SetReferenceSlopeConstraintTransitionEntity1(transition1);
                    SetReferenceSlopeConstraintTransitionEntity2(transition2);
                    break;

                default:
                    SlopeConstraintTypeEntry = type;
                    SetReferenceSlopeConstraintSuperElevationEntity(null);
                    SetReferenceSlopeConstraintTransitionEntity1(null);
                    SetReferenceSlopeConstraintTransitionEntity2(null);
                    break;
            }
        }

        /// <summary>
        /// Sets the Distance Constraint Type using a localized string
        /// </summary>
        /// <param name="value"></param>
        public void SetDistanceConstraintTypeByLocalizedString(string value)
        {
            // Parses display text into a distance constraint type. When the conversion returns
            // null, the type is set to None instead.
            EnumTypeConverter<SuperElevationDistanceConstraintType> converter = new EnumTypeConverter<SuperElevationDistanceConstraintType>();

            if (null != converter)
            {
                object convertedvalue = converter.ConvertFromString(value);
                if (null != convertedvalue)
                {
                    // If an option entry already exists it is changed in place, so every holder of
                    // that same object sees the new type. A new entry is created only when the
                    // field is null.
                    if (null == DistanceConstraintTypeEntry)
                        DistanceConstraintTypeEntry = new OptionEntry<SuperElevationDistanceConstraintType>((SuperElevationDistanceConstraintType)convertedvalue);
                    else
                        DistanceConstraintTypeEntry.Value = (SuperElevationDistanceConstraintType)convertedvalue;
                    return;
                }
            }
            // Fallback when the conversion yields nothing: the type becomes None, which
            // IsDistanceConstrained then reports as no distance constraint. Existing references
            // are left as they are.
            if (null == DistanceConstraintTypeEntry)
            {
                DistanceConstraintTypeEntry = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.None);
            }
            else
            {
                DistanceConstraintTypeEntry.Value = SuperElevationDistanceConstraintType.None;
            }
        }

        /// <summary>
        /// Sets the Slope Constraint Type using a localized string
        /// </summary>
        /// <param name="value"></param>
        /// 
        public void SetSlopeConstraintTypeByLocalizedString(string value)
        {
            // Same parsing and fallback as the distance version, applied to the slope constraint
            // type.
            EnumTypeConverter<SuperElevationSlopeConstraintType> converter = new EnumTypeConverter<SuperElevationSlopeConstraintType>();

            if (null != converter)
            {
                object convertedvalue = converter.ConvertFromString(value);
                if (null != convertedvalue)
                {
                    if (null == SlopeConstraintTypeEntry)
                        SlopeConstraintTypeEntry = new OptionEntry<SuperElevationSlopeConstraintType>((SuperElevationSlopeConstraintType)convertedvalue);
                    else
                        SlopeConstraintTypeEntry.Value = (SuperElevationSlopeConstraintType)convertedvalue;
                    return;
                }
            }
            if (null == SlopeConstraintTypeEntry)
            {
                SlopeConstraintTypeEntry = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.None);
            }
            else
            {
                SlopeConstraintTypeEntry.Value = SuperElevationSlopeConstraintType.None;
            }
        }

        /// <summary>
        /// Sets a reference transition by name
        /// Looks up the transition in the parent superelevation
        /// </summary>
        /// <param name="name"></param>
        /// 
        public void SetReferenceDistanceConstraintTransitionEntity1ByName(string name)
        {
            // Looks the name up among the parent section's transitions. With no target or section,
            // or a name that is not found, the result stays null and passing it on removes any
            // existing link.
            SuperElevationTransitionEntity ret = null;

            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                ret = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationTransitionByName(name);

            SetReferenceDistanceConstraintTransitionEntity1(ret);
        }

        /// <summary>
        /// Sets a reference transition by name
        /// Looks up the transition in the parent superelevation
        /// </summary>
        /// <param name="name"></param>
        /// 
        public void SetReferenceDistanceConstraintTransitionEntity2ByName(string name)
        {
            // Same lookup as the first transition. A name that is not found clears the second
            // distance link.
            SuperElevationTransitionEntity ret = null;

            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                ret = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationTransitionByName(name);

            SetReferenceDistanceConstraintTransitionEntity2(ret);
        }

        /// <summary>
        /// Replaces the reference
        /// </summary>
        /// <param name="entity"></param>
        public void SetReferenceDistanceConstraintTransitionEntity1(SuperElevationTransitionEntity entity)
        {
            // Three cases: null with an existing link removes it, an entity with an existing link
            // replaces it, and an entity with no link adds it. Null with nothing linked does
            // nothing. Passing false as the last argument matches the other distance link and the
            // superelevation link.
            if (null == entity && null != ReferenceDistanceConstraintTransitionEntity1)
                base.RemoveReferenceEntity((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity1, ReferenceDistanceConstraintTransitionEntity1);
            else if (null != entity && null != ReferenceDistanceConstraintTransitionEntity1)
                base.ReplaceReferenceEntity((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity1, ReferenceDistanceConstraintTransitionEntity1, entity);
            else if (null != entity)
                base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity1, entity, false);
        }

        /// <summary>
        /// Replaces the reference
        /// </summary>
        /// <param name="entity"></param>
        public void SetReferenceDistanceConstraintTransitionEntity2(SuperElevationTransitionEntity entity)
        {
            // Same add, replace or remove logic as the first distance transition, applied to the
            // second one that VectorSlope uses.
            if (null == entity && null != ReferenceDistanceConstraintTransitionEntity2)
                base.RemoveReferenceEntity((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity2, ReferenceDistanceConstraintTransitionEntity2);
            else if (null != entity && null != ReferenceDistanceConstraintTransitionEntity2)
                base.ReplaceReferenceEntity((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity2, ReferenceDistanceConstraintTransitionEntity2, entity);
            else if (null != entity)
                base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceDistanceConstraintTransitionEntity2, entity, false);
        }

        /// <summary>
        /// Replaces the offset entry that could alter the constraints
        /// </summary>
        /// <param name="entry"></param>
        public void SetReferenceDistanceConstraintOffsetEntry(DoubleEntry entry)
        {
            // Same three-way logic as the transition links, but through the base rule's entry
            // methods, because the offset is a value entry and not a linked entity.
            if (null == entry && null != ReferenceDistanceConstraintOffsetEntry)
                base.RemoveEntry((uint)ReferenceTag.ReferenceDistanceConstraintOffsetEntry, ReferenceDistanceConstraintOffsetEntry);
            else if (null != entry && null != ReferenceDistanceConstraintOffsetEntry)
                base.ReplaceEntry((uint)ReferenceTag.ReferenceDistanceConstraintOffsetEntry, ReferenceDistanceConstraintOffsetEntry, entry);
            else if (null != entry)
                base.AddEntry((uint)ReferenceTag.ReferenceDistanceConstraintOffsetEntry, entry);
        }

        /// <summary>
        /// Sets a reference super by name
        /// Looks up the superelevation in the parent superelevation section
        /// </summary>
        /// <param name="name"></param>
        /// 
        public void SetReferenceSlopeConstraintSuperElevationNamedEntityByName(string name)
        {
            // Looks the name up among the parent section's superelevations. An unknown name or a
            // missing section clears the MatchSuperElevation link.
            SuperElevationNamedEntity ret = null;

            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                ret = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationByName(name);

            SetReferenceSlopeConstraintSuperElevationEntity(ret);
        }

        /// <summary>
        /// Replaces the reference
        /// </summary>
        /// <param name="entity"></param>
        public void SetReferenceSlopeConstraintSuperElevationEntity(SuperElevationNamedEntity entity)
        {
            // Add, replace or remove for the superelevation link, in the same pattern as the
            // transition links and also passing false as the last argument.
            if (null == entity && null != ReferenceSlopeConstraintSuperElevationEntity)
                base.RemoveReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintSuperElevationEntity, ReferenceSlopeConstraintSuperElevationEntity);
            else if (null != entity && null != ReferenceSlopeConstraintSuperElevationEntity)
                base.ReplaceReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintSuperElevationEntity, ReferenceSlopeConstraintSuperElevationEntity, entity);
            else if (null != entity)
                base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintSuperElevationEntity, entity, false);
        }

        /// <summary>
        /// Sets a reference transition by name
        /// Looks up the transition in the parent superelevation
        /// </summary>
        /// <param name="name"></param>
        /// 
        public void SetReferenceSlopeConstraintTransitionEntity1ByName(string name)
        {
            // Resolves the first slope transition by name in the parent section. A name that is
            // not found removes the link.
            SuperElevationTransitionEntity ret = null;

            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                ret = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationTransitionByName(name);

            SetReferenceSlopeConstraintTransitionEntity1(ret);
        }

        /// <summary>
        /// Sets a reference transition by name
        /// Looks up the transition in the parent superelevation
        /// </summary>
        /// <param name="name"></param>
        /// 
        public void SetReferenceSlopeConstraintTransitionEntity2ByName(string name)
        {
            // Resolves the second slope transition, which VectorSlope uses, by name. A name that
            // is not found removes the link.
            SuperElevationTransitionEntity ret = null;

            if (null != TargetSuperElevationTransition && null != TargetSuperElevationTransition.ParentSuperElevationSection)
                ret = TargetSuperElevationTransition.ParentSuperElevationSection.GetSuperElevationTransitionByName(name);

            SetReferenceSlopeConstraintTransitionEntity2(ret);
        }

        /// <summary>
        /// Replaces the reference
        /// </summary>
        /// <param name="entity"></param>
        public void SetReferenceSlopeConstraintTransitionEntity1(SuperElevationTransitionEntity entity)
        {
            // Same three-way logic, but the two slope transition links pass true as the last
            // argument to AddNotMandatoryReferenceEntity, whereas the distance and superelevation
            // links pass false.
            if (null == entity && null != ReferenceSlopeConstraintTransitionEntity1)
                base.RemoveReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity1, ReferenceSlopeConstraintTransitionEntity1);
            else if (null != entity && null != ReferenceSlopeConstraintTransitionEntity1)
                base.ReplaceReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity1, ReferenceSlopeConstraintTransitionEntity1, entity);
            else if (null != entity)
                base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity1, entity, true);
        }

        /// <summary>
        /// Replaces the reference
        /// </summary>
        /// <param name="entity"></param>
        public void SetReferenceSlopeConstraintTransitionEntity2(SuperElevationTransitionEntity entity)
        {
            // Add, replace or remove for the second slope transition, passing true as the last
            // argument like the first slope link.
            if (null == entity && null != ReferenceSlopeConstraintTransitionEntity2)
                base.RemoveReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity2, ReferenceSlopeConstraintTransitionEntity2);
            else if (null != entity && null != ReferenceSlopeConstraintTransitionEntity2)
                base.ReplaceReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity2, ReferenceSlopeConstraintTransitionEntity2, entity);
            else if (null != entity)
                base.AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSlopeConstraintTransitionEntity2, entity, true);
        }

        /// <summary>
        /// Stores the current values of the rule in its rule properties
        /// </summary>
        public void StoreRuleData()
        {
            // Overwrite the rule cross slope and distance. 
            // This information is used if the superelevation point is deleted prior to updating.
            // In the scenario above the calculated cross slope and distance would be incorrect.
            this.RuleCrossSlope = this.ReferenceCrossSlopeEntry.Value;
            // Reads both stored entries and the three option entries without null checks, so the
            // rule must have all of them, which is the state IsValid checks.
            this.RuleDistance = this.ReferenceDistanceEntry.Value;

            this.RuleNonLinearCurveLength = this.NonLinearCurveLength;
            this.RuleIgnoreFlag = this.Ignore;
            // Only the pivot edge is reduced to a boolean; the point and transition types are kept
            // as enum names.
            this.RuleIsLeftEdgePivotFlag = this.PivotEdge.Value == PivotEdgeType.LeftEdge;
            this.RulePointType = this.PointType.Value.ToString();
            this.RuleTransitionType = this.TransitionType.Value.ToString();
        }

        /// <summary>
        /// Indicates whether the rule or its target chain can not be resolved
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <returns></returns>
        public bool IsUnresolved(IObjectTracker objectSpace)
        {
            // Unresolved if the tracker marks this rule unresolved, or if there is no target or
            // parent superelevation rule, or that parent rule is unresolved itself. The checks
            // stop at the first hit, so the parent is asked only when a target exists.
            return objectSpace.IsObjectUnresolved(this) ||
                   null == this.TargetSuperElevationTransition ||
                   null == this.TargetSuperElevationTransition.ParentSuperElevationRule ||
                   this.TargetSuperElevationTransition.ParentSuperElevationRule.IsUnresolved(objectSpace);
        }

        /// <summary>
        /// Indicates whether all the references needed for the evaluation are present
        /// </summary>
        /// <returns></returns>
        public bool IsValid()
        {
            // Checks the same set of references as the guard at the top of EvaluateTarget, so it
            // tells in advance whether an evaluation will run or return false.
            if (null != this.TargetSuperElevationTransition && null != this.TargetSuperElevationTransition.ParentSuperElevationRule && null != this.BaseHorizontal && null != this.PivotEdge && null != this.TransitionType && null != this.PointType && null != this.ReferenceDistanceEntry && null != this.ReferenceCrossSlopeEntry)
                return true;
            return false;
        }

        #region IRule IMPLEMENTATION

        /// <summary>
        /// Rule MessageTag enum
        /// </summary>
        internal enum MessageTag
        {
            /// <summary>
            /// Each value is also the status id passed to AddObjectStatus and RemoveObjectStatus.
            /// ClearMessages walks every member, so a new member is cleared automatically.
            /// </summary>
            DistanceConstraintMissingTransition = 1,
            DistanceConstraintOffsetExceedsRange = 2,
            DistanceConstraintVectorSlopeDontIntersect = 3,
            DistanceConstraintVectorSlopeExceedsRange = 4,
            SlopeConstraintMissingSuperelevation = 5,
            SlopeConstraintMissingTransition = 6,
            SlopeConstraintSuperelevationDontProject = 7,
            SlopeConstraintVectorSlopeDontIntersect = 8,           
        }
        
        /// <summary>
        /// Adds an object status that consists of the rule "SuperelevationTransitionIntegrityCheck: TransitionName is ignored due to issue with violation"
        /// </summary>
        /// <param name="msg"></param>
        private void AddMessage(MessageTag msg)
        {
            // Hard coding the check name since it is a rule for a superelevation transition
            string sCheck = "Superelevation Transition Integrity Check";
            // Builds the context from the target's name, so AddMessage needs a resolved target and
            // is called only from CheckIntegrity during evaluation.
            string parentContext = String.Format("{0}: {1}", StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition"), this.TargetSuperElevationTransition.Name);

            // Inform the user that the transition will be ignored due to not being able to satisfy the constraints
            // e.g. SuperelevationTransition is ignored due to issue with violation
            string sResult = null;
            string sTable = null;
            ObjectStatusCategory.ObjectStatusCategoryType severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
            // Every case posts a Warning. Each case pairs a heading string, distance- or
            // slope-constraint ignored, with a specific reason, and some reasons are shared
            // between the distance and slope groups.
            switch (msg)
            {
                case MessageTag.DistanceConstraintMissingTransition:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_DistanceConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_MissingTransition");
                    break;
                case MessageTag.DistanceConstraintOffsetExceedsRange:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_DistanceConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_OffsetExceedsRange");
                    break;
                case MessageTag.DistanceConstraintVectorSlopeDontIntersect:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_DistanceConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_VectorSlopeDontIntersect");
                    break;
                case MessageTag.DistanceConstraintVectorSlopeExceedsRange:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_DistanceConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_VectorSlopeExceedsRange");
                    break;
                case MessageTag.SlopeConstraintMissingSuperelevation:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_SlopeConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_MissingSuperelevation");
                    break;
                case MessageTag.SlopeConstraintMissingTransition:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_SlopeConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_MissingTransition");
                    break;
                case MessageTag.SlopeConstraintSuperelevationDontProject:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_SlopeConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_SuperelevationDontProject");
                    break;
                case MessageTag.SlopeConstraintVectorSlopeDontIntersect:
                    severity = ObjectStatusCategory.ObjectStatusCategoryType.Warning;
                    sTable = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_SlopeConstraint_Ignored");
                    sResult = RalmeNo.GeometryModel.StringLocalizer.Instance.GetLocalizedString("SuperelevationTransition_Error_VectorSlopeDontIntersect");
                    break;
                // Any value outside the listed tags adds no status.
                default:
                    return;
            }

            // Add the object status
            this.AddObjectStatus(sCheck, severity, (uint)msg, parentContext, sTable, sResult);
        }

        /// <summary>
        /// Validates the configured constraints and posts warnings; it does not change the distance
        /// or slope values. It also prunes links the chosen type does not use and creates a zero
        /// offset entry when needed, so it changes the rule's stored references.
        /// </summary>
        private void CheckIntegrity (IObjectTracker objectSpace, double adjustStartDistance, double adjustEndDistance)
        {
            // Always start out by clearing all messages
            this.ClearMessages();

            // Constraints are optional
            if (null != this.DistanceConstraintTypeEntry)
            {
                switch (DistanceConstraintTypeEntry.Value)
                {
                    case SuperElevationDistanceConstraintType.DistanceOffset:
                        // Remove unnecessary references
                        SetReferenceDistanceConstraintTransitionEntity2(null);

                        if (null != this.ReferenceDistanceConstraintTransitionEntity1)
                        {
                            // Create offset if it doesn't exist
                            if (null == this.ReferenceDistanceConstraintOffsetEntry)
                            {
                                // A DistanceOffset constraint with a reference transition but no
                                // offset gets an offset of 0 here, so IsDistanceConstraintValid
                                // passes on the next distance evaluation.
                                this.SetReferenceDistanceConstraintOffsetEntry(DoubleEntry.CreateForUI(0));
                            }

                            // Same candidate as in DistanceEntry: reference adjusted distance plus
                            // offset. Example: 180.0 + 40.0 = 220.0 against bounds 50.0 and 200.0
                            // fails the inclusion test, so a range warning is posted.
                            double dDistance = this.ReferenceDistanceConstraintTransitionEntity1.AdjustedDistance + this.ReferenceDistanceConstraintOffsetEntry.Value;
                            // The exact negation of the inclusion test in DistanceEntry. A warning
                            // is posted exactly when DistanceEntry would reject the candidate and
                            // fall back to the stored value.
                            if (!ComparisonHelpers.DistancesNearEqual(adjustStartDistance, dDistance) &&
                                 !ComparisonHelpers.DistancesNearEqual(adjustEndDistance, dDistance) &&
                                 (dDistance < adjustStartDistance || adjustEndDistance < dDistance))
                            {
                                // Offset exceeded range
                                AddMessage(MessageTag.DistanceConstraintOffsetExceedsRange);
                            }
                        }
                        else
                        {
                            AddMessage(MessageTag.DistanceConstraintMissingTransition);
                        }
                        break;

                    case SuperElevationDistanceConstraintType.VectorSlope:
                        SetReferenceDistanceConstraintOffsetEntry(null);

                        if (null != this.ReferenceDistanceConstraintTransitionEntity1 && null != this.ReferenceDistanceConstraintTransitionEntity2)
                        {
                            // Reads CrossSlopeEntry, which runs UpdateCrossSlope. It also uses
                            // BaseHorizontal.PlanGeometry without a null check, so this branch
                            // relies on the base horizontal that EvaluateTarget's guard requires.
                            LinearIntersection intersection = SuperElevationHelpers.FindVectorSlopeCrossSlopeIntersection(this.BaseHorizontal.PlanGeometry.Length, this.CrossSlopeEntry.Value, this.ReferenceDistanceConstraintTransitionEntity1.Distance, this.ReferenceDistanceConstraintTransitionEntity1.CrossSlope, this.ReferenceDistanceConstraintTransitionEntity2.Distance, this.ReferenceDistanceConstraintTransitionEntity2.CrossSlope);
                            if (null != intersection)
                            {
                                // Converted to a base distance, as in DistanceEntry, so the range
                                // test uses the same measure as the adjusted bounds.
                                double dDistance = this.BaseHorizontal2d.AdjustDistanceAlongThisToDistanceAlongBase(intersection.PointOn1.DistanceAlong);
                                if (!ComparisonHelpers.DistancesNearEqual(adjustStartDistance, dDistance) &&
                                     !ComparisonHelpers.DistancesNearEqual(adjustEndDistance, dDistance) &&
                                     (dDistance < adjustStartDistance || adjustEndDistance < dDistance))
                                {
                                    AddMessage(MessageTag.DistanceConstraintOffsetExceedsRange);
                                }
                            }
                            else
                            {
                                // A null intersection means the slope lines do not meet.
                                // DistanceEntry then falls back to the stored distance, and this
                                // warning records why.
                                AddMessage(MessageTag.DistanceConstraintVectorSlopeDontIntersect);
                            }
                        }
                        else
                        {
                            AddMessage(MessageTag.DistanceConstraintMissingTransition);
                        }
                        break;

                    // Any other value, None included, is forced to None and all distance links are
                    // removed. An unusual enum value is therefore normalised without a warning.
                    default:
                        // Set Null constraint and Clear references
                        this.DistanceConstraintTypeEntry.Value = SuperElevationDistanceConstraintType.None;
                        SetReferenceDistanceConstraintTransitionEntity1(null);
                        SetReferenceDistanceConstraintTransitionEntity2(null);
                        SetReferenceDistanceConstraintOffsetEntry(null);
                        break;
                }
            }

            // Constraints are optional
            if (null != this.SlopeConstraintTypeEntry)
            {
                switch (SlopeConstraintTypeEntry.Value)
                {
                    case SuperElevationSlopeConstraintType.CrossSlope:
                    case SuperElevationSlopeConstraintType.MirrorCrossSlope:
                        // Remove Unnecessary references
                        this.SetReferenceSlopeConstraintSuperElevationEntity(null);
                        this.SetReferenceSlopeConstraintTransitionEntity2(null);

                        // Only the first transition is needed. If it is missing, UpdateCrossSlope
                        // skips this constraint because IsSlopeConstraintValid fails.
                        if (null == this.ReferenceSlopeConstraintTransitionEntity1)
                        {
                            this.AddMessage(MessageTag.SlopeConstraintMissingTransition);
                        }
                        break;

                    case SuperElevationSlopeConstraintType.MatchSuperElevation:
                        // Remove Unnecessary references
                        SetReferenceSlopeConstraintTransitionEntity1(null);
                        this.SetReferenceSlopeConstraintTransitionEntity2(null);

                        if (null != this.ReferenceSlopeConstraintSuperElevationEntity)
                        {
                            // Reading DistanceEntry may resolve a distance constraint first, so
                            // this check uses the same distance UpdateCrossSlope will use.
                            if (null != this.DistanceEntry)
                            {
                                double dDistance = this.AdjustedDistance;
                                // The distance is checked against the referenced superelevation's
                                // own adjusted range, with the same tolerance-inclusive rule used
                                // elsewhere. Outside that range no slope can be projected from it,
                                // so a warning is posted.
                                double dSEStart = this.ReferenceSlopeConstraintSuperElevationEntity.AdjustedStartDistance;
                                double dSEEnd = this.ReferenceSlopeConstraintSuperElevationEntity.AdjustedEndDistance;
                                if (!ComparisonHelpers.DistancesNearEqual(dSEStart, dDistance) &&
                                     !ComparisonHelpers.DistancesNearEqual(dSEEnd, dDistance) &&
                                     (dDistance < dSEStart || dSEEnd < dDistance))
                                {
                                    this.AddMessage(MessageTag.SlopeConstraintSuperelevationDontProject);
                                }
                            }
                        }
                        else
                        {
                            this.AddMessage(MessageTag.SlopeConstraintMissingSuperelevation);
                        }
                        break;

                    case SuperElevationSlopeConstraintType.VectorSlope:
                        // Remove Unnecessary references
                        SetReferenceSlopeConstraintSuperElevationEntity(null);

                        if (null != this.ReferenceSlopeConstraintTransitionEntity1 && null != this.ReferenceSlopeConstraintTransitionEntity2)
                        {
                            // Repeats the intersection that UpdateCrossSlope uses. A null result
                            // means the stored slope is kept, and this warning records that.
                            LinearIntersection intersection = SuperElevationHelpers.FindVectorSlopeDistanceIntersection(this.Distance, this.ReferenceSlopeConstraintTransitionEntity1.Distance, this.ReferenceSlopeConstraintTransitionEntity1.CrossSlope, this.ReferenceSlopeConstraintTransitionEntity2.Distance, this.ReferenceSlopeConstraintTransitionEntity2.CrossSlope);
                            if (intersection == null)
                            {
                                AddMessage(MessageTag.SlopeConstraintVectorSlopeDontIntersect);
                            }
                        }
                        else
                        {
                            AddMessage(MessageTag.SlopeConstraintMissingTransition);
                        }
                        break;

                    // Any other slope value, None included, is forced to None and all three slope
                    // links are removed.
                    default:
                        // Set Null constraint and Clear references
                        SlopeConstraintTypeEntry.Value = SuperElevationSlopeConstraintType.None;
                        SetReferenceSlopeConstraintSuperElevationEntity(null);
                        SetReferenceSlopeConstraintTransitionEntity1(null);
                        SetReferenceSlopeConstraintTransitionEntity2(null);
                        break;
                }
            }
        }

        /// <summary>
        /// Clears an object status
        /// </summary>
        /// <param name="msg"></param>
        private void ClearMessage(MessageTag msg)
        {
            // Removes the single object status whose id is the message tag's number.
            this.RemoveObjectStatus((uint)msg);
        }

        /// <summary>
        /// Clears all object statuses
        /// </summary>
        private void ClearMessages()
        {
            // Removes the status for every MessageTag member, whether or not it was posted, so
            // CheckIntegrity always starts from a clean set of messages.
            Array values = Enum.GetValues(typeof(MessageTag));
            for (int i = 0; i < values.Length; ++i)
            {
                this.RemoveObjectStatus((uint)(MessageTag)values.GetValue(i));
            }
        }

        public override EvaluationMode EvaluationMode
        {
            // Tells the rule framework to run this rule's evaluation out of process.
            get { return EvaluationMode.OutOfProcess; }
        }

        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            // Declares one impact: the target transition is modified. If the target is unresolved,
            // the impact entry carries null.
            yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modify, this.TargetSuperElevationTransition);
        }

        protected override bool HasImpact(ObjectChangeInfo changeInfo)
            {
            // Every change counts as relevant, so any change event delivered to this rule leads to
            // a full evaluation.
            return true;
        }

        /// <summary>
        /// Returns Accepted only when both arguments are non-null and EvaluateTarget succeeds. A
        /// false result or a null argument gives Error, and an exception becomes an Error report
        /// carrying its source and message.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            try
            {
                if (null != objectSpace && null != changeEvents)
                {
                    // we compute everything every time, so the individual changes don't need to be inspected
                    if (EvaluateTarget(objectSpace))
                        return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
                }
                return new RuleEvaluationReport(RuleProcessingStatus.Error);
            }
            catch (Exception ex)
            {
                return new RuleEvaluationReport(RuleProcessingStatus.Error, LogSeverity.Error, ex.Source, ex.Message);
            }
        }

        /// <summary>
        /// Full evaluation path. It returns false without changing anything if a required reference
        /// is missing. Otherwise it runs every step inside a compute session of the parent section,
        /// so the computed-flags can cache results across the steps that reread the distance and
        /// slope.
        /// </summary>
        internal bool EvaluateTarget(IObjectTracker objectSpace)
        {
            //do not proceed with null references			
            if (null == this.TargetSuperElevationTransition || null == this.TargetSuperElevationTransition.ParentSuperElevationRule || null == this.BaseHorizontal || null == this.PivotEdge || null == this.TransitionType || null == this.PointType || null == this.ReferenceDistanceEntry || null == this.ReferenceCrossSlopeEntry)
                return false;

            // Clamps the stored distance into the target's adjusted range before any computation.
            // Example: with bounds 50.0 and 200.0, a stored 30.0 becomes 50.0 and 260.0 becomes
            // 200.0.
            if (ReferenceDistanceEntry.Value < AdjustedStartDistance)
                ReferenceDistanceEntry.Value = AdjustedStartDistance;
            else if (ReferenceDistanceEntry.Value > AdjustedEndDistance)
                ReferenceDistanceEntry.Value = AdjustedEndDistance;

            // set the compute flag so that the computation enters
            TargetSuperElevationTransition.ParentSuperElevationSection.BeginCompute(false);
            // Set the name of the target superelevation transition
            TargetSuperElevationTransition.UpdateName();

            // Runs after BeginCompute so the CrossSlopeComputed flag sticks. Later reads of
            // CrossSlopeEntry in CheckIntegrity then return this result without recomputing it.
            this.UpdateCrossSlope();
            // mark the transition as dirty
            this.TargetSuperElevationTransition.Touch();
            // check the integrity now
            this.CheckIntegrity(objectSpace, this.AdjustedStartDistance, this.AdjustedEndDistance);
            // save this changes
            objectSpace.PersistChanges(this);
            // Both the rule, whose entries and links may have changed, and the target transition
            // are saved.
            objectSpace.PersistChanges(this.TargetSuperElevationTransition);

            // Closes the compute session opened above. After this the computed-flag setters store
            // only false again.
            this.TargetSuperElevationTransition.ParentSuperElevationSection.EndCompute();

            return true;
        }

        /// <summary>
        /// Adds nothing to the report. This rule's checks are posted as object statuses by the
        /// private CheckIntegrity during EvaluateTarget.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        #endregion IRule IMPLEMENTATION

        #region CPP ACCESSORS
        /// <summary>
        /// Holder of the target superelevation transition.
        /// </summary>
        internal IObjectHolder TargetSuperElevationTransitionEntityHolder { get { return m_targetSuperElevationTransitionEntityHolder; } set { m_targetSuperElevationTransitionEntityHolder = value; } }
        #endregion CPP ACCESSORS
    }
}
