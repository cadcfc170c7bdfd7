/*
 * Edits a line-segment rule interactively. The controller keeps editable entries for start point,
 * end point, length, signed distance and direction, plus a start and an end construction
 * constraint, and rewrites the rule's line rule and segment definition when one of them changes.
 * SetPassiveEntries marks each entry as active (it drives the rule) or passive according to the
 * current line rule kind. UpdatePassiveEntries then refreshes the passive entries from the
 * resulting line geometry. UpdateRuleInternal and UpdateConstraintsInternal turn the chosen
 * constraints into rule objects, using the factories supplied by Install, and GetSnapMode reports
 * tangent or perpendicular snapping for the two endpoint entries.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
/// <summary>
/// LineSegmentRuleController class for edit on feature.
/// </summary>
    public class LineSegmentRuleController : GeometricRuleController<LineSegmentRule>, IPointEntrySnapMode
    {
        #region Field
        private PointEntryHolder m_startPoint;                  //start point entry
        private PointEntryHolder m_endPoint;                    //end point entry
        private EntryHolder<DistanceEntry> m_length;            //length entry
        private EntryHolder<SignedDistanceEntry> m_signedDistance;  //signed distance entry
        private EntryHolder<DirectionEntry> m_direction;            //direction entry
        /// <summary>
        /// Line rule that was current when SetEntries last read the entries; UpdateEntries compares
        /// it with CurrentRule.LineRule and rebuilds the entries only when the rule object has been
        /// replaced.
        /// </summary>
        private object m_subRule;
        /// <summary>
        /// Both constraints start as default ConstructionConstraint objects, but the setters accept
        /// any value, so the getters below still guard against null.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint = new ConstructionConstraint() ;                   //start construction constraint
        private ConstructionConstraint m_endPointConstraint = new ConstructionConstraint() ;
        private TwoDSpace m_geometricSpace;                         //GeometricSpace(TwoDspace or TwoDNoneAlignedSpace in xing)
        /// <summary>
        /// Factory handed to a LineSegmentRule that UpdateRuleInternal creates when no rule exists
        /// yet; it is assigned only by Install.
        /// </summary>
        private ILinearEntity2dFactory m_factory;               //TwoDSpace object reference
        /// <summary>
        /// Passed to a new LineBy2LinElemConstraintRule in UpdateRuleInternal; Install takes it
        /// from the plan space.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;//constraint point factory
        #endregion

        #region Ctor
        /// <summary>
        /// Default constructor.
        /// </summary>
        public LineSegmentRuleController()
        {
            // With no rule to read from, every entry is created with zero values and both point
            // holders are created, so the entry properties do not return null.
            InitializeNullEntries(null, null);
        }
        //constructor
        public LineSegmentRuleController(IObjectTracker objectSpace, LineSegmentRule lineSegmentRule)
            : base(objectSpace, lineSegmentRule)
        {
            // If reading the rule throws, the finally block still fills any entry left null with a
            // zero default. The exception then propagates and SetPassiveEntries is skipped.
            try
            {
                // Taken from the rule here; Install can later replace it with the plan space it is
                // given.
                m_geometricSpace = lineSegmentRule.TargetTwoDSpace;
                SetEntries();
                InitializeConstructionConstraint();
            }
            finally 
            {
                // InitializeNullEntries fills only fields that are still null, so entries already
                // read by SetEntries are kept. For example, an origin-through-point rule sets only
                // the two points, and distance, length and direction become zero-valued entries.
                InitializeNullEntries(null, null);
            }
            // Decides which entries the current line rule drives and fills the passive ones from
            // the target line; flags stay untouched when there is no valid target line.
            SetPassiveEntries();
        }
        #endregion

        /// <summary>
        /// Must run before UpdateRuleInternal creates a new segment rule or a two-element
        /// constraint rule, since those use the factory and the constrained point factory set here.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, TwoDSpace planSpace,
            ILinearEntity2dFactory factory)
        {
            InstallInternal(objectSpace, civilModel);
            m_factory = factory;
            m_geometricSpace = planSpace;
            m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
        }


        #region Public Method

        /// <summary>
        /// Start point entry
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
                // The holder is created on first access, so this getter never returns null, even
                // right after NullEntries has cleared the field.
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return (m_startPoint);
            }
        }

        /// <summary>
        /// End point entry
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return (m_endPoint);
            }
        }
        /// <summary>
        /// Length entry.
        /// </summary>
        public EntryHolder<DistanceEntry> Length
        {
            get
            {
                // No lazy creation here, unlike StartPoint; the value is non-null only once
                // InitializeNullEntries or SetEntries has filled it.
                return (m_length);
            }
        }

        /// <summary>
        /// Signed distance entry.
        /// </summary>
        public EntryHolder<SignedDistanceEntry> SignedDistance
        {
            get
            {
                return (m_signedDistance);
            }
        }
        /// <summary>
        /// Direction entry
        /// </summary>
        public EntryHolder<DirectionEntry> Direction
        {
            get
            {
                return (m_direction);
            }
        }
        /// <summary>
        /// Set start point constraint.
        /// </summary>
        /// <param name="pointConstraint">ConstructionConstraint</param>
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Start point constraint
        /// </summary>
        public ConstructionConstraint StartPointConstraint
        {
            get
            {
                // A null field yields a new default constraint on each call; that object is not
                // stored back into the field.
                return m_startPointConstraint == null ? new ConstructionConstraint() : m_startPointConstraint;
            }
        }

        /// <summary>
        /// Construction constraint start method
        /// </summary>
        public ConstructionConstraintMethod StartPointConstraintMethod
        {
            get
            {
                // A null constraint is reported as the plain Point method.
                return m_startPointConstraint == null ? ConstructionConstraintMethod.Point : m_startPointConstraint.Method;
            }
        }
        /// <summary>
        /// Set endpoint construction constraint.
        /// </summary>
        /// <param name="pointConstraint">ConstructionConstraint</param>
        public void SetEndPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_endPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Construction constraint end method.
        /// </summary>
        public ConstructionConstraintMethod EndPointConstraintMethod
        {
            get
            {
                // Same null fallback as the start method: a missing end constraint counts as
                // Point.
                return m_endPointConstraint == null ? ConstructionConstraintMethod.Point : m_endPointConstraint.Method;
            }
        }

        /// <summary>
        /// End point constraint
        /// </summary>
        public ConstructionConstraint EndPointConstraint
        {
            get
            {
                return m_endPointConstraint == null ? new ConstructionConstraint() : m_endPointConstraint;
            }
        }

        /// <summary>
        /// Change the end point through new length.
        /// </summary>
        /// <param name="val">DistanceEntry.</param>
        public void SetLengthValue(DistanceEntry val)
        {
            // Keeps the direction of travel and changes only the magnitude. For example, with a
            // current signed distance of -12 and a new length of 5, the sign is -1 and the signed
            // distance entry becomes -5.
            LineSegmentRule currentRule = CurrentRule;
            LinearElement linearElement = TargetLine;
            double signedDistance = currentRule.GetSignedDistance();
            // A zero distance would divide by zero, so it is treated as positive and the new
            // length is used as is.
            double sign = signedDistance == 0 ? 1 : signedDistance / Math.Abs(signedDistance);
            m_signedDistance.Entry.Value = val.Value * sign;
            // For rules tagged as PI-based lines, the rule structure is left alone. The end point
            // is moved to the end of a line built from the start point, direction and new signed
            // distance, and the passive entries follow that line.
            if (currentRule.Tag == ComplexPIHelper.TAG_PIBasedLineRule)
            {
                var line = Line.Create2(StartPoint.Entry.PointElement.Coordinates, m_direction.Entry.Value, m_signedDistance.Entry.Value);
                EndPoint.Entry.PointElement.Coordinates = line.EndPoint.Coordinates;
                UpdatePassiveEntries(line);
                return;
            }

            // When the signed distance is active and the rule is already origin-plus-direction,
            // the distance already defines the end. Only the end point coordinates and the passive
            // entries need updating.
            if (m_signedDistance.IsPassive == false)
            {
                if (currentRule.LineRule is LineByOriginDirectionRule)
                {
                    Line line = Line.Create2(StartPoint.Entry.PointElement.Coordinates, m_direction.Entry.Value, m_signedDistance.Entry.Value);
                    EndPoint.Entry.PointElement.Coordinates = line.EndPoint.Coordinates;
                    UpdatePassiveEntries(line);
                    return;
                }
            }
                //change the line rule to original point rule with direction;
                SegmentDefinition segment = new SegmentDefinition();
                // In every other case the line rule is replaced by an origin-plus-direction rule
                // that reuses the existing start point and direction entries.
                LineByOriginDirectionRule originRule = new LineByOriginDirectionRule(CurrentRule.LineRule.CivilModel,
                    StartPoint.Entry, m_direction.Entry);
                // ReverseStatus decides which end carries the point and which the distance. None
                // starts at StartPoint with the distance at the end. ByPoint starts at EndPoint.
                // ByDistance puts the distance first and StartPoint last, and copies the reversed
                // flag onto the new rule.
                switch (CurrentRule.LineRule.ReverseStatus)
                {
                    case LineRule.ReverseStatusState.None:
                        CurrentRule.SetLineRule(originRule);
                        segment.SetStartPositionByPoint(StartPoint.Entry);
                        segment.SetEndPositionByDistance(m_signedDistance.Entry);
                        break;
                    case LineRule.ReverseStatusState.ByPoint:
                        CurrentRule.SetLineRule(originRule);
                        segment.SetStartPositionByPoint(EndPoint.Entry);
                        segment.SetEndPositionByDistance(m_signedDistance.Entry);
                        break;
                    case LineRule.ReverseStatusState.ByDistance:
                        originRule.ReverseStatus = LineRule.ReverseStatusState.ByDistance;
                        CurrentRule.SetLineRule(originRule);
                        segment.SetStartPositionByDistance(m_signedDistance.Entry);
                        segment.SetEndPositionByPoint(StartPoint.Entry);
                        break;
                    default:
                        break;
                }
                // After the new rule and segment are applied, SetPassiveEntries recomputes the
                // active flags for the origin-direction rule and refreshes the passive entries
                // from the target line.
                CurrentRule.SetSegmentDefinition(segment);
                SetPassiveEntries();
                return;
        }

        /// <summary>
        /// Set the direction value.
        /// </summary>
        /// <param name="val">DirectionEntry.</param>
        public void SetDirectionValue(DirectionEntry val)
        {
            LineSegmentRule currentRule = CurrentRule;
            Line targetLine = TargetLine;
            // The PI-based path matches SetLengthValue: the end point is recomputed from start,
            // direction and signed distance without restructuring the rule.
            if (currentRule.Tag == ComplexPIHelper.TAG_PIBasedLineRule)
            {
                var line = Line.Create2(StartPoint.Entry.PointElement.Coordinates, m_direction.Entry.Value, m_signedDistance.Entry.Value);
                EndPoint.Entry.PointElement.Coordinates = line.EndPoint.Coordinates;
                UpdatePassiveEntries(line);
                return;
            }
            // A passive direction means the current line rule is not driven by direction. The
            // given parameter is copied into the entry, and the rule is converted to
            // origin-plus-direction so that the direction takes effect.
            if (m_direction.IsPassive)
            {
                m_direction.Entry.SetParameter(val.Parameter);
                SegmentDefinition segment = new SegmentDefinition();
                LineByOriginDirectionRule originRule = new LineByOriginDirectionRule(
                    CurrentRule.LineRule.CivilModel, StartPoint.Entry, m_direction.Entry);
                // Each reverse state picks the same point and distance placement as in
                // SetLengthValue.
                switch (CurrentRule.LineRule.ReverseStatus)
                {
                    case LineRule.ReverseStatusState.None:
                        CurrentRule.SetLineRule(originRule);
                        segment.SetStartPositionByPoint(StartPoint.Entry);
                        segment.SetEndPositionByDistance(m_signedDistance.Entry);
                        break;
                    case LineRule.ReverseStatusState.ByPoint:
                        CurrentRule.SetLineRule(originRule);
                        segment.SetStartPositionByPoint(EndPoint.Entry);
                        segment.SetEndPositionByDistance(m_signedDistance.Entry);
                        break;
                    case LineRule.ReverseStatusState.ByDistance:
                        CurrentRule.SetLineRule(originRule);
                        segment.SetStartPositionByDistance(m_signedDistance.Entry);
                        segment.SetEndPositionByPoint(StartPoint.Entry);
                        break;
                    default:
                        break;
                }
                CurrentRule.SetSegmentDefinition(segment);
                SetPassiveEntries();
                return;
            }
            // An active direction already drives the rule, so only the passive entries are
            // refreshed from the current target line.
            UpdatePassiveEntries(targetLine);
        }

        /// <summary>
        /// evaluate the start point constraint.
        /// </summary>
        /// <param name="constraint">ConstructionConstraint.</param>
        public EnhancedRule EvaluateStartPointConstraint(ConstructionConstraint constraint)
        {
            // The constraint is always stored. Only TangentPoint and PerpPoint produce a rule;
            // other methods return null after storing.
            m_startPointConstraint = constraint;
            ConstructionConstraintMethod method = constraint.Method;
            switch (method)
            {
                    case ConstructionConstraintMethod.TangentPoint:
                    // For TangentPoint, the direction parameter is derived from the reference
                    // element at the start point with a skew of 0; PerpPoint below uses PI/2.
                    AngleParameter angle1 = new AngleParameter(0) ;
                    return new DirectionParameterFromLinearEntity2dRule(constraint.ReferenceElement,
                        StartPoint.Entry.PointElement, angle1, m_direction.Entry.Parameter);
                case ConstructionConstraintMethod.PerpPoint:
                    AngleParameter angle2 = new AngleParameter(Math.PI * 0.5);
                      return new DirectionParameterFromLinearEntity2dRule(constraint.ReferenceElement,
                        StartPoint.Entry.PointElement, angle2, m_direction.Entry.Parameter);
                default:
                    return null;
            }
        }

        /// <summary>
        /// evaluate the end point constraint.
        /// </summary>
        /// <param name="constraint">ConstructionConstraint.</param>
        public EnhancedRule EvaluateEndPointConstraint(ConstructionConstraint constraint)
        {
            // The end constraint is only recorded, for later use by UpdateRule, UpdateConstraints
            // and CalculateLineCollection; no rule is produced for it.
            m_endPointConstraint = constraint;
            return null;
        }
        //transform to line by origin point through point
        private void TransformToOriginThroughPoint()
        {
            // Converts the rule to origin-through-point, reusing the current line rule when it
            // already has that type. The line passed to SetPassiveEntriesWithNewLine is built from
            // the entry values, not read from TargetLine.
            LineSegmentRule currentRule = CurrentRule;
            SegmentDefinition segment = new SegmentDefinition();
            LineByOriginThroughPointRule lineRule = currentRule.LineRule as LineByOriginThroughPointRule;
            Line line;
            // When not reversed, the origin is StartPoint, the through point is EndPoint, and the
            // segment runs start to end.
            if (CurrentRule.LineRule.ReverseStatus == LineRule.ReverseStatusState.None)
            {
                if (lineRule == null)
                {
                    lineRule = new LineByOriginThroughPointRule(CurrentRule.LineRule.CivilModel, 
                        StartPoint.Entry, EndPoint.Entry);
                }
                CurrentRule.SetLineRule(lineRule);
                segment.SetStartPositionByPoint(StartPoint.Entry);
                segment.SetEndPositionByPoint(EndPoint.Entry);
                line = Line.Create1(StartPoint.Value, EndPoint.Value);              
                CurrentRule.SetSegmentDefinition(segment);
            }
            else
            {
                // When reversed, EndPoint becomes the origin and the segment and line run from
                // EndPoint to StartPoint.
                if (lineRule == null)
                {
                    lineRule = new LineByOriginThroughPointRule(CurrentRule.LineRule.CivilModel,  
                        EndPoint.Entry, StartPoint.Entry);
                }
                segment.SetStartPositionByPoint(EndPoint.Entry);
                segment.SetEndPositionByPoint(StartPoint.Entry);
                CurrentRule.SetLineRule(lineRule);
                line = Line.Create1(EndPoint.Entry.Value, StartPoint.Entry.Value);  
            }
            CurrentRule.SetSegmentDefinition(segment);
            SetPassiveEntriesWithNewLine(line);
        }
        /// <summary>
        /// Replace the Rule used the oldPoint with new point.
        /// </summary>
        /// <param name="oldPoint">point element don't use anymore.</param>
        /// <param name="newPoint">point element to replace old point.</param>
        /// <param name="objectTracker">object tracker.</param>
        public void ReplacePointEntity2d(PointEntity2d oldPoint, PointEntity2d newPoint, IObjectTracker objectTracker)
        {
            // Any oldPoint that is not the start point element is handled as the end point in the
            // else branch. Each reference that does not yet hold newPoint is redirected: the
            // controller entry, the segment position entry and the line rule's point entry.
            if (StartPoint.Entry.PointElement == oldPoint)
            {
                if (StartPoint.Entry.PointElement != newPoint)
                    StartPoint.Entry.SetNewPointElement(newPoint);
                PointEntry startSegmentPointEntry = CurrentRule.StartPositionEntry as PointEntry;
                if (startSegmentPointEntry != null && startSegmentPointEntry.PointElement != newPoint)
                {
                    // If the caller passes the same element twice, the entry already holds it.
                    // oldPoint is then taken from the stale segment entry, so the rewiring below
                    // still has a distinct element to replace.
                    if ((oldPoint == newPoint))
                        oldPoint = startSegmentPointEntry.PointElement;
                    // Index 1 goes with the start position entry here, and index 2 with the end
                    // position entry in the else branch.
                    CurrentRule.ReplaceEntryReferencedObject(1, CurrentRule.StartPositionEntry, 
                            newPoint);
                }
                // The line rule's origin entry is treated the same way; it is redirected only when
                // it still refers to another element.
                PointEntry linePointEntry = CurrentRule.LineRule.OriginPointEntry as PointEntry;
                if (linePointEntry != null && linePointEntry.PointElement != newPoint)
                {
                    if ((oldPoint == newPoint))
                        oldPoint = linePointEntry.PointElement;
                    CurrentRule.LineRule.ReplaceEntryReferencedObject(1,
                            linePointEntry, newPoint);
                }
                // Cross-references are rewired only when two distinct elements remain. This covers
                // the angle rules that reference oldPoint, this rule's references, and the line
                // rule's target.
                if (oldPoint != newPoint)
                {
                    //Linking 
                    foreach (Pnt2dToLinElemFromPnt2dAndAngleRule rule in oldPoint.GetRuleReferences<Pnt2dToLinElemFromPnt2dAndAngleRule>())
                    {
                       rule.ReplaceReferenceEntity(oldPoint, newPoint);
                    }
                    CurrentRule.ReplaceReferenceEntity(oldPoint, newPoint);
                    CurrentRule.LineRule.ReplaceTargetEntity(oldPoint, newPoint);
                }
                // SetStartPoint recomputes the segment from the new start before the changed rule
                // is persisted through the tracker.
                SetStartPoint();
                objectTracker.PersistChanges(this.CurrentRule);
            }
            else
            {
                if (EndPoint.Entry.PointElement != newPoint)
                    EndPoint.Entry.SetNewPointElement(newPoint);
                PointEntry endSegmentPointEntry = CurrentRule.EndPositionEntry as PointEntry;
                if (endSegmentPointEntry != null && endSegmentPointEntry.PointElement != newPoint)
                {
                    if ((oldPoint == newPoint))
                        oldPoint = endSegmentPointEntry.PointElement;
                    CurrentRule.ReplaceEntryReferencedObject(2, CurrentRule.EndPositionEntry, 
                            newPoint);
                }
                // Only an origin-through-point rule holds the end as a through point; other line
                // rule kinds have no end point entry to redirect.
                LineByOriginThroughPointRule lineRule = CurrentRule.LineRule as LineByOriginThroughPointRule;
                if (lineRule != null && lineRule.ThroughPoint != null && 
                    lineRule.ThroughPoint.PointElement != newPoint)
                {
                    if ((oldPoint == newPoint))
                        oldPoint = lineRule.ThroughPoint.PointElement;
                    CurrentRule.LineRule.ReplaceEntryReferencedObject(2,
                        lineRule.ThroughPoint, newPoint);
                }
                if (oldPoint != newPoint)
                {
                    //Linking to
                    foreach (Pnt2dToLinElemFromPnt2dAndAngleRule rule in oldPoint.GetRuleReferences<Pnt2dToLinElemFromPnt2dAndAngleRule>())
                    {
                        rule.ReplaceReferenceEntity(oldPoint, newPoint);
                    }
                    CurrentRule.ReplaceReferenceEntity(oldPoint, newPoint);
                    CurrentRule.LineRule.ReplaceTargetEntity(oldPoint, newPoint);
                }                
                // Mirrors the start branch: the segment is recomputed from the new end, then the
                // rule is persisted.
                SetEndPoint();
                objectTracker.PersistChanges(this.CurrentRule);
            }
        }
        //do set start point
        public void SetStartPoint()
        {
            Line line = TargetLine;
            // When the end is defined by distance, EndPoint first takes the end coordinates of the
            // current geometry, so the conversion below starts from where the segment actually
            // ends.
            if (CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
            {
                EndPoint.Value = CurrentRule.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
            }
            // When the start is defined by distance, as in the reversed ByDistance layout,
            // EndPoint takes the geometry's start coordinates instead.
            if (CurrentRule. StartSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
            {
                EndPoint.Value = CurrentRule.TargetLinearEntity.BaseGeometry.StartPoint.Coordinates;
            }
            // The rule is converted to origin-through-point if the start is passive, the line rule
            // is of another kind, or either end uses a distance. Otherwise the existing
            // through-point rule is kept and only the segment is reset to point-to-point.
            if (StartPoint.IsPassive || (!(CurrentRule.LineRule is LineByOriginThroughPointRule)) 
                           || CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance
                           || CurrentRule.StartSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
            {
                TransformToOriginThroughPoint();
                return;
            }
            SegmentDefinition segment = new SegmentDefinition();
            segment.SetStartPositionByPoint(StartPoint.Entry);
            segment.SetEndPositionByPoint(EndPoint.Entry);
            CurrentRule.SetSegmentDefinition(segment);
            // The new line is built from the entry values so the passive entries match the points
            // just applied.
            Line newLine = Line.Create1(StartPoint.Value, EndPoint.Value);
            UpdatePassiveEntries(newLine);
        }
        //do set end point
        public void SetEndPoint()
        {
            Line line1 = TargetLine;
            LinearElement linearElement = line1;
            SegmentDefinition segment = new SegmentDefinition();
            // Uses the same conversion test as SetStartPoint, except that the end point's passive
            // flag is checked.
            if (EndPoint.IsPassive || (!(CurrentRule.LineRule is LineByOriginThroughPointRule))
                           || CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance
                           || CurrentRule.StartSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
            {
                TransformToOriginThroughPoint();
                return;
            }
            Line line = Line.Create1(StartPoint.Value, EndPoint.Value);
            segment.SetStartPositionByPoint(StartPoint.Entry);
            segment.SetEndPositionByPoint(EndPoint.Entry);
            CurrentRule.SetSegmentDefinition(segment);
            if (line != null)
                UpdatePassiveEntries(line);
        }
        /// <summary>
        /// True only when the point's own geometric rule is a Pnt2dToLinElemFromPnt2dAndAngleRule;
        /// points with no rule, or a rule of another kind, return false.
        /// </summary>
        private bool IsPointHasSlidingConstraint(PointEntity2d point)
        {
            if (point.GeometricRule == null)
            {
                return false;
            }
            if (point.GeometricRule is Pnt2dToLinElemFromPnt2dAndAngleRule)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// update rule
        /// </summary>
        public override void UpdateRule()
        {
            // The rule returned by UpdateRuleInternal is dropped here; the result is visible
            // through CurrentRule.
            UpdateRuleInternal();
        }

        /// <summary>
        /// update constrain
        /// </summary>
        /// <param name="removedRule">all removed rules.</param>
        /// <returns>all the added gemetric rules.</returns>
        public List<object> UpdateConstraints(List<EnhancedRule> removedRule)
        {
            // removedRule is both input and output. Rules that must be deleted are appended to it,
            // and the returned list holds rules to add or keep.
            return UpdateConstraintsInternal(removedRule);
        }

        /// <summary>
        /// Calculate the line constraint result
        /// </summary>
        /// <returns>all query result</returns>
        public Line[] CalculateLineCollection()
        {
            // Returns an empty array unless both constraints have a reference element and each
            // uses Tangent or Perpendicular. TangentPoint and PerpPoint do not qualify.
            ConstructionConstraint startConstraint = m_startPointConstraint;
            ConstructionConstraint endConstraint = m_endPointConstraint;
            Line[] lines = new Line[0] ;
            if (startConstraint.ReferenceElement == null)
            {
                return lines;
            }
            if (endConstraint.ReferenceElement == null)
            {
                return lines;
            }
            if (startConstraint.Method != ConstructionConstraintMethod.Tangent 
                && startConstraint.Method != ConstructionConstraintMethod.Perpendicular)
            {
                return lines;
            }
            if (endConstraint.Method != ConstructionConstraintMethod.Tangent 
                && endConstraint.Method != ConstructionConstraintMethod.Perpendicular)
            {
                return lines;
            }
            // Tangent maps to a slant angle of 0 and Perpendicular to PI/2. For example, a Tangent
            // start and a Perpendicular end give 0 and PI/2.
            double slantAngleStart = startConstraint.Method == ConstructionConstraintMethod.Tangent ? 0 : Math.PI * 0.5;
            double slantAngleEnd = endConstraint.Method == ConstructionConstraintMethod.Tangent ? 0 : Math.PI * 0.5;
            LinearElement linearElementStart = startConstraint.ReferenceElement.BaseGeometry;
            LinearElement linearElementEnd = endConstraint.ReferenceElement.BaseGeometry;
            // A complex reference is replaced by the element Helpers.SingleArcInComplex returns
            // for it before the tangent lines are computed.
            if (linearElementStart is LinearComplex)
            {
                linearElementStart = Helpers.SingleArcInComplex(linearElementStart);
            }
            if (linearElementEnd is LinearComplex)
            {
                linearElementEnd = Helpers.SingleArcInComplex(linearElementEnd);
            }
            // The offsets passed for both elements are zero; the array holds every candidate line,
            // and the caller picks one.
            lines = Line.CreateTangentToTwoElements(linearElementStart, linearElementEnd, 0, slantAngleStart, 0, slantAngleEnd);
            return lines;
        }
        //update constrain for rule
        List<object> UpdateConstraintsInternal(List<EnhancedRule> removedRule)
        {
            List<object> addedRules = new List<object>();
            // When both ends are sliding constraints, both endpoint geometric rules are queued for
            // removal and nothing is added.
            if (m_startPointConstraint.IsASlidingPointConstraint  && m_endPointConstraint.IsASlidingPointConstraint  )
            {
                if (StartPoint.Entry.PointElement.GeometricRule != null)
                    removedRule.Add(StartPoint.Entry.PointElement.GeometricRule);
                if (EndPoint.Entry.PointElement.GeometricRule != null)
                    removedRule.Add(EndPoint.Entry.PointElement.GeometricRule);
                return addedRules;
            }
            // A start point that is already constrained by an angle rule keeps that rule. Its user
            // point moves to the current start coordinates and it is returned for re-adding. A
            // constrained point with a rule of another kind contributes nothing here.
            if (StartPoint.Entry.PointElement.IsConstrained) // point constrained apply constraining elements
            {
                Pnt2dToLinElemFromPnt2dAndAngleRule startConstrainRuleBeforeEdit = 
                    StartPoint.Entry.PointElement.GeometricRule == null ?
                null : StartPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule ;
                if (startConstrainRuleBeforeEdit != null)
                {
                    startConstrainRuleBeforeEdit.UserPoint = StartPoint.Entry.PointElement.Coordinates;
                    addedRules.Add(startConstrainRuleBeforeEdit);
                }
            }
            else if (m_startPointConstraint.IsASlidingPointConstraint) // sliding, new
            {
                // A new sliding rule for the start is built from the reference element, the end
                // point element, the constraint's angle, and the start point's current coordinates
                // and element.
                Pnt2dToLinElemFromPnt2dAndAngleRule startConstrainRuleAfterEdit =
                    new Pnt2dToLinElemFromPnt2dAndAngleRule(
                    CivilModel, m_startPointConstraint.ReferenceElement,
                    EndPoint.Entry.PointElement, new AngleEntry(m_startPointConstraint.ConstrainedAngle), 
                    StartPoint.Entry.PointElement.Coordinates, StartPoint.Entry.PointElement,
                    false) ;
                addedRules.Add(startConstrainRuleAfterEdit);
            }
            // Unlike the start branch, an existing angle rule on the end point can be removed,
            // depending on whether the end constraint is sliding.
            if (EndPoint.Entry.PointElement.IsConstrained) // point constrained apply constraining elements
            {
                Pnt2dToLinElemFromPnt2dAndAngleRule endConstrainRuleBeforeEdit = EndPoint.Entry.PointElement.GeometricRule == null ?
                                                                                           null :
                                                                                           EndPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;
                if (endConstrainRuleBeforeEdit != null)
                {
                    // A non-sliding end constraint removes the old rule; a sliding one keeps it.
                    if (m_endPointConstraint.IsASlidingPointConstraint == false)
                    {
                        removedRule.Add(endConstrainRuleBeforeEdit);
                    }
                    else
                    {
                        endConstrainRuleBeforeEdit.UserPoint = EndPoint.Entry.PointElement.Coordinates;
                        addedRules.Add(endConstrainRuleBeforeEdit);
                    }
                }
            }
            else if (m_endPointConstraint.IsASlidingPointConstraint) // sliding, new
            {
                // Mirrors the new start rule with start and end swapped: the start point element
                // is passed as the other point, and the end point's coordinates and element are
                // used.
                Pnt2dToLinElemFromPnt2dAndAngleRule endConstrainhRuleAfterEdit =
                    new Pnt2dToLinElemFromPnt2dAndAngleRule(
                    CivilModel, m_endPointConstraint.ReferenceElement,
                    StartPoint.Entry.PointElement, new AngleEntry(m_endPointConstraint.ConstrainedAngle), 
                    EndPoint.Entry.PointElement.Coordinates, EndPoint.Entry.PointElement,
                    false);
                addedRules.Add(endConstrainhRuleAfterEdit);
            }
            return addedRules;
        }
        //update rule
        enum LineRuleType
        {
            /// <summary>
            /// The three line rule kinds UpdateRuleInternal can apply; GetLineRuleType chooses
            /// among them.
            /// </summary>
            LineByOriginDirectionRule,
            LineByOriginThroughPointRule,
            LineBy2LinElemConstraintRule,
        }
        private LineSegmentRule UpdateRuleInternal()
        {
            // The start position is always defined by point here; only the end can switch to a
            // distance.
            SegmentDefinitionMethod startSegMethod = SegmentDefinitionMethod.Point;
            // This is Distance when direction or signed distance is active; see
            // GetEndPositionMethod.
            SegmentDefinitionMethod endSegMethod = this.GetEndPositionMethod();
            LineRule lineRuleToApply = CurrentRule != null ? CurrentRule.LineRule : null;
            PointEntry startPoint = this.StartPoint.Entry;
            LineRuleType type = this.GetLineRuleType();
            switch (type)
            {
                case LineRuleType.LineBy2LinElemConstraintRule:
                    {
                        // The as cast yields null when the current line rule has a different kind,
                        // so a new rule is built. Otherwise the existing rule is updated in place.
                        if (lineRuleToApply != null)
                            lineRuleToApply = lineRuleToApply as LineBy2LinElemConstraintRule;
                        double startAngle = m_startPointConstraint.ConstrainedAngle;
                        double endAngle = m_endPointConstraint.ConstrainedAngle;
                        if (lineRuleToApply == null)
                        {
                            // The new two-element rule uses zero signed offsets on both elements,
                            // the constraint angles, and the current endpoint coordinates as
                            // hints.
                            lineRuleToApply = new LineBy2LinElemConstraintRule(CivilModel, 
                                m_startPointConstraint.ReferenceElement,
                                this.StartPoint.Entry.PointElement.Coordinates, 
                                m_endPointConstraint.ReferenceElement,
                                this.EndPoint.Entry.PointElement.Coordinates, 
                                new SignedDistanceEntry(0), new AngleEntry(startAngle),
                                new SignedDistanceEntry(0),  new AngleEntry(endAngle),
                                m_constrainedPointFactory);
                        }
                        else
                        {
                            LineBy2LinElemConstraintRule lineByPerp = lineRuleToApply as LineBy2LinElemConstraintRule;
                            lineByPerp.AngleToFirst.Value = startAngle;
                            lineByPerp.AngleToSecond.Value = endAngle;                            
                            // The current endpoint coordinates are passed as nearest points to the
                            // existing rule.
                            lineByPerp.SetNearestPoints(this.StartPoint.Entry.PointElement.Coordinates, 
                                this.EndPoint.Entry.PointElement.Coordinates);
                        }
                    }
                    break;
                case LineRuleType.LineByOriginDirectionRule:
                    {
                            
                        if (lineRuleToApply != null)
                            lineRuleToApply = lineRuleToApply as LineByOriginDirectionRule;
                        if (lineRuleToApply == null)
                        {
                            lineRuleToApply = new LineByOriginDirectionRule(CivilModel, startPoint, this.m_direction.Entry);
                        }
                        break;
                    }
                case LineRuleType.LineByOriginThroughPointRule:
                    {
                        if (lineRuleToApply != null)
                            lineRuleToApply = lineRuleToApply as LineByOriginThroughPointRule;
                        if (lineRuleToApply == null)
                        {
                            lineRuleToApply = new LineByOriginThroughPointRule(CivilModel, startPoint, this.EndPoint.Entry);
                        }
                    }
                    break;
            }
            SegmentDefinition segmentRuleToApply = new SegmentDefinition();
            if (type == LineRuleType.LineBy2LinElemConstraintRule)
            {
                // The segment ends at the tangency or perpendicular point on each reference
                // element, chosen per end from the constraint method; any non-Tangent method maps
                // to PerpendicularPoint.
                segmentRuleToApply = new SegmentDefinition((m_startPointConstraint.Method == ConstructionConstraintMethod.Tangent) ?
                                                    SegmentDefinitionMethod.TangencyPoint : SegmentDefinitionMethod.PerpendicularPoint, m_startPointConstraint.ReferenceElement,
                                                    (m_endPointConstraint.Method == ConstructionConstraintMethod.Tangent) ?
                                  SegmentDefinitionMethod.TangencyPoint : SegmentDefinitionMethod.PerpendicularPoint, m_endPointConstraint.ReferenceElement);
            }
            else 
            {
                if (startSegMethod == SegmentDefinitionMethod.Point)
                {
                    segmentRuleToApply.SetStartPositionByPoint(startPoint);
                }
                // The end is placed by the end point entry or by the signed distance from the
                // origin; other methods add no end position.
                switch (endSegMethod)
                {
                    case SegmentDefinitionMethod.Point:
                        segmentRuleToApply.SetEndPositionByPoint(this.EndPoint.Entry);
                        break;
                    case SegmentDefinitionMethod.Distance:
                        segmentRuleToApply.SetEndPositionByDistance(this.m_signedDistance.Entry);
                        break;
                    default:
                        break;

                }
            }
            // With no rule yet, a new one is created using the factory from Install.
            if (CurrentRule == null)
            {
                CurrentRule = new LineSegmentRule(CivilModel, lineRuleToApply, segmentRuleToApply, m_factory);
            }
            else
            {
                // SetLineRule is called only when a different rule object was chosen; the segment
                // definition is always replaced.
                if (lineRuleToApply != CurrentRule.LineRule)
                    CurrentRule.SetLineRule(lineRuleToApply);
                CurrentRule.SetSegmentDefinition(segmentRuleToApply);
            }
            return CurrentRule;
        }

        private LineRuleType GetLineRuleType()
        {
            LineRuleType type = LineRuleType.LineByOriginDirectionRule;
            // Both constraints must be Tangent or Perpendicular to use the two-element rule. For
            // example, a Tangent start with a Point end falls through to the direction check.
            // There, an active direction selects origin-direction and a passive one selects
            // origin-through-point.
            if ((m_endPointConstraint.Method == ConstructionConstraintMethod.Perpendicular 
                || m_endPointConstraint.Method == ConstructionConstraintMethod.Tangent  ) &&
                (m_startPointConstraint.Method == ConstructionConstraintMethod.Perpendicular
                || m_startPointConstraint.Method == ConstructionConstraintMethod.Tangent 
                ))
            {
                type = LineRuleType.LineBy2LinElemConstraintRule;
            }
            else
            {
                if (m_direction.IsPassive == false)
                {
                    type = LineRuleType.LineByOriginDirectionRule;
                }
                else
                {
                    type = LineRuleType.LineByOriginThroughPointRule;
                }
            }
            return type;
        }
        private SegmentDefinitionMethod GetEndPositionMethod()
        {
            SegmentDefinitionMethod method = SegmentDefinitionMethod.Point;
            // Either an active direction or an active signed distance gives Distance. For example,
            // an active direction with a passive signed distance still yields Distance.
            if (!m_direction.IsPassive || !this.m_signedDistance.IsPassive)
            {
                method = SegmentDefinitionMethod.Distance;
            }
            return method;
        }
        /// <summary>
        /// Only null fields are filled, so entries set earlier survive. All callers shown pass
        /// null, which gives zero-valued distance and direction entries.
        /// </summary>
        private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
        {
            if (m_signedDistance == null)
            {
                m_signedDistance = new EntryHolder<SignedDistanceEntry>(distance == null ? new SignedDistanceEntry(0) :
                    distance);
            }
            if (m_length == null)
            {
                m_length = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            }
            if (m_direction == null)
            {
                m_direction = new EntryHolder<DirectionEntry>(direction == null ? new DirectionEntry(0) :
                    direction);
            }
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
        }

        /// <summary>
        /// Clearing every entry before SetEntries lets InitializeNullEntries reset whatever the new
        /// rule kind does not provide. For example, switching to a through-point rule resets
        /// distance and direction to zero.
        /// </summary>
        private void NullEntries()
        {

            m_signedDistance = null;
            m_length = null;
            m_direction = null;
            m_startPoint = null;
            m_endPoint = null;
        }
        /// <summary>
        /// Refresh all the entries, update if changed in instance status.
        /// </summary>
        public void Refresh()
        {
            // Unlike UpdateEntries, nothing is cleared first and passive flags are not recomputed.
            // Entries the current rule kind does not set keep their previous holders.
            SetEntries();
        }
        //Set all entries' value
        private void SetEntries()
        {
            // CurrentRule is dereferenced here before the null check on the next line, so callers
            // must ensure a rule exists.
            m_subRule = CurrentRule.LineRule;
            LineByOriginThroughPointRule originThroughPointRule = CurrentRule != null ? (CurrentRule.LineRule as LineByOriginThroughPointRule) : null;
            // For an origin-through-point rule, the two point holders are built from the origin
            // and through points. When the end is defined by distance, the end value is replaced
            // with the geometry's end coordinates.
            if (originThroughPointRule != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(originThroughPointRule.OriginPoint, this);
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(originThroughPointRule.ThroughPoint, this);
                if (CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.Distance)
                {
                    m_endPoint.Value = CurrentRule.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
                }
            }
            else
            {
                LineByOriginDirectionRule originDirectionRule = (CurrentRule.LineRule as LineByOriginDirectionRule);
                if (originDirectionRule != null)
                {
                    m_startPoint = PointEntryHolder.CreateFromShallowCopy(originDirectionRule.OriginPoint, this);
                    // For an origin-direction rule reversed ByDistance, the distance sits at the
                    // segment start, so it is read from the start position entry; otherwise it is
                    // read from the end position entry.
                    if (originDirectionRule.ReverseStatus == LineRule.ReverseStatusState.ByDistance)
                        m_signedDistance = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.StartPositionEntry.ShallowCopy());
                    else
                        m_signedDistance = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.EndPositionEntry.ShallowCopy());
                    // Other line rule kinds, such as the two-element constraint rule, leave every
                    // entry as it was.
                    m_direction = new EntryHolder<DirectionEntry>((DirectionEntry)originDirectionRule.Direction.ShallowCopy());
                }
            }
        }
        //Set all passive entries
        private void SetPassiveEntries()
        {
            // Without a valid target line, the method returns before any flag changes.
            Line line = TargetLine;
            if (line == null)
                return;
            // Every entry is marked passive first, and then unlocked by rule kind.
            // Origin-through-point frees both points. Origin-direction frees the start point,
            // signed distance and direction. Length always stays passive, and the two-element rule
            // leaves all entries passive.
            m_length.IsPassive = true;
            m_signedDistance.IsPassive = true;
            m_direction.IsPassive = true;
            StartPoint.IsPassive = true;
            EndPoint.IsPassive = true;
            if (CurrentRule != null && CurrentRule.LineRule as LineByOriginThroughPointRule != null)
            {
                StartPoint.IsPassive = false;
                EndPoint.IsPassive = false;
            }
            if (CurrentRule != null && CurrentRule.LineRule as LineByOriginDirectionRule != null)
            {
                StartPoint.IsPassive = false;
                m_signedDistance.IsPassive = false;
                m_direction.IsPassive = false;
            }
            UpdatePassiveEntries(line);
        }
        //Update passive entries
        private void SetPassiveEntriesWithNewLine(Line line)
        {
            // Sets the same flags as SetPassiveEntries but takes its geometry from the given line,
            // so it does not depend on the target entity's current state.
            if (line == null)
                return;
            m_length.IsPassive = true;
            m_signedDistance.IsPassive = true;
            m_direction.IsPassive = true;
            StartPoint.IsPassive = true;
            EndPoint.IsPassive = true;
            if (CurrentRule != null && CurrentRule.LineRule as LineByOriginThroughPointRule != null)
            {
                StartPoint.IsPassive = false;
                EndPoint.IsPassive = false;
            }
            if (CurrentRule != null && CurrentRule.LineRule as LineByOriginDirectionRule != null)
            {
                StartPoint.IsPassive = false;
                m_signedDistance.IsPassive = false;
                m_direction.IsPassive = false;
            }
            UpdatePassiveEntries(line);
        }

        LinearEntity2d TargetLineEntity
        {
            get
            {
                // Null when no rule is loaded; otherwise the rule's target entity regardless of
                // its state.
                if (CurrentRule == null)
                    return null;
                return CurrentRule.TargetLinearEntity;
            }
        }

        //target line
        Line TargetLine
        {
            get
            {
                // Returns null unless there is a rule, its target entity exists and is Valid, and
                // its geometry is a Line.
                if (CurrentRule == null || CurrentRule.TargetLinearEntity == null ||
                    CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;
                return CurrentRule.TargetLinearEntity.BaseGeometry as Line;
            }
        }
        #endregion

        #region Override Methods
        protected override void UpdateEntries()
        {
            // Entries are rebuilt only when the line rule object has changed since SetEntries ran.
            // The check returns early if SetEntries has never stored a rule.
            if (m_subRule == null || m_subRule == CurrentRule.LineRule)
            {
                return;
            }

            try
            {
                // Entries are cleared first so the new rule kind starts from defaults. The finally
                // block restores non-null entries even if SetEntries throws.
                NullEntries();

                SetEntries();
            }
            finally 
            {
                InitializeNullEntries(null, null);
            }
            SetPassiveEntries();
        }
        /// <summary>
        /// Each passive entry is overwritten from the line. Active entries keep user input, except
        /// that length follows the absolute signed distance when that distance is active; for
        /// example, an active -7.5 gives a length of 7.5.
        /// </summary>
        private void UpdatePassiveEntries(Line line)
        {
            if (line == null)
                return;
            if (m_length != null && m_length.IsPassive)
            {
                if (!m_signedDistance.IsPassive)
                    m_length.Entry.SetParameter(new DistanceParameter(Math.Abs(m_signedDistance.Entry.Value)));
                else
                    m_length.Entry.SetParameter(new DistanceParameter(line == null ? 0: line.Length));
            }
            if (m_signedDistance != null && m_signedDistance.IsPassive)
            {
                // The signed distance is read from the rule, not the line, so it keeps its sign.
                m_signedDistance.Entry.SetParameter(new SignedDistanceParameter(CurrentRule == null ? 0 : CurrentRule.GetSignedDistance()));
            }
            if (m_direction != null && m_direction.IsPassive)
            {
                m_direction.Entry.SetParameter(new DirectionParameter(line == null ? 0 : line.Direction));
            }
            // The StartPoint getter creates its holder on demand, so this null test always passes.
            if (StartPoint != null && StartPoint.IsPassive)
            {
                StartPoint.Entry.Value = line == null ? new DPoint3d(0, 0) : line.StartPoint.Coordinates;
            }
            if (EndPoint != null && EndPoint.IsPassive)
            {
                EndPoint.Entry.Value = line == null ? new DPoint3d(0, 0) : line.EndPoint.Coordinates;
            }
        }
        /// <summary>
        /// GeometricSpace(TwoDspace or TwoDNoneAlignedSpace in xing).
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                // Set by the constructor from the rule's target space, or by Install from the plan
                // space.
                return m_geometricSpace;
            }
        }
        #endregion

        bool IsPerpendicularConstraint(PointEntity2d point)
        {
            Pnt2dToLinElemFromPnt2dAndAngleRule linElemFromPnt2dAndAngleRule = point.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;
            // Compares exactly with PI/2, the value the rule builders in this class use. An angle
            // that differs only slightly counts as not perpendicular.
            if (linElemFromPnt2dAndAngleRule != null &&
                linElemFromPnt2dAndAngleRule.Angle.Value == Math.PI * 0.5)
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// The entry is matched by its point element against the start and then the end holder.
        /// Perpendicular is tested before tangent, so an end meeting both tests reports
        /// Perpendicular. An entry matching neither end gets None.
        /// </summary>
        SnapPositionType IPointEntrySnapMode.GetSnapMode(PointEntry pointEntry)
        {
            if (pointEntry.PointElement == m_startPoint.PointElement)
            {
                // Besides the constraint method, an existing perpendicular angle rule on the
                // rule's start point entity also selects perpendicular snapping.
                if (StartPointConstraintMethod == ConstructionConstraintMethod.Perpendicular ||
                    StartPointConstraintMethod == ConstructionConstraintMethod.PerpPoint ||
                    this.IsPerpendicularConstraint(CurrentRule.StartPointEntity2d)
                    )
                    return SnapPositionType.Perpendicular;
                // A start segment defined at a tangency point also gives tangent snapping, even
                // when the stored constraint method is not tangent.
                if (StartPointConstraintMethod == ConstructionConstraintMethod.Tangent ||
                    StartPointConstraintMethod == ConstructionConstraintMethod.TangentPoint ||
                    CurrentRule.StartSegmentDefinitionMethod.Value == SegmentDefinitionMethod.TangencyPoint)
                    return SnapPositionType.Tangent;
            }
            if (pointEntry.PointElement == m_endPoint.PointElement)
            {
                    // The end point uses the same order and tests as the start, with the end
                    // constraint and the end point entity.
                    if (EndPointConstraintMethod == ConstructionConstraintMethod.Perpendicular ||
                    EndPointConstraintMethod == ConstructionConstraintMethod.PerpPoint ||
                    this.IsPerpendicularConstraint(CurrentRule.EndPointEntity2d)
                    )
                        return SnapPositionType.Perpendicular;
                    if (EndPointConstraintMethod == ConstructionConstraintMethod.Tangent ||
                        EndPointConstraintMethod == ConstructionConstraintMethod.TangentPoint ||
                        CurrentRule.EndSegmentDefinitionMethod.Value == SegmentDefinitionMethod.TangencyPoint)
                        return SnapPositionType.Tangent; 
            }
            return SnapPositionType.None;
        }

        /// <summary>
        /// Rebuilds both constraints from the rule that was loaded. Both start as defaults, so any
        /// end without a recognised rule shows the Point method.
        /// </summary>
        private void InitializeConstructionConstraint()
        {
            m_startPointConstraint = new ConstructionConstraint();
            m_endPointConstraint = new ConstructionConstraint() ;
            if (CurrentRule.LineRule is LineBy2LinElemConstraintRule)
            {
                LineBy2LinElemConstraintRule lineRule = CurrentRule.LineRule as LineBy2LinElemConstraintRule;
                // An angle of 0 maps to Tangent and any other angle maps to Perpendicular. For
                // example, AngleToFirstValue 0 and AngleToSecondValue PI/2 give a Tangent start
                // and a Perpendicular end.
                ConstructionConstraintMethod method0 =  (lineRule.AngleToFirstValue == 0) ?
                                 ConstructionConstraintMethod.Tangent : ConstructionConstraintMethod.Perpendicular;
                ConstructionConstraintMethod method1 = (lineRule.AngleToSecondValue == 0) ?
                                ConstructionConstraintMethod.Tangent : ConstructionConstraintMethod.Perpendicular;
                m_startPointConstraint = new ConstructionConstraint(method0, lineRule.LinearElement1Reference);
                m_endPointConstraint = new ConstructionConstraint(method1, lineRule.LinearElement2Reference);
            }
            else
            {
                // A constrained start with an angle rule maps to Tangent or Perpendicular. With a
                // position rule instead, the direction rule is inspected, which recovers
                // TangentPoint or PerpPoint.
                if (StartPoint.Entry.PointElement.IsConstrained)
                {
                    Pnt2dToLinElemFromPnt2dAndAngleRule startConstrainRuleBeforeEdit =
                       StartPoint.Entry.PointElement.GeometricRule == null ?
                       null : StartPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;
                    if (startConstrainRuleBeforeEdit != null)
                    {
                        ConstructionConstraintMethod method0 = (startConstrainRuleBeforeEdit.Angle.Value == 0) ?
                          ConstructionConstraintMethod.Tangent : ConstructionConstraintMethod.Perpendicular;
                        m_startPointConstraint = new ConstructionConstraint(method0, startConstrainRuleBeforeEdit.ReferenceLinearElement);
                    }
                    else if ((StartPoint.Entry.PointElement.GeometricRule == null ?
                       null : StartPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemPositionRule) != null)
                    {
                        if (CurrentRule.LineRule is LineByOriginDirectionRule)
                        {
                            LineByOriginDirectionRule lineRule = CurrentRule.LineRule as LineByOriginDirectionRule;
                            if (lineRule.Direction.Parameter.IsConstrained)
                            {
                                DirectionParameterFromLinearEntity2dRule rule = lineRule.Direction.Parameter.Rule as DirectionParameterFromLinearEntity2dRule;
                                if (rule != null)
                                {
                                    // A skew angle of 0 maps to TangentPoint and anything else to
                                    // PerpPoint. This inverts what EvaluateStartPointConstraint
                                    // builds for those two methods.
                                    ConstructionConstraintMethod method0 = (rule.SkewAngle.Angle == 0) ?
                                                 ConstructionConstraintMethod.TangentPoint : ConstructionConstraintMethod.PerpPoint;
                                    m_startPointConstraint = new ConstructionConstraint(method0, rule.ReferenceElement, StartPoint.Entry.PointElement);
                                }
                            }
                        }
                    }
                }
                // Only an angle rule on the end point is recognised. The end has no TangentPoint
                // or PerpPoint form, which matches EvaluateEndPointConstraint producing no rule.
                if (EndPoint.Entry.PointElement.IsConstrained)
                {
                    Pnt2dToLinElemFromPnt2dAndAngleRule endConstrainRuleBeforeEdit = EndPoint.Entry.PointElement.GeometricRule == null ?
                                                                               null :
                                                                               EndPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;
                    if (endConstrainRuleBeforeEdit != null)
                    {
                        ConstructionConstraintMethod method0 = (endConstrainRuleBeforeEdit.Angle.Value == 0) ?
                                                                 ConstructionConstraintMethod.Tangent : ConstructionConstraintMethod.Perpendicular;
                        m_endPointConstraint = new ConstructionConstraint(method0, endConstrainRuleBeforeEdit.ReferenceLinearElement);
                    }
                }
            }
        }
    }
}
