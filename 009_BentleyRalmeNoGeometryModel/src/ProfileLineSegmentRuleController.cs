/*
 * Edits a profile line segment rule through entry holders for the start and end points, length,
 * signed distance, grade, elevation and solution selection, and keeps those holders in step with
 * the rule and its target line. Construction reads entries from the current rule's sub-rule and
 * fills any holder still null with a zero or default value. It then marks each holder as active
 * (it drives the rule) or passive (it is computed from the line), and refreshes the passive ones.
 * The setters push an edited value back by replacing the sub-rule or segment definition, or, for
 * PI-based lines, by moving the end point directly. UpdateRule reuses or rebuilds a sub-rule
 * chosen from the constant-elevation flag, the two point constraints and the grade's passive
 * state, and UpdateConstraints produces the sliding point rules.
 */
using System;
using System.Collections.Generic;

using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.ElementRules;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileLineSegmentRuleController : GeometricRuleController<ProfileLineSegmentRule>, IProfileEntityRuleControler
    {
        /// <summary>
        /// Created on demand by the StartPoint and EndPoint properties, or built by SetEntries from
        /// the sub-rule's own point entries.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;
        /// <summary>
        /// Refreshed from the line's projected length whenever passive; SetPassiveEntries never
        /// marks it active.
        /// </summary>
        private EntryHolder<DistanceEntry> m_length;
        /// <summary>
        /// Active only when the sub-rule is an origin-grade rule whose segment end is defined by
        /// distance.
        /// </summary>
        private EntryHolder<SignedDistanceEntry> m_signedDistance;
        /// <summary>
        /// Its passive flag decides, in GetProfileLineRuleType, between a through-point rule
        /// (passive) and an origin-grade rule (active).
        /// </summary>
        private EntryHolder<SlopeEntry> m_slope;
        private SectionSpace m_geometricSpace;
        /// <summary>
        /// Defaults to false; when true, UpdateRuleInternal builds a constant-elevation sub-rule
        /// whatever the point constraints are.
        /// </summary>
        private BoolEntryHolder m_constantElevation = new BoolEntryHolder(new BoolEntry(false));
        /// <summary>
        /// Passed to the ProfileLineSegmentRule constructor when UpdateRuleInternal has no current
        /// rule to update.
        /// </summary>
        private BaseProfileEntityFactory m_factory;
        /// <summary>
        /// Needed only when building a two-element constraint sub-rule.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        /// <summary>
        /// Both constraints start as default instances, but the setters accept null, so the Method
        /// and Constraint properties fall back to defaults.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint = new ConstructionConstraint();
        private ConstructionConstraint m_endPointConstraint = new ConstructionConstraint();
        /// <summary>
        /// Sub-rule seen by the last SetEntries; UpdateEntries compares it with the current
        /// sub-rule to detect a replacement.
        /// </summary>
        private Object m_subRule;
        /// <summary>
        /// Overwritten with the line's start Y on every UpdatePassiveEntries, and reset to zero by
        /// InitializeNullEntries.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_elevation;
        /// <summary>
        /// Ahead by default; Back makes UpdatePassiveEntries swap which line end feeds the start
        /// and end points.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ProfileLineSegmentRule.SolutionSelection>> m_solutionSelection;
        /// <summary>
        /// Read only when a constant-elevation sub-rule is created.
        /// </summary>
        private LinearEntity2d m_referenceLinearEntity2d;

        /// <summary>
        /// No rule exists yet, so every holder just gets its default value.
        /// </summary>
        public ProfileLineSegmentRuleController()
        {
            InitializeNullEntries(null, null);
        }

        public ProfileLineSegmentRuleController(IObjectTracker objectSpace, ProfileLineSegmentRule lineSegmentRule)
            : base(objectSpace, lineSegmentRule)
        {
            // The finally block runs InitializeNullEntries even if SetEntries throws, so every
            // holder is non-null before an exception leaves the constructor.
            try
            {
                m_geometricSpace = lineSegmentRule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();
            }
            finally
            {
                InitializeNullEntries(null, null);
            }

            // Holders exist at this point, so the active and passive flags can be set from the
            // sub-rule type and the passive values read from the line.
            SetPassiveEntries();

            // This replaces the space set before SetEntries with the target entity's space cast to
            // SectionSpace, or null when the rule has no target entity.
            m_geometricSpace = lineSegmentRule?.TargetProfileEntity?.GeometricSpace != null ? lineSegmentRule.TargetProfileEntity.GeometricSpace as SectionSpace : null;
        }

        public LinearEntity2d ReferenceLinearEntity2d {
            get { return m_referenceLinearEntity2d; }
        }

        public PointEntryHolder StartPoint
        {
            get
            {
                // Creates the holder only when it is still null, so callers never receive null.
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        public EntryHolder<DistanceEntry> Length
        {
            get { return m_length; }
        }

        public EntryHolder<SignedDistanceEntry> SignedDistance
        {
            get { return m_signedDistance; }
        }

        public EntryHolder<SlopeEntry> Grade
        {
            get { return m_slope; }
        }

        /// <summary>
        /// The setter swaps the whole holder, so it should be set before UpdateRule reads its
        /// value.
        /// </summary>
        public BoolEntryHolder ConstantElevation
        {
            get { return m_constantElevation; }
            set { m_constantElevation = value; }
        }

        public EntryHolder<DeltaZEntry> Elevation
        {
             get { return m_elevation; }
        }

        public OptionEntryHolder<OptionEntry<ProfileLineSegmentRule.SolutionSelection>> SolutionSelection
        {
            get { return m_solutionSelection; }
        }

        /// <summary>
        /// Hides the base Install and delegates to InstallInternal.
        /// </summary>
        public new void Install(IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// Must be called before UpdateRule creates a new rule, because that supplies both
        /// factories; a null factory falls back to the space's own profile entity factory.
        /// </summary>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;
            if (factory == null)
                m_factory = m_geometricSpace.GetProfileEntityFactory();
            else
                m_factory = factory;
            m_constrainedPointFactory = m_geometricSpace.GetConstrainedPointEntity2dFactory();
        }

        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Returns a fresh default when the field is null, so changes made to that returned object
        /// are not kept.
        /// </summary>
        public ConstructionConstraint StartPointConstraint
        {
            get 
            {
                if (m_startPointConstraint == null)
                    return new ConstructionConstraint();
                return m_startPointConstraint;
            }
        }

        /// <summary>
        /// A null constraint reads as the Point method.
        /// </summary>
        public ConstructionConstraintMethod StartPointConstraintMethod 
        {
            get 
            {
                if (m_startPointConstraint == null)
                    return ConstructionConstraintMethod.Point;
                return m_startPointConstraint.Method;
            }
        }

        public void SetEndPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_endPointConstraint = pointConstraint;
        }

        public ConstructionConstraintMethod EndPointConstraintMethod
        {
            get
            {
                if (m_endPointConstraint == null)
                    return ConstructionConstraintMethod.Point;
                return m_endPointConstraint.Method;
            }
        }

        public ConstructionConstraint EndPointConstraint
        {
            get
            {
                if (m_endPointConstraint == null)
                    return new ConstructionConstraint();
                return m_endPointConstraint;
            }
        }


        /// <summary>
        /// Needs a current rule, and wraps the signed distance computed by that rule.
        /// </summary>
        public SignedDistanceEntry GetDeltaX()
        {
            return new SignedDistanceEntry(CurrentRule.GetSignedDistance());
        }

        /// <summary>
        /// Forwards the value unchanged; SetLengthValue then applies the direction of the current
        /// line.
        /// </summary>
        public void SetSignedDeltaXValue(SignedDistanceEntry val)
        {
            DistanceEntry lengthDist = new DistanceEntry(val.Value);
            SetLengthValue(lengthDist);
        }

        public void SetLengthValue(DistanceEntry val)
        {
            ProfileLine tline = TargetProfileLine;

            //keeping into account that line can be backward
            double signedDistance = CurrentRule.GetSignedDistance();
            // The factor is the sign of the current signed distance, or +1 when it is zero.
            // Example: a current signed distance of -25 with val 10 gives a factor of -1 and a
            // stored value of -10.
            double factor = signedDistance == 0 ? 1 : signedDistance / Math.Abs(signedDistance);
            m_signedDistance.Entry.Value = val.Value*factor;

            // A PI-based line keeps its rule, and only its end point is recomputed from the start
            // point, the held grade and the new length.
            if (CurrentRule.Tag == ComplexPIHelper.TAG_PIBasedLineRule)
            {
                double slope = m_slope.Entry.Value;
                double length = Math.Abs(val.Value);
                // When the end lies left of the start, slope and length are both negated before
                // the line is built from the start point.
                if (EndPoint.Entry.PointElement.Coordinates.X < StartPoint.Entry.PointElement.Coordinates.X)
                {
                    slope = -slope;
                    length = -length;
                }
                ProfileLine toStore = new ProfileLine(StartPoint.Entry.PointElement.Coordinates, slope, length);
                // Passive entries are refreshed from the computed line, not from the target line,
                // which has not been re-evaluated yet.
                EndPoint.Entry.PointElement.Coordinates = toStore.EndPoint.Coordinates;
                UpdatePassiveEntries(toStore);
            }
            else
            {
                // Any other line is switched to an origin-grade sub-rule that ends by the new
                // signed distance; SetPassiveEntries then works out the active entries again from
                // that rule.
                ProfileLineByOriginGradeRule newRule = new ProfileLineByOriginGradeRule(CurrentRule.ProfileLineRule.CivilModel, StartPoint.Entry, m_slope.Entry);
                CurrentRule.SetProfileLineRule(newRule);
                SegmentDefinition newDefinition = new SegmentDefinition();
                newDefinition.SetStartPositionByPoint(StartPoint.Entry);
                newDefinition.SetEndPositionByDistance(m_signedDistance.Entry);
                CurrentRule.SetSegmentDefinition(newDefinition);
                SetPassiveEntries();
            }
        }

        /// <summary>
        /// The PI branch and the passive branch read the grade from m_slope rather than from val,
        /// so the holder must already contain the new grade.
        /// </summary>
        public void SetGradeValue(SlopeEntry val)
        {
            // Captured before any change so that the active-grade branch refreshes passive entries
            // from the existing geometry.
            ProfileLine storedLine = TargetProfileLine;
            if (CurrentRule.Tag == ComplexPIHelper.TAG_PIBasedLineRule)
            {
                double slope = m_slope.Entry.Value;
                // The length comes from the absolute held signed distance; the direction is
                // reapplied just below.
                double length = Math.Abs(m_signedDistance.Entry.Value);
                if (EndPoint.Entry.PointElement.Coordinates.X < StartPoint.Entry.PointElement.Coordinates.X)
                {
                    slope = -slope;
                    length = -length;
                }
                ProfileLine toStore = new ProfileLine(StartPoint.Entry.PointElement.Coordinates, slope, length);
                EndPoint.Entry.PointElement.Coordinates = toStore.EndPoint.Coordinates;
                UpdatePassiveEntries(toStore);
            }
            else
            {
                // A passive grade was computed rather than entered, so the sub-rule becomes
                // origin-grade to let the grade drive the line.
                if (m_slope.IsPassive)
                {
                    ProfileLineByOriginGradeRule newRule = new ProfileLineByOriginGradeRule(CurrentRule.ProfileLineRule.CivilModel, StartPoint.Entry, m_slope.Entry);
                    CurrentRule.SetProfileLineRule(newRule);
                    SegmentDefinition newDefinition = new SegmentDefinition();
                    newDefinition.SetStartPositionByPoint(StartPoint.Entry);
                    newDefinition.SetEndPositionByDistance(m_signedDistance.Entry);
                    CurrentRule.SetSegmentDefinition(newDefinition);
                    SetPassiveEntries();
                }
                else
                {
                    // In this case VUI is rotating the element. It is not required to create a new rule since the rule only store the Grade value provide, so we have just to update
                    ProfileLineByOriginGradeRule newRule = CurrentRule.ProfileLineRule as ProfileLineByOriginGradeRule;
                    // Only the display format is copied from val; the passive entries are then
                    // refreshed from the line captured at the start.
                    if (newRule != null)
                    {
                        newRule.Grade.Format = val.Format;
                    }

                    UpdatePassiveEntries(storedLine);
                }
            }
        }

        /// <summary>
        /// Only stores the constraint for the next UpdateRule; no enhanced rule is produced.
        /// </summary>
        public EnhancedRule EvaluateEndPointConstraint(ConstructionConstraint constraint)
        {
            m_endPointConstraint=constraint;
            return null;
        }


        public void SetReferenceLinearEntity2d(LinearEntity2d value)
        {
            m_referenceLinearEntity2d = value;
        }

        /// <summary>
        /// Passive entries are refreshed from the line captured before the move, so derived values
        /// follow the existing geometry until the rule is evaluated again.
        /// </summary>
        public void SetStartPoint(DPoint3d value)
        {
            ProfileLine storedLine = TargetProfileLine;
            StartPoint.Entry.Value = value;
            UpdatePassiveEntries(storedLine);
        }

        public void SetEndPoint(DPoint3d value)
        {
            //Set end point is only applicable when the rule is of type ProfileLineByOriginThroughPointRule
            ProfileLine storedLine = TargetProfileLine;
            EndPoint.Entry.Value = value;
            // Both points now define the line, so the sub-rule becomes a through-point rule built
            // on the current point entries.
            ProfileLineByOriginThroughPointRule newRule = new ProfileLineByOriginThroughPointRule(CurrentRule.CivilModel, StartPoint.Entry, EndPoint.Entry);
            CurrentRule.SetProfileLineRule(newRule);
            ProfileLine newLine = new ProfileLine(StartPoint.Entry.PointElement.Coordinates, EndPoint.Entry.PointElement.Coordinates);

            // The segment ends at the end point; SetPassiveEntries then makes both points active.
            SegmentDefinition newDefinition = new SegmentDefinition();
            newDefinition.SetStartPositionByPoint(StartPoint.Entry);
            newDefinition.SetEndPositionByPoint(EndPoint.Entry);
            CurrentRule.SetSegmentDefinition(newDefinition);
            SetPassiveEntries();
        }

        /// <summary>
        /// Both points keep their X and take val as their Y; the segment definition is replaced but
        /// the sub-rule is kept.
        /// </summary>
        public void SetElevationValue(DeltaZEntry val)
        {
            DPoint3d newStart = new DPoint3d(StartPoint.Value.X, val.Value);
            StartPoint.Entry.Value = newStart;

            DPoint3d newEnd = new DPoint3d(EndPoint.Value.X, val.Value);
            EndPoint.Entry.Value = newEnd;

            SegmentDefinition newDefinition = new SegmentDefinition();
            newDefinition.SetStartPositionByPoint(StartPoint.Entry);
            newDefinition.SetEndPositionByPoint(EndPoint.Entry);
            CurrentRule.SetSegmentDefinition(newDefinition);
        }

        /// <summary>
        /// True only when the point's rule is the sliding point-to-linear-element rule.
        /// </summary>
        private bool IsPointHasSlidingConstraint(PointEntity2d point)
        {
            if (point.GeometricRule == null)
                return false;
            else if (point.GeometricRule is Pnt2dToLinElemFromPnt2dAndAngleRule)
                return true;
            else
                return false;
        }

        /// <summary>
        /// The rule returned by UpdateRuleInternal is discarded, because that method already stores
        /// it in CurrentRule.
        /// </summary>
        public override void UpdateRule()
        {
            UpdateRuleInternal();
        }

        /// <summary>
        /// Adds rules to drop to the caller's removedRule list, and returns the rules to keep or
        /// add.
        /// </summary>
        public List<Object> UpdateConstraints(List<EnhancedRule> removedRule)
        {
            return UpdateConstraintsInternal(removedRule);
        }

        /// <summary>
        /// Creates a temporary ProfileLine representing the new line currently edited, without modifying the CIF, 
        /// just to show it graphically.
        /// </summary>
        public ProfileLine[] CalculateLineCollection()
        {
            // Builds a preview only when both ends have a reference element and both use the
            // Tangent method; otherwise it returns an empty array.
            ConstructionConstraint startConstraint = m_startPointConstraint;
            ConstructionConstraint endConstraint = m_endPointConstraint;

            //default return object - empty collection
            ProfileLine[] results = new ProfileLine[0];

            if (startConstraint.ReferenceElement == null)
                return results;
            if (endConstraint.ReferenceElement == null)
                return results;

            if (startConstraint.Method != ConstructionConstraintMethod.Tangent)
                return results;
            if (endConstraint.Method != ConstructionConstraintMethod.Tangent)
                return results;

            // The profile geometry of each reference entity is passed to the tangent constructor,
            // which returns the candidate lines.
            ProfileEntity profileEntity = startConstraint.ReferenceElement as ProfileEntity;
            ProfileElement startElement = profileEntity.ProfileGeometry;
            profileEntity = endConstraint.ReferenceElement as ProfileEntity;
            ProfileElement endElement = profileEntity.ProfileGeometry;

            results = ProfileLineConstructor.CreateLineTangentToTwoElements(startElement, endElement);

            return results;
        }

        private List<Object> UpdateConstraintsInternal(List<EnhancedRule> removedRule)
        {
            List<Object> constraints = new List<Object>();

            // When both ends slide, any existing rules on the two points are queued for removal
            // and no constraint is returned.
            if (m_startPointConstraint.IsASlidingPointConstraint && m_endPointConstraint.IsASlidingPointConstraint)
            {
                if (StartPoint.Entry.PointElement.GeometricRule != null)
                    removedRule.Add(StartPoint.Entry.PointElement.GeometricRule);
                if (EndPoint.Entry.PointElement.GeometricRule != null)
                    removedRule.Add(EndPoint.Entry.PointElement.GeometricRule);

                return constraints;
            }

            // An already constrained start point keeps its rule when that rule is the sliding
            // type, and only the rule's user point is moved to the current coordinates.
            if (StartPoint.Entry.PointElement.IsConstrained)
            {
                Pnt2dToLinElemFromPnt2dAndAngleRule newRule = (StartPoint.Entry.PointElement.GeometricRule == null) ? null :
                    StartPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;

                if (newRule != null)
                {
                    newRule.UserPoint = StartPoint.Entry.PointElement.Coordinates;
                    constraints.Add(newRule);
                }
            }
            else if (m_startPointConstraint.IsASlidingPointConstraint)
            {
                Pnt2dToLinElemFromPnt2dAndAngleRule newRule = new Pnt2dToLinElemFromPnt2dAndAngleRule(
                    CivilModel,
                    m_startPointConstraint.ReferenceElement,
                    EndPoint.Entry.PointElement,
                    new AngleEntry(m_startPointConstraint.ConstrainedAngle),
                    StartPoint.Entry.PointElement.Coordinates, StartPoint.Entry.PointElement, false);
                constraints.Add(newRule);
            }

            // Unlike the start point, an existing end rule is queued for removal when the end
            // point no longer slides.
            if (EndPoint.Entry.PointElement.IsConstrained)
            {
                Pnt2dToLinElemFromPnt2dAndAngleRule newRule = (EndPoint.Entry.PointElement.GeometricRule == null) ? null :
                    EndPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;

                if (newRule != null)
                {
                    // The end point rule is queued for removal when the end no longer slides;
                    // otherwise it is kept as a constraint.
                    if (!m_endPointConstraint.IsASlidingPointConstraint)
                        removedRule.Add(newRule);
                    else
                    {
                        newRule.UserPoint = EndPoint.Entry.PointElement.Coordinates;
                        constraints.Add(newRule);
                    }
                }
            }
            else if (m_endPointConstraint.IsASlidingPointConstraint)
            {
                Pnt2dToLinElemFromPnt2dAndAngleRule newRule = new Pnt2dToLinElemFromPnt2dAndAngleRule(
                    CivilModel,
                    m_endPointConstraint.ReferenceElement,
                    StartPoint.Entry.PointElement,
                    new AngleEntry(m_endPointConstraint.ConstrainedAngle),
                    EndPoint.Entry.PointElement.Coordinates, EndPoint.Entry.PointElement, false);
                constraints.Add(newRule);
            }

            return constraints;
        }

        /// <summary>
        /// Selects which sub-rule class UpdateRuleInternal creates or reuses.
        /// </summary>
        private enum ProfileLineRuleType
        {
            LineByOriginGradeRule,
            LineByOriginThroughPointRule,
            LineBy2LinElemConstraintRule,
            LineByConstantElevation
        };

        private ProfileLineSegmentRule UpdateRuleInternal()
        {
            // The start position is always defined by point in this method.
            SegmentDefinitionMethod startDefinition = SegmentDefinitionMethod.Point;
            SegmentDefinitionMethod endDefinition = GetEndPositionMethod();

            // An existing sub-rule is reused when its class matches the chosen kind; otherwise the
            // cast yields null and a new one is built.
            ProfileLineRule subRule = CurrentRule == null ? null : CurrentRule.ProfileLineRule;

            PointEntry pntEntry = StartPoint.Entry;

            //Default rule to create
            ProfileLineRuleType rule = ProfileLineRuleType.LineByConstantElevation;
            // A set constant-elevation flag overrides the kind derived from the constraints and
            // the grade.
            if (!ConstantElevation.Entry.Value)
                rule = GetProfileLineRuleType();

            //Create the ProfileLineRule
            switch (rule)
            {
                case ProfileLineRuleType.LineBy2LinElemConstraintRule:
                    if (subRule != null)
                        subRule = subRule as ProfileLineBy2LinElemConstraintRule;
                    double startAngle = m_startPointConstraint.ConstrainedAngle;
                    double endAngle = m_endPointConstraint.ConstrainedAngle;
                    if (subRule == null)
                        subRule = new ProfileLineBy2LinElemConstraintRule(CivilModel,
                            m_startPointConstraint.ReferenceElement as ProfileEntity, StartPoint.Entry.PointElement.Coordinates,
                            m_endPointConstraint.ReferenceElement as ProfileEntity, EndPoint.Entry.PointElement.Coordinates,
                            new OffsetEntry(0d), new AngleEntry(startAngle),
                            new OffsetEntry(0d), new AngleEntry(endAngle),
                            m_constrainedPointFactory);
                    else
                    {
                        // A reused two-element rule gets only new angles and nearest points; its
                        // reference elements are kept.
                        ProfileLineBy2LinElemConstraintRule by2LinRule = subRule as ProfileLineBy2LinElemConstraintRule;
                        by2LinRule.AngleToFirst.Value = startAngle;
                        by2LinRule.AngleToSecond.Value = endAngle;
                        by2LinRule.SetNearestPoints(StartPoint.Entry.PointElement.Coordinates, EndPoint.Entry.PointElement.Coordinates);
                    }
                    break;
                case ProfileLineRuleType.LineByOriginGradeRule:
                    if (subRule != null)
                        subRule = subRule as ProfileLineByOriginGradeRule;
                    if (subRule == null)
                        subRule = new ProfileLineByOriginGradeRule(CivilModel, pntEntry, m_slope.Entry);
                    break;
                case ProfileLineRuleType.LineByOriginThroughPointRule:
                    if (subRule != null)
                        subRule = subRule as ProfileLineByOriginThroughPointRule;
                    if (subRule == null)
                        subRule = new ProfileLineByOriginThroughPointRule(CivilModel, pntEntry, EndPoint.Entry);
                    break;
                case ProfileLineRuleType.LineByConstantElevation:
                    if (subRule != null)
                        subRule = subRule as ProfileLineByConstantElevationRule;
                    // Uses ReferenceLinearEntity2d, which is set only through
                    // SetReferenceLinearEntity2d.
                    if (subRule == null)
                        subRule = new ProfileLineByConstantElevationRule(CivilModel, ReferenceLinearEntity2d, pntEntry, EndPoint.Entry);
                    break;
            }

            //Crete the end position rule
            SegmentDefinition endpointDef = new SegmentDefinition();
            // A two-element rule defines both ends by its reference elements; a Tangent constraint
            // maps to Tangent, and every other method maps to Perpendicular.
            if (subRule is ProfileLineBy2LinElemConstraintRule)
            {
                SegmentDefinitionMethod methodFirst = m_startPointConstraint.Method == ConstructionConstraintMethod.Tangent ? SegmentDefinitionMethod.Tangent : SegmentDefinitionMethod.Perpendicular;
                SegmentDefinitionMethod methodSecond = m_endPointConstraint.Method == ConstructionConstraintMethod.Tangent ? SegmentDefinitionMethod.Tangent : SegmentDefinitionMethod.Perpendicular;
                endpointDef = new SegmentDefinition(
                    methodFirst, m_startPointConstraint.ReferenceElement,
                    methodSecond, m_endPointConstraint.ReferenceElement);
            }
            else
            {
                if (startDefinition == SegmentDefinitionMethod.Point)
                    endpointDef.SetStartPositionByPoint(pntEntry);
                // Distance ends at the held signed distance and Point ends at the end point; any
                // other method leaves the end unset.
                switch (endDefinition)
                {
                    case SegmentDefinitionMethod.Point:
                        endpointDef.SetEndPositionByPoint(EndPoint.Entry);
                        break;
                    case SegmentDefinitionMethod.Distance:
                        endpointDef.SetEndPositionByDistance(SignedDistance.Entry);
                        break;
                }
            }

            //Create the Rule
            if (CurrentRule == null)
                CurrentRule = new ProfileLineSegmentRule(CivilModel, subRule, endpointDef, m_factory);
            else
            {
                // The sub-rule is replaced only when it is a different instance, but the segment
                // definition and solution selection are always written.
                if (subRule != CurrentRule.ProfileLineRule)
                    CurrentRule.SetProfileLineRule(subRule);
                CurrentRule.SetSegmentDefinition(endpointDef);
                CurrentRule.SolutionSelect = m_solutionSelection.Entry;
            }
            return CurrentRule;
        }

        /// <summary>
        /// Each of the two constraints must be Perpendicular or Tangent, in any mix, to give a
        /// two-element rule. Example: start Tangent and end Point fall through to the grade test,
        /// where a passive grade gives a through-point rule.
        /// </summary>
        private ProfileLineRuleType GetProfileLineRuleType()
        {
            ProfileLineRuleType ret = ProfileLineRuleType.LineByOriginGradeRule;
            if (((m_endPointConstraint.Method == ConstructionConstraintMethod.Perpendicular) ||
                (m_endPointConstraint.Method == ConstructionConstraintMethod.Tangent)) &&
                ((m_startPointConstraint.Method == ConstructionConstraintMethod.Perpendicular) ||
                (m_startPointConstraint.Method == ConstructionConstraintMethod.Tangent)))
                ret = ProfileLineRuleType.LineBy2LinElemConstraintRule;
            else if (m_slope.IsPassive)
                ret = ProfileLineRuleType.LineByOriginThroughPointRule;
            else
                ret = ProfileLineRuleType.LineByOriginGradeRule;
            return ret;
        }

        /// <summary>
        /// Distance is chosen when the grade is active and the end point is unconstrained, or when
        /// the signed distance is active. Example: with both the grade and the distance passive,
        /// the result is Point.
        /// </summary>
        private SegmentDefinitionMethod GetEndPositionMethod()
        {
            SegmentDefinitionMethod ret = SegmentDefinitionMethod.Point;
            if ((!m_slope.IsPassive && !m_endPoint.PointElement.IsConstrained) || (!m_signedDistance.IsPassive))
                ret = SegmentDefinitionMethod.Distance;
            return ret;
        }

        /// <summary>
        /// Only null holders are filled; the elevation holder is always replaced. Every caller here
        /// passes null, so the distance and grade start at zero.
        /// </summary>
        void InitializeNullEntries(SignedDistanceEntry distance, SlopeEntry grade)
        {
            if (m_signedDistance == null)
                 m_signedDistance = new EntryHolder<SignedDistanceEntry>(distance == null ? new SignedDistanceEntry(0.0) : distance);
            if (m_length == null)
                 m_length = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            if (m_slope == null)
                 m_slope = new EntryHolder<SlopeEntry>(grade == null ? new SlopeEntry(0.0) : grade);
            if (m_solutionSelection == null)
                m_solutionSelection = new OptionEntryHolder<OptionEntry<ProfileLineSegmentRule.SolutionSelection>>(new OptionEntry<ProfileLineSegmentRule.SolutionSelection>(ProfileLineSegmentRule.SolutionSelection.Ahead));
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            m_elevation = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
        }

        /// <summary>
        /// Clears every entry holder so that SetEntries and InitializeNullEntries can rebuild them;
        /// the constraints, the flag and the factories are left alone.
        /// </summary>
        void NullEntries()
        {
            m_signedDistance = null;
            m_length = null;
            m_slope = null;
            m_startPoint = null;
            m_endPoint = null;
            m_elevation = null;
            m_solutionSelection = null;
        }

        /// <summary>
        /// Needs a non-null CurrentRule, which the first test already dereferences; holders this
        /// method does not set stay null until InitializeNullEntries.
        /// </summary>
        void SetEntries()
        {
            if (CurrentRule.SolutionSelect != null)
            {
                m_solutionSelection = new OptionEntryHolder<OptionEntry<ProfileLineSegmentRule.SolutionSelection>>(CurrentRule.SolutionSelect);
            }

            // Recorded so that UpdateEntries can later tell whether the sub-rule was replaced.
            m_subRule = CurrentRule.ProfileLineRule;
            ProfileLineByOriginThroughPointRule originThroughRule = CurrentRule == null ? null : CurrentRule.ProfileLineRule as ProfileLineByOriginThroughPointRule;
            if (originThroughRule != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(originThroughRule.OriginPoint, this);
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(originThroughRule.ThroughPoint, this);
            }
            else
            {
                ProfileLineByOriginGradeRule originGradeRule = CurrentRule.ProfileLineRule as ProfileLineByOriginGradeRule;
                if (originGradeRule != null)
                {
                    m_startPoint = PointEntryHolder.CreateFromShallowCopy(originGradeRule.OriginPoint, this);
                    // The segment's end method decides whether the end position entry is read as a
                    // point or as a signed distance, and the cast relies on that match.
                    if (CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Point)
                        m_endPoint = PointEntryHolder.CreateFromShallowCopy((PointEntry)CurrentRule.EndPositionEntry, this);
                    else
                        m_signedDistance = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.EndPositionEntry.ShallowCopy());
                    m_slope = new EntryHolder<SlopeEntry>((SlopeEntry)originGradeRule.Grade.ShallowCopy());
                }
                else
                {
                    // A two-element sub-rule matches none of these branches, so no holder is built
                    // from it.
                    ProfileLineByConstantElevationRule elevationRule = CurrentRule == null ? null : CurrentRule.ProfileLineRule as ProfileLineByConstantElevationRule;
                    if (elevationRule != null)
                    {
                        m_startPoint = PointEntryHolder.CreateFromShallowCopy(elevationRule.OriginPoint, this);
                        m_endPoint = PointEntryHolder.CreateFromShallowCopy(elevationRule.ThroughPoint, this);
                    }
                }
            }
        }

        /// <summary>
        /// Nothing changes when the target line is missing or invalid. Otherwise every holder
        /// except the solution selection becomes passive, and then the entries defined by the
        /// sub-rule are made active.
        /// </summary>
        void SetPassiveEntries()
        {
            ProfileLine line = TargetProfileLine;
            if (line == null)
                return;

            //Set every entries as Passive
            m_length.IsPassive = true;
            m_signedDistance.IsPassive = true;
            m_slope.IsPassive = true;
            StartPoint.IsPassive = true;
            EndPoint.IsPassive = true;
            m_elevation.IsPassive = true;
            m_solutionSelection.IsPassive = false;

            //Determine the line rule
            ProfileLineByOriginThroughPointRule rule1 = CurrentRule == null ? null : CurrentRule.ProfileLineRule as ProfileLineByOriginThroughPointRule;
            // A two-element sub-rule matches none of the following branches, so all of its entries
            // stay passive.
            if (rule1 != null)
            {
                StartPoint.IsPassive = false;
                EndPoint.IsPassive = false;
            }
            else
            {
                ProfileLineByOriginGradeRule rule2 = CurrentRule == null ? null : CurrentRule.ProfileLineRule as ProfileLineByOriginGradeRule;
                if (rule2 != null)
                {
                    StartPoint.IsPassive = false;
                    // For an origin-grade rule, the end is driven by the end point or by the
                    // signed distance, following how the segment end is defined.
                    if (CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Point)
                        EndPoint.IsPassive = false;
                    else
                        m_signedDistance.IsPassive = false;
                    m_slope.IsPassive = false;
                }
                else
                {
                    ProfileLineByConstantElevationRule rule3 = CurrentRule == null ? null : CurrentRule.ProfileLineRule as ProfileLineByConstantElevationRule;
                    if (rule3 != null)
                    {
                        StartPoint.IsPassive = false;
                        EndPoint.IsPassive = false;
                    }
                }
            }
            UpdatePassiveEntries(line);
        }

        /// <summary>
        /// Null when no rule exists.
        /// </summary>
        ProfileEntity TargetProfileEntity
        {
            get 
            {
                if (CurrentRule == null)
                    return null;
                return CurrentRule.TargetProfileEntity;
            }
        }

        /// <summary>
        /// Null unless the target entity exists, its state is Valid, and its base geometry is a
        /// ProfileLine.
        /// </summary>
        ProfileLine TargetProfileLine
        {
            get
            {
                if (CurrentRule == null ||
                    CurrentRule.TargetProfileEntity == null ||
                    CurrentRule.TargetProfileEntity.State != State.Valid)
                    return null;
                return CurrentRule.TargetProfileEntity.BaseGeometry as ProfileLine;
            }
        }

        protected override void UpdateEntries()
        {
            // Rebuilds only when the sub-rule instance changed since the last SetEntries;
            // m_subRule stays null on a controller built with the default constructor, so no
            // rebuild happens there.
            if (m_subRule != null && m_subRule != CurrentRule.ProfileLineRule)
            {
                try
                {
                    NullEntries();
                    SetEntries();
                }
                finally
                {
                    InitializeNullEntries(null, null);
                }
                SetPassiveEntries();
            }
        }

        /// <summary>
        /// Only passive holders are overwritten, but the elevation is always set from the line's
        /// start Y.
        /// </summary>
        void UpdatePassiveEntries(ProfileLine line)
        {
            if (line == null)
                return;
            if ((m_length != null) && (m_length.IsPassive))
                m_length.Entry.SetParameter(new DistanceParameter(line == null ? 0.0 : line.ProjectedLength));
            if ((m_signedDistance != null) && (m_signedDistance.IsPassive))
                m_signedDistance.Entry.SetParameter(new SignedDistanceParameter(CurrentRule == null ? 0.0 : CurrentRule.GetSignedDistance()));
            if ((m_slope != null) && (m_slope.IsPassive))
                m_slope.Entry.SetParameter(new SlopeParameter(line == null ? 0.0 : line.Slope));
            if ((StartPoint != null) && (StartPoint.IsPassive))
            {
                // Back swaps the ends. Example: for a line from (100,50) to (200,52), Back gives a
                // start of (200,52), an end of (100,50) and an elevation of 50.
                if (m_solutionSelection.Entry.Value == ProfileLineSegmentRule.SolutionSelection.Back)
                    StartPoint.Entry.Value = line == null ? new DPoint3d(0, 0) : line.EndPoint.Coordinates;
                else
                    StartPoint.Entry.Value = line == null ? new DPoint3d(0, 0) : line.StartPoint.Coordinates;
            }
            if ((EndPoint != null) && (EndPoint.IsPassive))
            {
                if (m_solutionSelection.Entry.Value == ProfileLineSegmentRule.SolutionSelection.Back)
                    EndPoint.Entry.Value = line == null ? new DPoint3d(0, 0) : line.StartPoint.Coordinates;
                else
                    EndPoint.Entry.Value = line == null ? new DPoint3d(0, 0) : line.EndPoint.Coordinates;
            }
            m_elevation.Entry.Value = line.StartPoint.Coordinates.Y;
        }

        /// <summary>
        /// Returns the space last set by the constructor or by SetLongSectionSpace.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
