/*
 * Keeps a set of editable entries (points, radius, arc length, sweep, directions, side, hand and
 * placement method) in step with a CircularArcRule, and rebuilds that rule from them. Loading an
 * existing rule runs SetEntries to copy the circle rule's inputs into holders,
 * InitializeNullEntries to fill any gaps, SetPassiveEntries to mark which holders only mirror the
 * arc, and then GetPlacementMethod. UpdateRule works the other way: GetCircleRuleType picks a
 * circle rule from Method, the point constraints and the non-passive holders, and an ArcDefinition
 * is built from the start and end direction methods. The Set* methods handle an edit of a passive
 * entry by swapping in a circle rule that takes that entry as input, then refresh the passive
 * flags and Method. m_geometricSpace must be set, by the rule constructor or by Install, before
 * any of these build rules.
 */
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The IPointEntrySnapMode part lets point entry ask, for each point, whether it should snap
    /// tangentially; GetSnapMode at the end of the class answers.
    /// </summary>
    public class CircularArcRuleController : GeometricRuleController<CircularArcRule>, IPointEntrySnapMode
    {
        /// <summary>
        /// Nested holder for one static logger, created when the type is first initialised and read
        /// through Log.
        /// </summary>
        internal class Logger
        {
            public static Bentley.Logging.ILogger Log
            {
                get
                {
                    return s_logger;
                }
            }

            /// <summary>
            /// Created once per process under a fixed category string, so every controller instance
            /// shares the same logger.
            /// </summary>
            private static Bentley.Logging.ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Geometry.Model.CircularArcRuleController");
        }
        /// <summary>
        /// One tag for each circle rule subtype that UpdateRule can build. GetCircleRuleType picks
        /// one. UnknownType makes UpdateRule return before it builds an arc definition, so
        /// CurrentRule is left unchanged.
        /// </summary>
        private enum CircleRuleType
        {
            UnknownType,
            CircleBy2ThroughPointsRadiusRule,
            CircleBy2ThroughPointsSweepRule,
            CircleBy2ThroughPointsLengthRule,
            CircleBy2ThroughPointsSweepLengthRule,
            CircleBy3ThroughPointsRule,
            CircleByCenterRadiusRule,
            CircleByCenterSweepLengthRule,
            CircleByCenterThroughPointRule,
            CircleBy2ThroughPointsEndTangentDirectionRule,
            CircleBy2ThroughPointsStartTangentDirectionRule,
            CircleByThroughPointRadiusDirectionRule,
            CircleByThroughPointSweepLengthDirectionRule,
            CircleByThroughPoint2ElementsRule,
            CircleByRadius2ElementsRule,
            CircleBy2ThroughPointsElementRule,
            CircleByThroughPointRadiusElementRule
        }

        /// <summary>
        /// The order in which arc inputs are entered. It steers GetCircleRuleType,
        /// IsSolutionCalculable and both direction-method helpers. A new controller starts at
        /// CenterPointStartPoint; a loaded rule gets its value from GetPlacementMethod.
        /// </summary>
        public enum PlacementMethod
        {
            StartPointCenterPoint,
            CenterPointStartPoint,
            StartPointMidPointEndPoint,
            StartPointEndPointMidPoint,
            StartTangentEndPoint,
            StartPointEndTangent
        }

        /// <summary>
        /// Point holders may stay null. The properties below and InitializeNullEntries create them
        /// on demand, and several methods read null as "this point has not been entered":
        /// IsSolutionCalculable, the end and thru point tests in GetCircleRuleType, and the
        /// end-point fallbacks in UpdateRule.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;
        private PointEntryHolder m_thruPoint;
        private PointEntryHolder m_centerPoint;
        /// <summary>
        /// These holders are non-null once either constructor finishes, because
        /// InitializeNullEntries fills any missing one with a zero-valued entry. IsPassive false
        /// means the entry is an input of the current rule. IsPassive true means it only shows a
        /// value read back from the arc by UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<RadiusEntry> m_radius;
        private EntryHolder<DistanceEntry> m_arcLength;
        private EntryHolder<DirectionEntry> m_startTangentDirection;
        private EntryHolder<DirectionEntry> m_startDirection;
        private EntryHolder<DirectionEntry> m_endTangentDirection;
        private EntryHolder<DirectionEntry> m_centerTangentDirection;
        private EntryHolder<AngleEntry> m_sweepAngle;
        /// <summary>
        /// Both start as Point. They are reset from CurrentRule's start and end arc definition
        /// methods after the rule constructor and after most Set* methods replace the rule.
        /// </summary>
        private OptionEntry<ArcDefinitionMethod> m_startArcDefinition = new OptionEntry<ArcDefinitionMethod>(ArcDefinitionMethod.Point);
        private OptionEntry<ArcDefinitionMethod> m_endArcDefinition = new OptionEntry<ArcDefinitionMethod>(ArcDefinitionMethod.Point);
        /// <summary>
        /// Side of the chord the centre lies on, the arc's hand and the placement method. Each is
        /// wrapped in a holder so it can carry a passive flag like the other entries.
        /// </summary>
        private OptionEntryHolder<OptionEntry<CircleRule.CircleSide>> m_arcSide;
        private OptionEntryHolder<OptionEntry<Hand>> m_arcType;
        private OptionEntryHolder<OptionEntry<PlacementMethod>> m_placementMethod;
        /// <summary>
        /// Null means a plain point with no reference element. The StartPointConstraint and
        /// EndPointConstraint getters and the *ConstraintMethod getters substitute defaults, so
        /// their readers need no null checks.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint;
        private ConstructionConstraint m_endPointConstraint;
        /// <summary>
        /// Set by the rule constructor or by Install. UpdateRule and every Set* method that builds
        /// a rule take their point factories from it, and the GeometricSpace override returns it.
        /// </summary>
        private TwoDSpace m_geometricSpace;
        /// <summary>
        /// Only Install assigns these two. m_factory goes into a new CircularArcRule in UpdateRule,
        /// and m_constrainedPointFactory goes into the element-based circle rules built there.
        /// </summary>
        private ILinearEntity2dFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        /// <summary>
        /// The circle rule seen by the last SetEntries call. UpdateEntries compares it with
        /// CurrentRule.CircleRule to decide whether the entries must be reloaded.
        /// </summary>
        private object m_subRule;


        /// <summary>
        /// Used when no rule exists yet. InitializeNullEntries gives the non-point holders and the
        /// placement method their defaults; point holders are seeded only when a target arc entity
        /// can be found.
        /// </summary>
        public CircularArcRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// Loads an existing rule. The target 2D space comes from the rule, and the entries come
        /// from its circle rule and arc definition.
        /// </summary>
        public CircularArcRuleController(IObjectTracker objectSpace, CircularArcRule rule)
            : base(objectSpace, rule)
        {
            // The finally block runs InitializeNullEntries even if SetEntries throws, so any
            // holder SetEntries did not reach still gets a default. The exception then continues
            // out of the constructor.
            try
            {
                m_geometricSpace = rule.TargetTwoDSpace;
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // SetPassiveEntries must follow InitializeNullEntries because it sets IsPassive on the
            // non-point holders without null checks. Method is derived from the loaded circle
            // rule's type rather than stored, and the arc definition methods are copied last.
            SetPassiveEntries();
            Method = GetPlacementMethod();
            m_startArcDefinition = rule.StartArcDefinitionMethod;
            m_endArcDefinition = rule.EndArcDefinitionMethod;
        }

        /// <summary>
        /// Prepares a controller that was made without a rule. The plan space and both factories
        /// are stored before InstallInternal runs, so a later UpdateRule can build points and the
        /// arc.
        /// </summary>
        public void Install(IObjectTracker objectSpace, Bentley.RalmeNo.Model.CivilModel civilModel, TwoDSpace planSpace, ILinearEntity2dFactory factory)
        {
            m_geometricSpace = planSpace;
            m_factory = factory;
            m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
            InstallInternal(objectSpace, civilModel);
        }
        /// <summary>
        /// Reads and writes the option entry directly. Changing it rebuilds nothing until
        /// UpdateRule runs.
        /// </summary>
        public CircularArcRuleController.PlacementMethod Method
        {
            get { return m_placementMethod.Entry.Value; }
            set { m_placementMethod.Entry.Value = value; }
        }

        public OptionEntryHolder<OptionEntry<CircularArcRuleController.PlacementMethod>> PlacementMethodOption
        {
            get { return m_placementMethod; }
        }

        /// <summary>
        /// Reading this property creates the holder, bound to this controller, if it is still null.
        /// From then on, tests such as m_startPoint != null in IsSolutionCalculable treat the point
        /// as entered, so a read alone can change which circle rule GetCircleRuleType picks.
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        /// <summary>
        /// Creates the end point holder on first read, like StartPoint. UpdateRule and the element
        /// cases test m_endPoint for null and fall back to the thru point.
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        /// <summary>
        /// Same lazy creation. A null thru point with passive radius makes the tangent cases of
        /// StartPointEndPointMidPoint resolve to UnknownType.
        /// </summary>
        public PointEntryHolder ThruPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
            }
        }

        /// <summary>
        /// Same lazy creation. Centre-based rules use this holder, and so do the perpendicular
        /// projections in UpdateConstraintsInternal.
        /// </summary>
        public PointEntryHolder CenterPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_centerPoint, this);
                return m_centerPoint;
            }
        }

        /// <summary>
        /// Unlike the point properties, these return the field as it is; after construction it is
        /// never null.
        /// </summary>
        public EntryHolder<RadiusEntry> Radius
        {
            get { return m_radius; }
        }

        public EntryHolder<DistanceEntry> ArcLength
        {
            get { return m_arcLength; }
        }

        public EntryHolder<DirectionEntry> StartDirection
        {
            get { return m_startDirection; }
        }

        public EntryHolder<DirectionEntry> StartTangentDirection
        {
            get { return m_startTangentDirection; }
        }

        public EntryHolder<DirectionEntry> EndTangentDirection
        {
            get { return m_endTangentDirection; }
        }

        public EntryHolder<DirectionEntry> CenterTangentDirection
        {
            get { return m_centerTangentDirection; }
        }

        public EntryHolder<AngleEntry> SweepAngle
        {
            get { return m_sweepAngle; }
        }
        
        /// <summary>
        /// Left by default. It is passed to the sided circle rules in UpdateRule and, while
        /// passive, recomputed by DetermineCenterSide.
        /// </summary>
        public OptionEntryHolder<OptionEntry<CircleRule.CircleSide>> ArcSide
        {
            get { return m_arcSide; }
        }

        /// <summary>
        /// Right by default. While passive, UpdatePassiveEntries sets it from the sign of the arc's
        /// sweep.
        /// </summary>
        public OptionEntryHolder<OptionEntry<Hand>> ArcType
        {
            get { return m_arcType; }
        }

        /// <summary>
        /// Stores the reference as given; passing null returns the start to a plain point. It is
        /// read by UpdateConstraintsInternal, GetCircleRuleType, the element-based cases in
        /// UpdateRule, and GetSnapMode.
        /// </summary>
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// When no constraint is stored, each read returns a new default ConstructionConstraint.
        /// Callers can then read ReferenceElement or IsASlidingPointConstraint without a null
        /// check, but changes made to that object are not kept.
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
        /// Returns Point when no constraint is stored, so GetCircleRuleType treats the start as
        /// unconstrained.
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

        /// <summary>
        /// Counterpart of SetStartPointConstraint for the end point; null clears it.
        /// </summary>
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
        /// <summary>
        /// Same default-object behaviour as StartPointConstraint: when unset, each read returns a
        /// fresh object that is not stored.
        /// </summary>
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
        /// Returns the direction and sliding-point rules created or updated from the stored
        /// constraints. removedRule is appended to in place, in one branch, with rules the caller
        /// should drop, so pass a list.
        /// </summary>
        public List<Bentley.RalmeNo.Model.EnhancedRule> UpdateConstraints(List<Bentley.RalmeNo.Model.EnhancedRule> removedRule)
        {
            return UpdateConstraintsInternal(removedRule);
        }

        /// <summary>
        /// Both direction methods are worked out first, because UpdateRule(start, end) needs them
        /// to build the ArcDefinition.
        /// </summary>
        public override void UpdateRule()
        {
            UpdateRule(GetStartDirectionMethod(), GetEndDirectionMethod());
        }

        /// <summary>
        /// Null without a rule. Unlike TargetArc, the entity returned here may exist but be in an
        /// invalid state.
        /// </summary>
        private LinearEntity2d TargetArcEntity
        {
            get
            {
                if (CurrentRule == null)
                    return null;

                return CurrentRule.TargetLinearEntity;
            }
        }

        /// <summary>
        /// Returns the arc geometry only when the rule and its entity exist, the state is Valid,
        /// and the base geometry is a CircularArc. Otherwise it returns null, and SetPassiveEntries
        /// and UpdatePassiveEntries then do nothing.
        /// </summary>
        private CircularArc TargetArc
        {
            get
            {
                if (CurrentRule == null)
                    return null;

                if (CurrentRule.TargetLinearEntity == null)
                    return null;

                if (CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;

                return CurrentRule.TargetLinearEntity.BaseGeometry as CircularArc;
            }
        }

        /// <summary>
        /// Turns the stored constraints into rules that tie the arc's direction entries, or the
        /// start point, to the reference element. When a rule is already on the entry's parameter,
        /// it is reused and only its skew angle is updated; otherwise a new rule is made around
        /// that parameter. Every rule touched is returned, and the matching direction holder is
        /// made non-passive so GetCircleRuleType picks a circle rule that uses it.
        /// </summary>
        private List<Bentley.RalmeNo.Model.EnhancedRule> UpdateConstraintsInternal(List<Bentley.RalmeNo.Model.EnhancedRule> removedRules)
        {
            List<Bentley.RalmeNo.Model.EnhancedRule> rules = new List<Bentley.RalmeNo.Model.EnhancedRule>();
            if (m_startPointConstraint != null)
            {
                // PerpPoint and TangentPoint fix a direction at the start. For point-to-point
                // methods this is the start tangent; for centre-based methods it is the centre
                // direction.
                if (m_startPointConstraint.Method == ConstructionConstraintMethod.PerpPoint || m_startPointConstraint.Method == ConstructionConstraintMethod.TangentPoint)
                {
                    if (IsStartPointEndPointBasedMethod(this.Method) || this.Method == PlacementMethod.StartPointMidPointEndPoint)
                    {
                        double sign = 1;
                        // The rule already on the start tangent's parameter is reused, so repeated
                        // calls update one rule. Its skew becomes the constrained angle.
                        if (m_startTangentDirection.Entry.Parameter.Rule != null)
                        {
                            DirectionParameterFromLinearEntity2dRule dirParRule = m_startTangentDirection.Entry.Parameter.Rule as DirectionParameterFromLinearEntity2dRule;
                            dirParRule.SkewAngle.Angle = sign * m_startPointConstraint.ConstrainedAngle;
                            rules.Add(dirParRule);
                        }
                        else
                        {
                            // The new rule measures the direction from the constraint's reference
                            // element at its reference point, turned by the constrained angle, and
                            // writes it into the start tangent entry's parameter.
                            Bentley.RalmeNo.GeometryModel.AngleParameter angPar = new Bentley.RalmeNo.GeometryModel.AngleParameter(sign * m_startPointConstraint.ConstrainedAngle);
                            DirectionEntry dirEnt = m_startTangentDirection.Entry;
                            DirectionParameterFromLinearEntity2dRule dirParRule = new DirectionParameterFromLinearEntity2dRule(m_startPointConstraint.ReferenceElement, m_startPointConstraint.ReferencePoint, angPar, dirEnt.Parameter);
                            rules.Add(dirParRule);
                        }
                        // With the start tangent active, GetCircleRuleType for
                        // StartPointEndPointMidPoint can reach
                        // CircleBy2ThroughPointsStartTangentDirectionRule, as long as sweep,
                        // length and radius are passive.
                        m_startTangentDirection.IsPassive = false;
                    }
                    else
                    {
                        // For centre-based methods, the side of the element on which the centre
                        // lies decides the turn. The centre is projected onto the element's
                        // perpendicular, and the signed offset (or the extension offset when the
                        // foot falls past the element) gives that side.
                        LinearPoint intersectionPoint = m_startPointConstraint.ReferenceElement.BaseGeometry.ProjectPointOnPerpendicular(m_centerPoint.Entry.PointElement.Coordinates);
                        double offset = intersectionPoint.IsOnExtension ? intersectionPoint.OffsetOnExtension : intersectionPoint.Offset;
                        // sideFactor is the opposite sign of offset, with zero counted as
                        // positive: offset 3.5 gives -1, offset -2 gives 1, and offset 0 gives 1.
                        // With ConstrainedAngle 0.3 and offset 3.5, the skew becomes 0.3 - Math.PI
                        // / 2, about -1.2708.
                        double sideFactor = offset != 0.0 ? -offset / System.Math.Abs(offset) : 1.0;

                        if (m_centerTangentDirection.Entry.Parameter.Rule != null)
                        {
                            DirectionParameterFromLinearEntity2dRule dirParRule = m_centerTangentDirection.Entry.Parameter.Rule as DirectionParameterFromLinearEntity2dRule;
                            dirParRule.SkewAngle.Angle = m_startPointConstraint.ConstrainedAngle + sideFactor * Math.PI / 2.0;
                            rules.Add(dirParRule);
                        }
                        else
                        {
                            Bentley.RalmeNo.GeometryModel.AngleParameter angPar = new Bentley.RalmeNo.GeometryModel.AngleParameter(m_startPointConstraint.ConstrainedAngle + sideFactor * Math.PI / 2.0);
                            DirectionEntry dirEnt = m_centerTangentDirection.Entry;
                            DirectionParameterFromLinearEntity2dRule dirParRule = new DirectionParameterFromLinearEntity2dRule(m_startPointConstraint.ReferenceElement, m_startPointConstraint.ReferencePoint, angPar, dirEnt.Parameter);
                            rules.Add(dirParRule);
                        }
                        // An active centre direction steers StartPointCenterPoint to
                        // CircleByThroughPointRadiusDirectionRule in GetCircleRuleType.
                        m_centerTangentDirection.IsPassive = false;
                    }
                }
                else
                { 
                    // Perpendicular and Tangent constraints are turned into rules here only for
                    // the centre-based methods; for other methods this branch produces nothing.
                    if(m_startPointConstraint.Method == ConstructionConstraintMethod.Perpendicular || m_startPointConstraint.Method == ConstructionConstraintMethod.Tangent)
                    {
                        if (IsCenterPointBasedMethod(this.Method))
                        {
                            // Same side test as the PerpPoint branch: project the centre, then
                            // take the opposite sign of the offset.
                            LinearPoint intersectionPoint = m_startPointConstraint.ReferenceElement.BaseGeometry.ProjectPointOnPerpendicular(m_centerPoint.Entry.PointElement.Coordinates);
                            double offset = intersectionPoint.IsOnExtension ? intersectionPoint.OffsetOnExtension : intersectionPoint.Offset;
                            double sideFactor = offset != 0.0 ? -offset / System.Math.Abs(offset) : 1.0;

                            // An existing sliding rule on the start point is reused as it is. Only
                            // when none is found is a new one made and returned.
                            Pnt2dToLinElemFromPnt2dAndAngleRule pnt2dLinelemRule = m_startPoint.Entry.PointElement.GeometricRule == null ? null : m_startPoint.Entry.PointElement.GeometricRule as Pnt2dToLinElemFromPnt2dAndAngleRule;
                            if (pnt2dLinelemRule == null)
                            {
                                // The new sliding rule is anchored at the centre point when radius
                                // is passive, otherwise at the start point itself. It uses
                                // ConstrainedAngle plus Math.PI / 2, seeds from the start point's
                                // current coordinates, and drives the start point element.
                                pnt2dLinelemRule = new Pnt2dToLinElemFromPnt2dAndAngleRule(this.CivilModel, m_startPointConstraint.ReferenceElement,
                                    m_radius.IsPassive ? m_centerPoint.Entry.PointElement : m_startPoint.Entry.PointElement,
                                    new AngleEntry(m_startPointConstraint.ConstrainedAngle + Math.PI / 2), m_startPoint.Entry.PointElement.Coordinates, m_startPoint.Entry.PointElement, false);
                                rules.Add(pnt2dLinelemRule);
                            }

                            DirectionEntry dirEnt = m_centerTangentDirection.Entry;
                            DirectionParameterFromLinearEntity2dRule dirParRule = dirEnt.Parameter.Rule == null ? null : dirEnt.Parameter.Rule as DirectionParameterFromLinearEntity2dRule;
                            // With an active radius, the centre direction is tied to the element
                            // through the start point, using the same sideFactor turn as the
                            // PerpPoint case.
                            if (!m_radius.IsPassive)
                            {
                                if (dirParRule == null)
                                {
                                    Bentley.RalmeNo.GeometryModel.AngleParameter angPar = new Bentley.RalmeNo.GeometryModel.AngleParameter(m_startPointConstraint.ConstrainedAngle + sideFactor * Math.PI / 2.0);
                                    dirParRule = new DirectionParameterFromLinearEntity2dRule(m_startPointConstraint.ReferenceElement, m_startPoint.Entry.PointElement, angPar, dirEnt.Parameter);
                                }
                                else
                                {
                                    dirParRule.SkewAngle.Angle = m_startPointConstraint.ConstrainedAngle + sideFactor * Math.PI / 2.0;
                                }
                                rules.Add(dirParRule);
                            }
                            else
                            {
                                // With a passive radius, any existing centre direction rule is
                                // both returned and appended to removedRules, so the caller can
                                // take it off.
                                if (dirParRule != null)
                                {
                                    rules.Add(dirParRule);
                                    removedRules.Add(dirParRule);
                                }
                            }

                        }
                    }
                }
            }
            // The end constraint is handled only for PerpPoint and TangentPoint, and it drives the
            // end tangent direction whatever the placement method.
            if (m_endPointConstraint != null)
            {
                if (m_endPointConstraint.Method == ConstructionConstraintMethod.PerpPoint || m_endPointConstraint.Method == ConstructionConstraintMethod.TangentPoint)
                {
                    {
                        double sign = 1;
                        if (m_endTangentDirection.Entry.Parameter.Rule != null)
                        {
                            DirectionParameterFromLinearEntity2dRule dirParRule = m_endTangentDirection.Entry.Parameter.Rule as DirectionParameterFromLinearEntity2dRule;
                            dirParRule.SkewAngle.Angle = sign * m_endPointConstraint.ConstrainedAngle;
                            rules.Add(dirParRule);
                        }
                        else
                        {
                            Bentley.RalmeNo.GeometryModel.AngleParameter angPar = new Bentley.RalmeNo.GeometryModel.AngleParameter(sign * m_endPointConstraint.ConstrainedAngle);
                            DirectionEntry dirEnt = m_endTangentDirection.Entry;
                            DirectionParameterFromLinearEntity2dRule dirParRule = new DirectionParameterFromLinearEntity2dRule(m_endPointConstraint.ReferenceElement, m_endPointConstraint.ReferencePoint, angPar, dirEnt.Parameter);
                            rules.Add(dirParRule);
                        }
                        // As with the start tangent, GetCircleRuleType can now reach
                        // CircleBy2ThroughPointsEndTangentDirectionRule.
                        m_endTangentDirection.IsPassive = false;
                    }
                }
            }
            return rules;
        }

        /// <summary>
        /// True for every placement method except the two centre-based ones.
        /// </summary>
        private bool IsStartPointEndPointBasedMethod(PlacementMethod placeMethod)
        {
            return placeMethod == PlacementMethod.StartPointEndPointMidPoint || placeMethod == PlacementMethod.StartPointEndTangent ||
                placeMethod == PlacementMethod.StartTangentEndPoint || placeMethod == PlacementMethod.StartPointMidPointEndPoint;
        }


        /// <summary>
        /// True only for StartPointCenterPoint and CenterPointStartPoint.
        /// </summary>
        private bool IsCenterPointBasedMethod(PlacementMethod placeMethod)
        {
            return placeMethod == PlacementMethod.CenterPointStartPoint || placeMethod == PlacementMethod.StartPointCenterPoint;
        }

        /// <summary>
        /// True only when the point's geometric rule is a Pnt2dToLinElemFromPnt2dAndAngleRule, the
        /// sliding rule type built in UpdateConstraintsInternal; a point with no rule gives false.
        /// </summary>
        private static bool IsPointHasSlidingConstraint(PointEntity2d point)
        {
            if (point.GeometricRule == null)
                return false;

            if (point.GeometricRule is Pnt2dToLinElemFromPnt2dAndAngleRule)
                return true;

            return false;
        }

        /// <summary>
        /// Rebuilds CurrentRule from the entries in three steps. First it chooses the circle rule
        /// type. Then it keeps the current circle rule if it already has that type, or builds a new
        /// one from the holders. Finally it builds a fresh ArcDefinition and applies both. Requires
        /// m_geometricSpace; with UnknownType nothing changes.
        /// </summary>
        private void UpdateRule(ArcDefinitionMethod startDirection, ArcDefinitionMethod endDirection)
        {
            CircleRule circleRule = CurrentRule != null ? CurrentRule.CircleRule : null;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            IConstrainedPointEntity2dFactory constrainedPointFactory = m_geometricSpace.GetConstrainedPointEntity2dFactory();
            // In each case, the as cast turns circleRule into null when the current rule has
            // another type, and that null triggers building a new rule. A rule of the right type
            // is kept with the entries it already holds.
            switch (GetCircleRuleType())
            {
                case CircleRuleType.UnknownType:
                    return;

                case CircleRuleType.CircleBy2ThroughPointsRadiusRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy2ThroughPointsRadiusRule;

                    if (circleRule == null)
                    {
                        // The radius entry is given a fresh RadiusParameter holding its current
                        // value before a new rule takes it. The second point is m_thruPoint for
                        // StartPointMidPointEndPoint and m_endPoint otherwise.
                        m_radius.Entry.SetParameter(new RadiusParameter(m_radius.Entry.Value));
                        circleRule = new CircleBy2ThroughPointsRadiusRule(CivilModel, m_startPoint.Entry,
                                                                        Method == PlacementMethod.StartPointMidPointEndPoint ? m_thruPoint.Entry : m_endPoint.Entry,
                                                                        m_radius.Entry, m_arcSide.Entry, pointFactory);
                    }
                    break;
                case CircleRuleType.CircleBy2ThroughPointsSweepRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy2ThroughPointsSweepRule;

                    if (circleRule == null)
                    {
                        // Same pattern for sweep: a fresh AngleParameter from the current value,
                        // and the same choice of second point.
                        m_sweepAngle.Entry.SetParameter(new AngleParameter(m_sweepAngle.Entry.Value));
                        circleRule = new CircleBy2ThroughPointsSweepRule(CivilModel, m_startPoint.Entry,
                                                                        Method == PlacementMethod.StartPointMidPointEndPoint ? m_thruPoint.Entry : m_endPoint.Entry,
                                                                        m_sweepAngle.Entry, m_arcSide.Entry, pointFactory);
                    }
                    break;
                case CircleRuleType.CircleBy2ThroughPointsLengthRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy2ThroughPointsLengthRule;

                    if (circleRule == null)
                    {
                        // Same pattern for length, with a fresh DistanceParameter.
                        m_arcLength.Entry.SetParameter(new DistanceParameter(m_arcLength.Entry.Value));
                        circleRule = new CircleBy2ThroughPointsLengthRule(CivilModel, m_startPoint.Entry,
                                                                        Method == PlacementMethod.StartPointMidPointEndPoint ? m_thruPoint.Entry : m_endPoint.Entry,
                                                                        m_arcLength.Entry, m_arcSide.Entry, pointFactory);
                    }
                    break;
                // This tag is built as a CircleByStartPointSweepLengthThroughPointRule. Both the
                // sweep and length entries get fresh parameters before use.
                case CircleRuleType.CircleBy2ThroughPointsSweepLengthRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByStartPointSweepLengthThroughPointRule;

                    if (circleRule == null)
                    {
                        m_sweepAngle.Entry.SetParameter(new AngleParameter(m_sweepAngle.Entry.Value));
                        m_arcLength.Entry.SetParameter(new DistanceParameter(m_arcLength.Entry.Value));
                        circleRule = new CircleByStartPointSweepLengthThroughPointRule(CivilModel, m_startPoint.Entry,
                                                                        Method == PlacementMethod.StartPointMidPointEndPoint ? m_thruPoint.Entry : m_endPoint.Entry,
                                                                        m_sweepAngle.Entry, m_arcLength.Entry, m_arcSide.Entry, pointFactory);
                    }
                    break;
                // Only the centre and radius holders feed this rule, so where the arc starts and
                // ends comes from the arc definition alone.
                case CircleRuleType.CircleByCenterRadiusRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByCenterRadiusRule;

                    if (circleRule == null)
                    {
                        m_radius.Entry.SetParameter(new RadiusParameter(m_radius.Entry.Value));
                        circleRule = new CircleByCenterRadiusRule(CivilModel, m_centerPoint.Entry, m_radius.Entry, pointFactory);
                    }
                    break;
                case CircleRuleType.CircleByCenterSweepLengthRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByCenterSweepLengthRule;

                    if (circleRule == null)
                    {
                        circleRule = new CircleByCenterSweepLengthRule(CivilModel, m_centerPoint.Entry, m_sweepAngle.Entry, m_arcLength.Entry, pointFactory);
                    }
                    break;
                // The start point entry serves as the rule's through point.
                case CircleRuleType.CircleByCenterThroughPointRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByCenterThroughPointRule;

                    if (circleRule == null)
                    {
                        circleRule = new CircleByCenterThroughPointRule(CivilModel, m_centerPoint.Entry, m_startPoint.Entry, pointFactory);
                    }
                    break;
                // The three points are passed in start, end, thru order.
                case CircleRuleType.CircleBy3ThroughPointsRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy3ThroughPointsRule;

                    if (circleRule == null)
                    {
                        circleRule = new CircleBy3ThroughPointsRule(CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_thruPoint.Entry, pointFactory);
                    }
                    break;
                // Start and end point entries plus the start tangent entry; the end tangent
                // variant below mirrors this.
                case CircleRuleType.CircleBy2ThroughPointsStartTangentDirectionRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy2ThroughPointsStartTangentDirectionRule;

                    if (circleRule == null)
                    {
                        circleRule = new CircleBy2ThroughPointsStartTangentDirectionRule(CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_startTangentDirection.Entry, pointFactory);
                    }
                    break;
                case CircleRuleType.CircleBy2ThroughPointsEndTangentDirectionRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy2ThroughPointsEndTangentDirectionRule;

                    if (circleRule == null)
                    {
                        circleRule = new CircleBy2ThroughPointsEndTangentDirectionRule(CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_endTangentDirection.Entry, pointFactory);
                    }
                    break;
                // The start point serves as the through point, and both radius and centre
                // direction get fresh parameters.
                case CircleRuleType.CircleByThroughPointRadiusDirectionRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByThroughPointRadiusDirectionRule;

                    if (circleRule == null)
                    {
                        m_radius.Entry.SetParameter(new RadiusParameter(m_radius.Entry.Value));
                        m_centerTangentDirection.Entry.SetParameter(new DirectionParameter(m_centerTangentDirection.Entry.Value));
                        circleRule = new CircleByThroughPointRadiusDirectionRule(CivilModel, m_startPoint.Entry, m_radius.Entry, m_centerTangentDirection.Entry, pointFactory);
                    }
                    break;
                case CircleRuleType.CircleByThroughPointSweepLengthDirectionRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByThroughPointSweepLengthDirectionRule;

                    if (circleRule == null)
                    {
                        m_sweepAngle.Entry.SetParameter(new AngleParameter(m_sweepAngle.Entry.Value));
                        m_arcLength.Entry.SetParameter(new DistanceParameter(m_arcLength.Entry.Value));
                        m_centerTangentDirection.Entry.SetParameter(new DirectionParameter(m_centerTangentDirection.Entry.Value));
                        circleRule = new CircleByThroughPointSweepLengthDirectionRule(CivilModel, m_startPoint.Entry, m_sweepAngle.Entry, m_arcLength.Entry, m_centerTangentDirection.Entry, pointFactory);
                    }
                    break;
                // Reached only when both constraint methods are Tangent, so both ReferenceElement
                // values come from stored constraints. The thru point's value is passed, not its
                // entry.
                case CircleRuleType.CircleByRadius2ElementsRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByRadius2ElementsRule;

                    if (circleRule == null)
                    {
                        m_radius.Entry.SetParameter(new RadiusParameter(m_radius.Entry.Value));
                        circleRule = new CircleByRadius2ElementsRule(CivilModel, m_startPointConstraint.ReferenceElement, m_endPointConstraint.ReferenceElement, m_arcSide.Entry, m_radius.Entry,
                                                                        m_thruPoint.Entry.Value, pointFactory, constrainedPointFactory);
                    }
                    break;
                // Same two elements, but this rule takes the thru point entry itself.
                case CircleRuleType.CircleByThroughPoint2ElementsRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByThroughPoint2ElementsRule;

                    if (circleRule == null)
                    {
                        circleRule = new CircleByThroughPoint2ElementsRule(CivilModel, m_startPointConstraint.ReferenceElement, m_endPointConstraint.ReferenceElement,
                                                                        m_arcSide.Entry, m_thruPoint.Entry,
                                                                        pointFactory, constrainedPointFactory);
                    }
                    break;
                case CircleRuleType.CircleByThroughPointRadiusElementRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleByThroughPointRadiusElementRule;

                    if (circleRule == null)
                    {
                        // Reached when exactly one constraint is Tangent. The element comes from
                        // the start constraint when it has one, otherwise from the end constraint.
                        LinearEntity2d referenceElement = StartPointConstraint.ReferenceElement == null ? EndPointConstraint.ReferenceElement : StartPointConstraint.ReferenceElement;
                        PointEntry standAlonePointEntry = null;
                        // With no end point holder, the free point is the thru point. Otherwise it
                        // is the end point when the start is tangent and the start point when it
                        // is not. For example, start Tangent with the end entered passes
                        // m_endPoint.Entry.
                        if (m_endPoint == null)
                        {
                            standAlonePointEntry = m_thruPoint.Entry;
                        }
                        else
                        {
                            standAlonePointEntry = StartPointConstraint.Method == ConstructionConstraintMethod.Tangent ? m_endPoint.Entry : m_startPoint.Entry;
                        }

                        m_radius.Entry.SetParameter(new RadiusParameter(m_radius.Entry.Value));
                        // The boolean tells the rule whether the element belongs to the start; it
                        // is true when the start constraint has a reference element.
                        circleRule = new CircleByThroughPointRadiusElementRule(CivilModel, referenceElement, standAlonePointEntry, m_radius.Entry, m_arcSide.Entry, StartPointConstraint.ReferenceElement != null, pointFactory, m_constrainedPointFactory);
                    }
                    break;
                case CircleRuleType.CircleBy2ThroughPointsElementRule:
                    if (circleRule != null)
                        circleRule = circleRule as CircleBy2ThroughPointsElementRule;

                    if (circleRule == null)
                    {
                        // Same element choice. Here the free point follows only the start
                        // constraint method, and m_thruPoint supplies the other through point.
                        LinearEntity2d referenceElement = StartPointConstraint.ReferenceElement == null ? EndPointConstraint.ReferenceElement : StartPointConstraint.ReferenceElement;
                        PointEntry stnadAlonePointEntry;
                        if (StartPointConstraint.Method == ConstructionConstraintMethod.Tangent)
                        {
                            stnadAlonePointEntry = m_endPoint.Entry;
                        }
                        else
                        {
                            stnadAlonePointEntry = m_startPoint.Entry;
                        }
                        circleRule = new CircleBy2ThroughPointsElementRule(CivilModel, referenceElement, m_thruPoint.Entry, stnadAlonePointEntry, m_arcSide.Entry, StartPointConstraint.Method == ConstructionConstraintMethod.Tangent, pointFactory, m_constrainedPointFactory);
                    }
                    break;
            }

            // A new ArcDefinition is built on every call. A method value not listed in a switch
            // leaves that end of the definition as the constructor made it.
            ArcDefinition arcDef = new ArcDefinition();
            switch (startDirection)
            {
                // Direction uses the separate m_startDirection entry, Point uses the start point,
                // and TangencyPoint uses the start constraint's element.
                case ArcDefinitionMethod.Direction:
                    {
                        arcDef.SetStartDirectionByDirection(m_startDirection.Entry);
                    }
                    break;
                case ArcDefinitionMethod.Point:
                    {
                        arcDef.SetStartDirectionByPoint(m_startPoint.Entry);
                    }
                    break;
                case ArcDefinitionMethod.TangencyPoint:
                    {
                        arcDef.SetStartDirectionByElementTangency(this.StartPointConstraint.ReferenceElement);
                    }
                    break;
            }

            switch (endDirection)
            {
                case ArcDefinitionMethod.SweepAngle:
                    {
                        arcDef.SetEndDirectionBySweep(m_sweepAngle.Entry);
                    }
                    break;
                case ArcDefinitionMethod.Point:
                    {
                        // Without an end point holder, the thru point ends the arc.
                        if (m_endPoint == null)
                        {
                            arcDef.SetEndDirectionByPoint(m_thruPoint.Entry);
                        }
                        else
                        {
                            arcDef.SetEndDirectionByPoint(m_endPoint.Entry);
                        }
                    }
                    break;
                case ArcDefinitionMethod.Length:
                    {
                        arcDef.SetEndDirectionByLength(m_arcLength.Entry);
                    }
                    break;
                case ArcDefinitionMethod.TangencyPoint:
                    {
                        arcDef.SetEndDirectionByElementTangency(this.EndPointConstraint.ReferenceElement);
                    }
                    break;
            }

            // The first call creates the rule with m_arcType and m_factory. Later calls replace
            // the circle rule only when it is a different instance, so a kept rule is not reset.
            // The arc definition is replaced every time.
            if (CurrentRule == null)
            {
                CurrentRule = new CircularArcRule(CivilModel, circleRule, m_arcType.Entry, arcDef, m_factory);
            }
            else
            {
                if (circleRule != CurrentRule.CircleRule)
                    CurrentRule.SetCircleRule(circleRule);

                CurrentRule.SetArcDefinition(arcDef);
            }
        }

        /// <summary>
        /// Chooses the circle rule from Method, the two constraint methods, and which holders are
        /// active (IsPassive false). Within each method the tests run in priority order and the
        /// first match wins. CircleByCenterThroughPointRule is the starting value, and it is kept
        /// for any method value no case handles.
        /// </summary>
        private CircleRuleType GetCircleRuleType()
        {
            CircleRuleType ruleType = CircleRuleType.CircleByCenterThroughPointRule;
            switch (Method)
            {
                case PlacementMethod.StartPointCenterPoint:
                    // An active radius or centre direction wins over sweep and length, which count
                    // only when both are active.
                    if (!m_radius.IsPassive || !m_centerTangentDirection.IsPassive)
                    {
                        ruleType = CircleRuleType.CircleByThroughPointRadiusDirectionRule;
                    }
                    else if (!m_arcLength.IsPassive && !m_sweepAngle.IsPassive)
                    {
                        ruleType = CircleRuleType.CircleByThroughPointSweepLengthDirectionRule;
                    }
                    else
                    {
                        ruleType = CircleRuleType.CircleByCenterThroughPointRule;
                    }
                    break;

                case PlacementMethod.CenterPointStartPoint:
                    // Radius comes first, then sweep and length together. Otherwise the centre
                    // plus the start point as through point is used.
                    if (!m_radius.IsPassive)
                    {
                        ruleType = CircleRuleType.CircleByCenterRadiusRule;
                    }
                    else if (!m_arcLength.IsPassive && !m_sweepAngle.IsPassive)
                    {
                        ruleType = CircleRuleType.CircleByCenterSweepLengthRule;
                    }
                    else
                    {
                        ruleType = CircleRuleType.CircleByCenterThroughPointRule;
                    }
                    break;

                case PlacementMethod.StartPointEndPointMidPoint:
                    // Both ends tangent to elements: an active radius gives
                    // CircleByRadius2ElementsRule, otherwise an entered thru point gives
                    // CircleByThroughPoint2ElementsRule. With neither, UpdateRule leaves the arc
                    // alone.
                    if (this.StartPointConstraintMethod == ConstructionConstraintMethod.Tangent && this.EndPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                    {
                        if (!m_radius.IsPassive)
                            ruleType = CircleRuleType.CircleByRadius2ElementsRule;
                        else if (m_thruPoint != null)
                        {
                            ruleType = CircleRuleType.CircleByThroughPoint2ElementsRule;
                        }
                        else
                            ruleType = CircleRuleType.UnknownType;
                    }
                    else if (this.StartPointConstraintMethod == ConstructionConstraintMethod.Tangent || this.EndPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                    {
                        // Exactly one end tangent: an active radius gives the radius-and-element
                        // rule, otherwise an entered thru point gives the two-points-and-element
                        // rule.
                        if (!m_radius.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleByThroughPointRadiusElementRule;
                        }
                        else if (m_thruPoint != null)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsElementRule;
                        }
                        else
                            ruleType = CircleRuleType.UnknownType;
                    }
                    else
                    {
                        // With no tangent ends, the order is sweep with length, radius, length,
                        // sweep, start tangent, end tangent. Example: radius and sweep active with
                        // length passive skips the first test and yields
                        // CircleBy2ThroughPointsRadiusRule.
                        if (!m_sweepAngle.IsPassive && !m_arcLength.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsSweepLengthRule;
                        }
                        else if (!m_radius.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsRadiusRule;
                        }
                        else if (!m_arcLength.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsLengthRule;
                        }
                        else if (!m_sweepAngle.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsSweepRule;
                        }
                        else if (!m_startTangentDirection.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsStartTangentDirectionRule;
                        }
                        else if (!m_endTangentDirection.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsEndTangentDirectionRule;
                        }
                        else if (!IsSolutionCalculable())
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsRadiusRule;
                        }
                        else
                        {
                            ruleType = CircleRuleType.CircleBy3ThroughPointsRule;
                        }
                    }
                    break;

                case PlacementMethod.StartPointMidPointEndPoint:
                    // Same structure as StartPointEndPointMidPoint, but the point entered second
                    // here is the thru point, so the tests check m_endPoint instead of
                    // m_thruPoint.
                    if (this.StartPointConstraintMethod == ConstructionConstraintMethod.Tangent && this.EndPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                    {
                        if (!m_radius.IsPassive)
                            ruleType = CircleRuleType.CircleByRadius2ElementsRule;
                        else if (m_endPoint != null)
                        {
                            ruleType = CircleRuleType.CircleByThroughPoint2ElementsRule;
                        }
                        else
                            ruleType = CircleRuleType.UnknownType;
                    }
                    else if (this.StartPointConstraintMethod == ConstructionConstraintMethod.Tangent || this.EndPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                    {
                        if (!m_radius.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleByThroughPointRadiusElementRule;
                        }
                        else if (m_endPoint != null)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsElementRule;
                        }
                        else
                            ruleType = CircleRuleType.UnknownType;
                    }
                    else
                    {
                        // In this method, length on its own is not tested; it counts only together
                        // with sweep.
                        if (!m_sweepAngle.IsPassive && !m_arcLength.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsSweepLengthRule;
                        }
                        else if (!m_radius.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsRadiusRule;
                        }
                        else if (!m_sweepAngle.IsPassive)
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsSweepRule;
                        }
                        else
                        {
                            ruleType = CircleRuleType.CircleBy3ThroughPointsRule;
                        }

                        // Runs after the choice. When the inputs are incomplete, any choice is
                        // replaced by the radius rule. Example: start and thru entered, end holder
                        // null, radius, sweep and length all passive: IsSolutionCalculable is
                        // false, so CircleBy3ThroughPointsRule becomes
                        // CircleBy2ThroughPointsRadiusRule.
                        if (!IsSolutionCalculable())
                        {
                            ruleType = CircleRuleType.CircleBy2ThroughPointsRadiusRule;
                        }
                    }
                    break;

                case PlacementMethod.StartTangentEndPoint:
                    // The tangent-direction methods need both points; until both exist, the radius
                    // rule is used.
                    if (!IsSolutionCalculable())
                    {
                        ruleType = CircleRuleType.CircleBy2ThroughPointsRadiusRule;
                    }
                    else
                    {
                        ruleType = CircleRuleType.CircleBy2ThroughPointsStartTangentDirectionRule;
                    }
                    break;

                case PlacementMethod.StartPointEndTangent:
                    if (!IsSolutionCalculable())
                    {
                        ruleType = CircleRuleType.CircleBy2ThroughPointsRadiusRule;
                    }
                    else
                    {
                        ruleType = CircleRuleType.CircleBy2ThroughPointsEndTangentDirectionRule;
                    }
                    break;
            }

            return ruleType;
        }

        /// <summary>
        /// True when the points the placement method needs have holders. For the two three-point
        /// methods, the third point may be replaced by an active radius or by active sweep and
        /// length together. Any other method value gives false.
        /// </summary>
        public bool IsSolutionCalculable()
        {
            bool isCalculable = false;
            switch (Method)
            {
                case PlacementMethod.StartTangentEndPoint:
                case PlacementMethod.StartPointEndTangent:
                    isCalculable = (m_startPoint != null && m_endPoint != null);
                    break;
                case PlacementMethod.StartPointEndPointMidPoint:
                    // Example: start and end entered, thru holder null, radius passive, sweep
                    // active, length passive. The inner test fails, so the method reports not
                    // calculable.
                    isCalculable = (m_startPoint != null && m_endPoint != null && (m_thruPoint != null || ((!m_radius.IsPassive) || (!m_sweepAngle.IsPassive && !m_arcLength.IsPassive))));
                    break;
                case PlacementMethod.StartPointMidPointEndPoint:
                    isCalculable = (m_startPoint != null && m_thruPoint != null && (m_endPoint != null || ((!m_radius.IsPassive) || (!m_sweepAngle.IsPassive && !m_arcLength.IsPassive))));
                    break;
                case PlacementMethod.StartPointCenterPoint:
                case PlacementMethod.CenterPointStartPoint:
                    // The centre methods need only the centre and start holders; radius, sweep and
                    // length are not consulted.
                    isCalculable = (m_centerPoint != null && m_startPoint != null);
                    break;
            }
            return isCalculable;
        }

        /// <summary>
        /// Decides how the arc's start is defined; Point is the default. A sliding start constraint
        /// on either three-point method returns TangencyPoint at once, and an active
        /// m_startDirection gives Direction.
        /// </summary>
        public ArcDefinitionMethod GetStartDirectionMethod()
        {
            ArcDefinitionMethod startDirectionMethod = ArcDefinitionMethod.Point;
            switch (Method)
            {
                case PlacementMethod.StartPointCenterPoint:
                    startDirectionMethod = ArcDefinitionMethod.Point;
                    break;
                case PlacementMethod.StartPointMidPointEndPoint:
                case PlacementMethod.StartPointEndPointMidPoint:
                    if (this.StartPointConstraint.IsASlidingPointConstraint)
                    {
                        return ArcDefinitionMethod.TangencyPoint;
                    }
                    else
                    {
                        if (!m_startDirection.IsPassive)
                        {
                            startDirectionMethod = ArcDefinitionMethod.Direction;
                        }
                        else
                        {
                            startDirectionMethod = ArcDefinitionMethod.Point;
                        }
                    }
                    break;
                case PlacementMethod.StartTangentEndPoint:
                    startDirectionMethod = ArcDefinitionMethod.Point;
                    break;
                case PlacementMethod.StartPointEndTangent:
                    startDirectionMethod = ArcDefinitionMethod.Point;
                    break;
                case PlacementMethod.CenterPointStartPoint:
                    // For CenterPointStartPoint, an active radius also gives Direction, since the
                    // centre-radius rule built in UpdateRule takes no start point.
                    if (!m_radius.IsPassive)
                    {
                        startDirectionMethod = ArcDefinitionMethod.Direction;
                    }
                    else if (!m_startDirection.IsPassive)
                    {
                        startDirectionMethod = ArcDefinitionMethod.Direction;
                    }
                    else
                    {
                        startDirectionMethod = ArcDefinitionMethod.Point;
                    }
                    break;
            }
            return startDirectionMethod;
        }

        /// <summary>
        /// Decides how the arc's end is defined; Point is the default. StartPointEndPointMidPoint
        /// and StartPointMidPointEndPoint give TangencyPoint for a sliding end constraint, and only
        /// StartPointMidPointEndPoint and the centre methods can give SweepAngle or Length.
        /// </summary>
        public ArcDefinitionMethod GetEndDirectionMethod()
        {
            ArcDefinitionMethod endDirectionMethod = ArcDefinitionMethod.Point;
            switch (Method)
            {
                case PlacementMethod.StartTangentEndPoint:
                case PlacementMethod.StartPointEndTangent:
                    endDirectionMethod = ArcDefinitionMethod.Point;
                    break;
                case PlacementMethod.StartPointEndPointMidPoint:
                    if (this.EndPointConstraint.IsASlidingPointConstraint)
                    {
                        return ArcDefinitionMethod.TangencyPoint;
                    }
                    else
                    {
                        endDirectionMethod = ArcDefinitionMethod.Point;
                    }
                    break;
                case PlacementMethod.StartPointMidPointEndPoint:
                    // An active sweep wins, then an active length. Otherwise a sliding end
                    // constraint ends the arc at the element.
                    if (!m_sweepAngle.IsPassive)
                    {
                        endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                    }
                    else if (!m_arcLength.IsPassive)
                    {
                        endDirectionMethod = ArcDefinitionMethod.Length;
                    }
                    else
                    {
                        if ((!m_sweepAngle.IsPassive || !m_arcLength.IsPassive) && !m_radius.IsPassive)
                        {
                            endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                        }
                        else
                        {
                            if (this.EndPointConstraint.IsASlidingPointConstraint)
                            {
                                return ArcDefinitionMethod.TangencyPoint;
                            }
                            else
                            {
                                // An incomplete point set or an active radius makes the arc end by
                                // sweep; only a complete set with passive radius ends at a point.
                                if (!IsSolutionCalculable())
                                {
                                    endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                                }
                                else if (!m_radius.IsPassive)
                                {
                                    endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                                }
                                else
                                {
                                    endDirectionMethod = ArcDefinitionMethod.Point;
                                }
                            }
                        }
                    }
                    break;

                case PlacementMethod.StartPointCenterPoint:
                case PlacementMethod.CenterPointStartPoint:
                    // Length on its own gives Length; every other combination, including all
                    // passive, ends the arc by sweep.
                    if (!m_arcLength.IsPassive && !m_sweepAngle.IsPassive)
                    {
                        endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                    }
                    else if (!m_arcLength.IsPassive)
                    {
                        endDirectionMethod = ArcDefinitionMethod.Length;
                    }
                    else if (!m_sweepAngle.IsPassive)
                    {
                        endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                    }
                    else if (!m_radius.IsPassive)
                    {
                        endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                    }
                    else
                    {
                        endDirectionMethod = ArcDefinitionMethod.SweepAngle;
                    }
                    break;
            }
            return endDirectionMethod;
        }

        /// <summary>
        /// Creates only the holders that are null, so entries copied in by SetEntries survive.
        /// Point holders are seeded only when a target arc entity exists: the centre, start, end,
        /// and the point at half the arc length, each taken from the arc geometry.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_placementMethod == null)
            {
                // CenterPointStartPoint is the default placement; a loaded rule overrides it
                // afterwards through GetPlacementMethod.
                m_placementMethod = new OptionEntryHolder<OptionEntry<CircularArcRuleController.PlacementMethod>>(new OptionEntry<CircularArcRuleController.PlacementMethod>(CircularArcRuleController.PlacementMethod.CenterPointStartPoint));
            }

            if (m_radius == null)
            {
                // Zero-valued defaults; UpdatePassiveEntries overwrites them from the arc once
                // they are marked passive and a valid arc exists.
                m_radius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }

            if (m_arcLength == null)
            {
                m_arcLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (m_startDirection == null)
            {
                m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
            }

            if (m_startTangentDirection == null)
            {
                m_startTangentDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
            }

            if (m_endTangentDirection == null)
            {
                m_endTangentDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
            }

            if (m_centerTangentDirection == null)
            {
                m_centerTangentDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
            }

            if (m_sweepAngle == null)
            {
                m_sweepAngle = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }

            if (m_arcSide == null)
            {
                m_arcSide = new OptionEntryHolder<OptionEntry<CircleRule.CircleSide>>(new OptionEntry<CircleRule.CircleSide>(CircleRule.CircleSide.Left));
            }

            if (m_arcType == null)
            {
                m_arcType = new OptionEntryHolder<OptionEntry<Hand>>(new OptionEntry<Hand>(Bentley.RalmeNo.LinearGeometry.Hand.Right));
            }

            // point starts at DPoint3d.Zero and is overwritten before each CreateIfUndefined only
            // when the base geometry is a CircularArc. For any other geometry, every holder
            // created here sits at zero.
            LinearEntity2d targetArcEntity = TargetArcEntity;
            if (targetArcEntity != null)
            {
                TwoDSpace targetSpace = targetArcEntity.GeometricSpace as TwoDSpace;
                DPoint3d point = DPoint3d.Zero;
                CircularArc arc = targetArcEntity.BaseGeometry as CircularArc;
                if (arc != null)
                    point = arc.CenterPoint;
                PointEntryHolder.CreateIfUndefined(ref m_centerPoint, point, this);

                if (arc != null)
                    point = arc.StartPoint.Coordinates;
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, point, this);

                if (arc != null)
                    point = arc.EndPoint.Coordinates;
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, point, this);

                // The thru point is seeded at half the arc length with zero offset, the same
                // position UpdatePassiveEntries later writes while it is passive.
                if (arc != null)
                    point = arc.GetPointAtDistanceOffset(arc.Length / 2.0, 0.0).Coordinates;
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, point, this);

            }
        }

        /// <summary>
        /// Clears every entry holder, points included; the constraints, the space, the factories
        /// and m_subRule are left as they are.
        /// </summary>
        private void NullEntries()
        {
            m_placementMethod = null;
            m_radius = null;
            m_arcLength = null;
            m_startDirection = null;
            m_startTangentDirection = null;
            m_endTangentDirection = null;
            m_centerTangentDirection = null;
            m_sweepAngle = null;
            m_arcSide = null;
            m_arcType = null;
            m_centerPoint = null;
            m_startPoint = null;
            m_endPoint = null;
            m_thruPoint = null;
        }

        /// <summary>
        /// Copies the current circle rule's inputs into new holders using shallow copies of its
        /// entries, plus the hand and the arc definition's start direction or sweep. CurrentRule
        /// must be set. The type tests are independent, so a rule that matches several of them,
        /// such as a base type and a subtype, fills holders in each matching block, and later
        /// blocks overwrite earlier ones.
        /// </summary>
        private void SetEntries()
        {
            // Recorded first so UpdateEntries can later detect a replaced circle rule.
            m_subRule = CurrentRule.CircleRule;


            // Only sided rules carry a side option; the element-based rules among them also encode
            // which end touches the element.
            ISidedCircleRule sidedCircleRule = CurrentRule.CircleRule as ISidedCircleRule;
            if (sidedCircleRule != null)
            {
                m_arcSide = new OptionEntryHolder<OptionEntry<CircleRule.CircleSide>>(sidedCircleRule.Side);
                CircleBy2ThroughPointsElementRule circleBy2ThroughPointsElementRule = CurrentRule.CircleRule as CircleBy2ThroughPointsElementRule;
                if (circleBy2ThroughPointsElementRule != null)
                {
                    m_thruPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsElementRule.ThruPoint, this);
                    // For an element rule, the start arc definition method shows which end is
                    // tangent: TangencyPoint means the start, anything else the end. Only that one
                    // constraint is rebuilt, with method Tangent.
                    if (CurrentRule.StartArcDefinitionMethod.Value == ArcDefinitionMethod.TangencyPoint)
                    {
                        m_startPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, circleBy2ThroughPointsElementRule.ReferencedElement);
                    }
                    else
                    {
                        m_endPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, circleBy2ThroughPointsElementRule.ReferencedElement);
                    }

                }
                CircleByThroughPointRadiusElementRule circleByThroughPointRadiusElementRule = CurrentRule.CircleRule as CircleByThroughPointRadiusElementRule;
                if (circleByThroughPointRadiusElementRule != null)
                {
                    // The rule's free through point becomes the end point when the start is
                    // tangent, and the start point otherwise; it is always the end opposite the
                    // element.
                    m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)circleByThroughPointRadiusElementRule.Radius.ShallowCopy());
                    if (CurrentRule.StartArcDefinitionMethod.Value == ArcDefinitionMethod.TangencyPoint)
                    {
                        m_startPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, circleByThroughPointRadiusElementRule.ReferencedElement);
                        m_endPoint = PointEntryHolder.CreateFromShallowCopy(circleByThroughPointRadiusElementRule.ThruPoint, this);
                    }
                    else
                    {
                        m_endPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, circleByThroughPointRadiusElementRule.ReferencedElement);
                        m_startPoint = PointEntryHolder.CreateFromShallowCopy(circleByThroughPointRadiusElementRule.ThruPoint, this);
                    }
                }
            }
            // Common base of the two-through-point rules. Start and end points are copied, then
            // each subtype adds radius, sweep, length or both.
            CircleBy2ThroughPointsRule circleBy2ThroughPointsRule = CurrentRule.CircleRule as CircleBy2ThroughPointsRule;
            if (circleBy2ThroughPointsRule != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsRule.StartPoint, this);

                m_endPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsRule.EndPoint, this);

                CircleBy2ThroughPointsRadiusRule circleBy2ThroughPointsRadiusRule = circleBy2ThroughPointsRule as CircleBy2ThroughPointsRadiusRule;
                if (circleBy2ThroughPointsRadiusRule != null)
                {
                    m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)(circleBy2ThroughPointsRadiusRule.Radius.ShallowCopy()));
                }
                CircleBy2ThroughPointsSweepRule circleBy2ThroughPointsSweepRule = circleBy2ThroughPointsRule as CircleBy2ThroughPointsSweepRule;
                if (circleBy2ThroughPointsSweepRule != null)
                {
                    m_sweepAngle = new EntryHolder<AngleEntry>((AngleEntry)(circleBy2ThroughPointsSweepRule.SweepAngle.ShallowCopy()));
                }
                CircleBy2ThroughPointsLengthRule circleBy2ThroughPointsLengthRule = circleBy2ThroughPointsRule as CircleBy2ThroughPointsLengthRule;
                if (circleBy2ThroughPointsLengthRule != null)
                {
                    m_arcLength = new EntryHolder<DistanceEntry>((DistanceEntry)(circleBy2ThroughPointsLengthRule.Length.ShallowCopy()));
                }
                CircleByStartPointSweepLengthThroughPointRule circleByStartPointSweepLengthThroughPointRule = circleBy2ThroughPointsRule as CircleByStartPointSweepLengthThroughPointRule;
                if (circleByStartPointSweepLengthThroughPointRule != null)
                {
                    m_arcLength = new EntryHolder<DistanceEntry>((DistanceEntry)(circleByStartPointSweepLengthThroughPointRule.ArcLength.ShallowCopy()));
                    m_sweepAngle = new EntryHolder<AngleEntry>((AngleEntry)(circleByStartPointSweepLengthThroughPointRule.SweepAngle.ShallowCopy()));
                }
            }
            // The centre-radius and centre-through-point rules both fill m_centerPoint; the latter
            // also fills m_startPoint from its through point.
            CircleByCenterRadiusRule circleByCenterRadiusRule = CurrentRule.CircleRule as CircleByCenterRadiusRule;
            if (circleByCenterRadiusRule != null)
            {
                m_centerPoint = PointEntryHolder.CreateFromShallowCopy(circleByCenterRadiusRule.CenterPoint, this);

                m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)(circleByCenterRadiusRule.Radius.ShallowCopy()));
            }
            CircleByCenterThroughPointRule circleByCenterThroughPointRule = CurrentRule.CircleRule as CircleByCenterThroughPointRule;
            if (circleByCenterThroughPointRule != null)
            {
                m_centerPoint = PointEntryHolder.CreateFromShallowCopy(circleByCenterThroughPointRule.CenterPoint, this);

                m_startPoint = PointEntryHolder.CreateFromShallowCopy(circleByCenterThroughPointRule.ThruPoint, this);
            }
            CircleByCenterSweepLengthRule circleByCenterSweepLengthRule = CurrentRule.CircleRule as CircleByCenterSweepLengthRule;
            if (circleByCenterSweepLengthRule != null)
            {
                m_centerPoint = PointEntryHolder.CreateFromShallowCopy(circleByCenterSweepLengthRule.CenterPoint, this);

                m_arcLength = new EntryHolder<DistanceEntry>((DistanceEntry)(circleByCenterSweepLengthRule.ArcLength.ShallowCopy()));
                m_sweepAngle = new EntryHolder<AngleEntry>((AngleEntry)(circleByCenterSweepLengthRule.SweepAngle.ShallowCopy()));
            }
            // All three points are copied, which makes the thru point holder non-null and counts
            // it as entered for IsSolutionCalculable.
            CircleBy3ThroughPointsRule circleBy3ThroughPointsRule = CurrentRule.CircleRule as CircleBy3ThroughPointsRule;
            if (circleBy3ThroughPointsRule != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(circleBy3ThroughPointsRule.StartPoint, this);

                m_endPoint = PointEntryHolder.CreateFromShallowCopy(circleBy3ThroughPointsRule.EndPoint, this);

                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(circleBy3ThroughPointsRule.ThruPoint, this);

            }
            CircleBy2ThroughPointsStartTangentDirectionRule circleBy2ThroughPointsStartTangentDirectionRule = CurrentRule.CircleRule as CircleBy2ThroughPointsStartTangentDirectionRule;
            if (circleBy2ThroughPointsStartTangentDirectionRule != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsStartTangentDirectionRule.StartPoint, this);

                m_endPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsStartTangentDirectionRule.EndPoint, this);

                m_startTangentDirection = new EntryHolder<DirectionEntry>((DirectionEntry)(circleBy2ThroughPointsStartTangentDirectionRule.TangentDirection.ShallowCopy()));
            }

            CircleBy2ThroughPointsEndTangentDirectionRule circleBy2ThroughPointsEndTangentDirectionRule = CurrentRule.CircleRule as CircleBy2ThroughPointsEndTangentDirectionRule;
            if (circleBy2ThroughPointsEndTangentDirectionRule != null)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsEndTangentDirectionRule.StartPoint, this);

                m_endPoint = PointEntryHolder.CreateFromShallowCopy(circleBy2ThroughPointsEndTangentDirectionRule.EndPoint, this);

                m_endTangentDirection = new EntryHolder<DirectionEntry>((DirectionEntry)(circleBy2ThroughPointsEndTangentDirectionRule.TangentDirection.ShallowCopy()));
            }

            // The through-point direction rules store their point in m_thruPoint, not
            // m_startPoint.
            CircleByThroughPointRadiusDirectionRule circleByThroughPointRadiusDirectionRule = CurrentRule.CircleRule as CircleByThroughPointRadiusDirectionRule;
            if (circleByThroughPointRadiusDirectionRule != null)
            {
                m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)(circleByThroughPointRadiusDirectionRule.Radius.ShallowCopy()));

                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(circleByThroughPointRadiusDirectionRule.ThruPoint, this);

                m_centerTangentDirection = new EntryHolder<DirectionEntry>((DirectionEntry)(circleByThroughPointRadiusDirectionRule.Direction.ShallowCopy()));
            }

            CircleByThroughPointSweepLengthDirectionRule circleByThroughPointSweepLengthDirectionRule = CurrentRule.CircleRule as CircleByThroughPointSweepLengthDirectionRule;
            if (circleByThroughPointSweepLengthDirectionRule != null)
            {
                m_arcLength = new EntryHolder<DistanceEntry>((DistanceEntry)(circleByThroughPointSweepLengthDirectionRule.ArcLength.ShallowCopy()));
                m_sweepAngle = new EntryHolder<AngleEntry>((AngleEntry)(circleByThroughPointSweepLengthDirectionRule.SweepAngle.ShallowCopy()));
                m_centerTangentDirection = new EntryHolder<DirectionEntry>((DirectionEntry)(circleByThroughPointSweepLengthDirectionRule.Direction.ShallowCopy()));
                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(circleByThroughPointSweepLengthDirectionRule.ThruPoint, this);
            }

            // Both-element rules rebuild both constraints as Tangent, with element 1 at the start
            // and element 2 at the end, then add the radius or the thru point.
            CircleBy2ElementsRule circleBy2ElementsRule = CurrentRule.CircleRule as CircleBy2ElementsRule;
            if (circleBy2ElementsRule != null)
            {
                m_startPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, circleBy2ElementsRule.ReferencedElement1);
                m_endPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, circleBy2ElementsRule.ReferencedElement2);

                CircleByRadius2ElementsRule circleByRadius2ElementsRule = circleBy2ElementsRule as CircleByRadius2ElementsRule;
                if (circleByRadius2ElementsRule != null)
                {
                    m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)(circleByRadius2ElementsRule.Radius.ShallowCopy()));
                }
                CircleByThroughPoint2ElementsRule circleByThroughPoint2ElementsRule = circleBy2ElementsRule as CircleByThroughPoint2ElementsRule;
                if (circleByThroughPoint2ElementsRule != null)
                {
                    m_thruPoint = PointEntryHolder.CreateFromShallowCopy(circleByThroughPoint2ElementsRule.ThruPoint, this);
                }
            }

            // The hand holder is rebuilt from the rule on every load.
            m_arcType = new OptionEntryHolder<OptionEntry<Hand>>(CurrentRule.Hand);

            // Runs last, so an arc definition that ends by sweep replaces any sweep holder copied
            // from the circle rule above.
            ArcDefinition arcDef = CurrentRule.GetArcDefinition();
            if (arcDef.StartDirectionMethod == ArcDefinitionMethod.Direction)
            {
                m_startDirection = new EntryHolder<DirectionEntry>((DirectionEntry)arcDef.StartDirectionEntry.ShallowCopy());
            }
            if (arcDef.EndDirectionMethod == ArcDefinitionMethod.SweepAngle)
            {
                m_sweepAngle = new EntryHolder<AngleEntry>((AngleEntry)arcDef.EndDirectionEntry.ShallowCopy());
            }
        }

        /// <summary>
        /// With no valid target arc, nothing changes. Otherwise every holder is first marked
        /// passive, the inputs of the current circle rule and arc definition are then marked
        /// active, and UpdatePassiveEntries refills the passive ones from the arc. The four point
        /// holders are marked passive only when they exist.
        /// </summary>
        private void SetPassiveEntries()
        {
            CircularArc targetCircularArc = TargetArc;
            if (targetCircularArc == null)
                return;

            m_radius.IsPassive = true;
            m_arcLength.IsPassive = true;
            m_sweepAngle.IsPassive = true;
            m_centerTangentDirection.IsPassive = true;
            m_startTangentDirection.IsPassive = true;
            m_endTangentDirection.IsPassive = true;
            m_startDirection.IsPassive = true;

            if (m_centerPoint != null)
                m_centerPoint.IsPassive = true;
            if (m_startPoint != null)
                m_startPoint.IsPassive = true;
            if (m_endPoint != null)
                m_endPoint.IsPassive = true;
            if (m_thruPoint != null)
                m_thruPoint.IsPassive = true;

            // Each test names the holders its rule was built from. Several tests can match one
            // rule through inheritance, and each one only clears IsPassive.
            if (CurrentRule.CircleRule is CircleByCenterRadiusRule)
            {
                m_centerPoint.IsPassive = false;
                m_radius.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByCenterThroughPointRule)
            {
                m_centerPoint.IsPassive = false;
                m_thruPoint.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy2ThroughPointsRadiusRule)
            {
                m_startPoint.IsPassive = false;
                m_endPoint.IsPassive = false;
                m_radius.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy3ThroughPointsRule)
            {
                m_startPoint.IsPassive = false;
                m_endPoint.IsPassive = false;
                m_thruPoint.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy2ThroughPointsStartTangentDirectionRule)
            {
                m_startPoint.IsPassive = false;
                // The end point stays passive when the arc ends by sweep, since the end is then
                // not defined by the point.
                if (CurrentRule.GetArcDefinition().EndDirectionMethod != ArcDefinitionMethod.SweepAngle)
                {
                    m_endPoint.IsPassive = false;
                }
                m_startTangentDirection.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy2ThroughPointsEndTangentDirectionRule)
            {
                m_startPoint.IsPassive = false;
                m_endPoint.IsPassive = false;
                m_endTangentDirection.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByThroughPointRadiusDirectionRule)
            {
                m_thruPoint.IsPassive = false;
                m_radius.IsPassive = false;
                m_centerTangentDirection.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy2ThroughPointsSweepRule)
            {
                m_startPoint.IsPassive = false;
                m_endPoint.IsPassive = false;
                m_sweepAngle.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy2ThroughPointsLengthRule)
            {
                m_startPoint.IsPassive = false;
                m_endPoint.IsPassive = false;
                m_arcLength.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByStartPointSweepLengthThroughPointRule)
            {
                m_startPoint.IsPassive = false;
                m_endPoint.IsPassive = false;
                m_arcLength.IsPassive = false;
                m_sweepAngle.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByCenterSweepLengthRule)
            {
                m_centerPoint.IsPassive = false;
                m_arcLength.IsPassive = false;
                m_sweepAngle.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByThroughPointSweepLengthDirectionRule)
            {
                m_thruPoint.IsPassive = false;
                m_arcLength.IsPassive = false;
                m_sweepAngle.IsPassive = false;
                m_centerTangentDirection.IsPassive = false;
            }

            // The element rules keep their reference elements in the constraints, so only the
            // radius or the thru point is marked active here.
            if (CurrentRule.CircleRule is CircleByRadius2ElementsRule)
            {
                m_radius.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByThroughPoint2ElementsRule)
            {
                m_thruPoint.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleByThroughPointRadiusElementRule)
            {
                // With a sliding start constraint, the end point is the free input; otherwise the
                // start point is.
                if (this.StartPointConstraint.IsASlidingPointConstraint)
                {
                    m_endPoint.IsPassive = false;
                }
                else
                {
                    m_startPoint.IsPassive = false;
                }

                m_radius.IsPassive = false;
            }

            if (CurrentRule.CircleRule is CircleBy2ThroughPointsElementRule)
            {
                if (this.StartPointConstraint.IsASlidingPointConstraint)
                {
                    m_endPoint.IsPassive = false;
                }
                else
                {
                    m_startPoint.IsPassive = false;
                }

                m_thruPoint.IsPassive = false;
            }

            // The arc definition's own inputs: a start defined by direction, and an end defined by
            // sweep.
            ArcDefinition arc = CurrentRule.GetArcDefinition();

            if (arc.StartDirectionMethod == ArcDefinitionMethod.Direction)
            {
                m_startDirection.IsPassive = false;
            }
            if (arc.EndDirectionMethod == ArcDefinitionMethod.SweepAngle)
            {
                m_sweepAngle.IsPassive = false;
            }
            // Runs last, so values are written only into holders that are still passive.
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Tells which side of the start-to-end chord the centre lies on. Arcs of the
        /// centre-to-start radius are built on both ends with Create1. When they meet twice, point
        /// becomes the intersection left of the chord (positive cross product) and point2 the
        /// other. A centre farther from the left one means Right; fewer than two intersections give
        /// Left.
        /// </summary>
        private CircleRule.CircleSide DetermineCenterSide(DPoint3d center, DPoint3d startPoint, DPoint3d endPoint)
        {
            double radius = BCMath.Distance2d(center.X, center.Y, startPoint.X, startPoint.Y);
            CircularArc arc1 = CircularArc.Create1(startPoint, radius, 0.0, 6.283185307179586);
            CircularArc arc2 = CircularArc.Create1(endPoint, radius, 0.0, 6.283185307179586);
            LinearIntersectionCollection intersections = arc1.Intersect(arc2);
            if (intersections.Count == 2)
            {
                DVector3d vector = new DVector3d(startPoint, endPoint);
                DPoint3d point = intersections[1].PointOn1.Coordinates;
                DPoint3d point2 = intersections[0].PointOn1.Coordinates;
                DVector3d b = new DVector3d(startPoint, point2);
                // Example: start (0,0), end (2,0), centre (1,-1). The radius is about 1.414 and
                // the intersections are (1,1) and (1,-1). (1,1) is on the left, 2 away from the
                // centre against 0 for the other, so the result is Right.
                if (vector.CrossProductXY(b) > 0.0)
                {
                    point = intersections[0].PointOn1.Coordinates;
                    point2 = intersections[1].PointOn1.Coordinates;
                }

                if (BCMath.Distance2d(center.X, center.Y, point.X, point.Y) > BCMath.Distance2d(center.X, center.Y, point2.X, point2.Y))
                {
                    return CircleRule.CircleSide.Right;
                }
            }

            return CircleRule.CircleSide.Left;
        }

        /// <summary>
        /// Converts a signed sweep into the unsigned value for the given hand, using the constant
        /// 6.283185307179586. A negative sweep is negated for Right and added to the constant for
        /// Left. A positive or zero sweep is subtracted from the constant for Right and kept for
        /// Left. Examples: -1 with Right gives 1, -1 with Left gives 5.283185307179586, and 1 with
        /// Right gives 5.283185307179586.
        /// </summary>
        private double GetUnsignedSweepAngle(Hand circleHand, double signedSweep)
        {
            if (signedSweep < 0.0)
            {
                if (circleHand == Hand.Right)
                {
                    signedSweep = -signedSweep;
                }
                else
                {
                    signedSweep = 6.283185307179586 + signedSweep;
                }
            }
            else if (circleHand == Hand.Right)
            {
                signedSweep = 6.283185307179586 - signedSweep;
            }

            return signedSweep;
        }

        /// <summary>
        /// Reverses the choice made in GetCircleRuleType. The tangent-direction rules map to their
        /// own methods; the two-point, three-point and element rules map to
        /// StartPointEndPointMidPoint; anything else, including the centre and
        /// through-point-direction rules, maps to CenterPointStartPoint. The end tangent test runs
        /// first, so the order of checks matters if one rule type derives from another.
        /// </summary>
        private PlacementMethod GetPlacementMethod()
        {
            CircleRule circleRule = CurrentRule.CircleRule;
            if (circleRule is CircleBy2ThroughPointsEndTangentDirectionRule)
            {
                return PlacementMethod.StartPointEndTangent;
            }
            else if (circleRule is CircleBy2ThroughPointsStartTangentDirectionRule)
            {
                return PlacementMethod.StartTangentEndPoint;
            }
            else if (circleRule is CircleBy2ThroughPointsRule)
            {
                return PlacementMethod.StartPointEndPointMidPoint;
            }
            else if (circleRule is CircleBy3ThroughPointsRule || circleRule is CircleByThroughPoint2ElementsRule ||
                     circleRule is CircleByRadius2ElementsRule || circleRule is CircleByThroughPointRadiusElementRule ||
                     circleRule is CircleBy2ThroughPointsElementRule)
            {
                return PlacementMethod.StartPointEndPointMidPoint;
            }
            return PlacementMethod.CenterPointStartPoint;
        }

        /// <summary>
        /// Acts only while arc length is passive. If the arc's end is not yet defined by length, it
        /// is switched to the length holder; if it already is, the rule's end entry takes the
        /// holder's value. Nothing happens when length is already an input.
        /// </summary>
        public void SetArcLengthValue(DistanceEntry val)
        {
            CircularArc targetArc = TargetArc;
            if (m_arcLength.IsPassive)
            {
                ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                if (arcDef.EndDirectionMethod != ArcDefinitionMethod.Length)
                {
                    arcDef.SetEndDirectionByLength(m_arcLength.Entry);
                    CurrentRule.SetArcDefinition(arcDef);
                }
                else
                {
                    (CurrentRule.EndDirectionEntry as DistanceEntry).Value = m_arcLength.Entry.Value;
                }
            }
        }

        /// <summary>
        /// Applies a radius edit by picking a circle rule that fits whether the thru point is
        /// constrained. The first four branches swap centre-radius with centre-through-point, or
        /// two-point-radius with three-point, when the thru point's constrained state disagrees
        /// with the current rule. Otherwise a passive radius turns the rule into a two-point radius
        /// rule, or into a three-point rule when the thru point is constrained. After any swap, the
        /// holders and passive flags are refreshed.
        /// </summary>
        public void SetRadiusValue(RadiusEntry val)
        {
            CircleRule circleRule = null;
            CircularArc targetArc = TargetArc;
            bool inverseDirection = false;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            // With a constrained thru point, the centre-radius rule becomes a centre-through-point
            // rule through that point.
            if (CurrentRule.CircleRule is CircleByCenterRadiusRule && m_thruPoint.Entry.PointElement != null && m_thruPoint.Entry.PointElement.IsConstrained)
            {
                {
                    circleRule = new CircleByCenterThroughPointRule(CurrentRule.CircleRule.CivilModel, m_centerPoint.Entry, m_thruPoint.Entry, pointFactory);
                    CurrentRule.SetCircleRule(circleRule);
                }
            }

            else if (CurrentRule.CircleRule is CircleByCenterThroughPointRule && m_thruPoint.Entry.PointElement != null && !m_thruPoint.Entry.PointElement.IsConstrained)
            {
                // Only this swap sets inverseDirection; the block after the swaps uses it.
                inverseDirection = true;
                circleRule = new CircleByCenterRadiusRule(CurrentRule.CircleRule.CivilModel, m_centerPoint.Entry, m_radius.Entry, pointFactory);
                CurrentRule.SetCircleRule(circleRule);
            }
            else if (CurrentRule.CircleRule is CircleBy2ThroughPointsRadiusRule && m_thruPoint.Entry.PointElement != null && m_thruPoint.Entry.PointElement.IsConstrained)
            {
                circleRule = new CircleBy3ThroughPointsRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_thruPoint.Entry, pointFactory);
                CurrentRule.SetCircleRule(circleRule);
            }
            else if (CurrentRule.CircleRule is CircleBy3ThroughPointsRule && m_thruPoint.Entry.PointElement != null && !m_thruPoint.Entry.PointElement.IsConstrained)
            {
                circleRule = new CircleBy2ThroughPointsRadiusRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_radius.Entry, m_arcSide.Entry, pointFactory);
                CurrentRule.SetCircleRule(circleRule);
            }
            else
            {
                if (m_radius.IsPassive)
                {
                    // The sweep-and-length rules have no start and end point inputs, so those
                    // entries are first set from the arc, or from the rule's thru point, before a
                    // two-point rule takes them.
                    if (CurrentRule.CircleRule is CircleByCenterSweepLengthRule)
                    {
                        m_startPoint.Entry.Value = targetArc.StartPoint.Coordinates;
                        m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    }
                    else if (CurrentRule.CircleRule is CircleByThroughPointSweepLengthDirectionRule)
                    {
                        m_startPoint.Entry.Value = ((CircleByThroughPointSweepLengthDirectionRule)(CurrentRule.CircleRule)).ThruPoint.Value;
                        m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    }

                    if (m_thruPoint != null && m_thruPoint.Entry.PointElement != null && m_thruPoint.Entry.PointElement.IsConstrained)
                    {
                        circleRule = new CircleBy3ThroughPointsRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_thruPoint.Entry, pointFactory);
                    }
                    else
                    {
                        circleRule = new CircleBy2ThroughPointsRadiusRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_radius.Entry, m_arcSide.Entry, pointFactory);
                    }
                    CurrentRule.SetCircleRule(circleRule);
                }

            }
            // circleRule stays null when no branch made a swap, for example when the radius is
            // already active and the thru point state matches; the refresh is then skipped.
            if (circleRule != null)
            {
                InitializeNullEntries();
                SetPassiveEntries();
                // The centre-radius rule has no start point input, so the arc's start is switched
                // from Point to the m_startDirection entry.
                if (inverseDirection)
                {
                    ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                    if (arcDef.StartDirectionMethod == ArcDefinitionMethod.Point)
                    {
                        arcDef.SetStartDirectionByDirection(m_startDirection.Entry);
                        CurrentRule.SetArcDefinition(arcDef);
                    }
                }
            }
        }

        /// <summary>
        /// Sweep counterpart of SetArcLengthValue. Only while sweep is passive, the arc's end is
        /// switched to the sweep holder, or the existing end entry takes its value.
        /// </summary>
        public void SetSweepAngleValue(AngleEntry val)
        {
            CircularArc targetArc = TargetArc;
            bool applyDirection = false;
            if (m_sweepAngle.IsPassive)
            {
                applyDirection = true;
            }
            if (applyDirection)
            {
                ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                if (arcDef.EndDirectionMethod != ArcDefinitionMethod.SweepAngle)
                {
                    arcDef.SetEndDirectionBySweep(m_sweepAngle.Entry);
                    CurrentRule.SetArcDefinition(arcDef);
                }
                else
                {
                    (CurrentRule.EndDirectionEntry as AngleEntry).Value = m_sweepAngle.Entry.Value;
                }
            }
        }

        /// <summary>
        /// Applies a start tangent edit, acting only while m_startTangentDirection is passive.
        /// Rules without start and end point inputs first have those entries filled from the arc or
        /// from their thru point. The circle rule then becomes a two-point start-tangent rule, and
        /// the holders, flags, Method (now StartTangentEndPoint through GetPlacementMethod) and arc
        /// definition methods are refreshed.
        /// </summary>
        public void SetStartDirectionValue(DirectionEntry val)
        {
            CircularArc targetArc = TargetArc;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            if (m_startTangentDirection.IsPassive)
            {
                if (CurrentRule.CircleRule is CircleByCenterRadiusRule)
                {
                    m_startPoint.Entry.Value = targetArc.StartPoint.Coordinates;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                }
                else if (CurrentRule.CircleRule is CircleByCenterThroughPointRule)
                {
                    m_startPoint.Entry.Value = ((CircleByCenterThroughPointRule)(CurrentRule.CircleRule)).ThruPoint.Value;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                }
                else if (CurrentRule.CircleRule is CircleByThroughPointRadiusDirectionRule)
                {
                    m_startPoint.Entry.Value = ((CircleByThroughPointRadiusDirectionRule)(CurrentRule.CircleRule)).ThruPoint.Value;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                }
                else if (CurrentRule.CircleRule is CircleByCenterSweepLengthRule)
                {
                    m_startPoint.Entry.Value = targetArc.StartPoint.Coordinates;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                }
                else if (CurrentRule.CircleRule is CircleByThroughPointSweepLengthDirectionRule)
                {
                    m_startPoint.Entry.Value = ((CircleByThroughPointSweepLengthDirectionRule)(CurrentRule.CircleRule)).ThruPoint.Value;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                }

                CircleBy2ThroughPointsStartTangentDirectionRule circleBy2ThroughPointsStartTangentDirectionRule =
                    new CircleBy2ThroughPointsStartTangentDirectionRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_startTangentDirection.Entry, pointFactory);
                if (circleBy2ThroughPointsStartTangentDirectionRule != null)
                {
                    CurrentRule.SetCircleRule(circleBy2ThroughPointsStartTangentDirectionRule);
                    InitializeNullEntries();
                    SetPassiveEntries();
                    Method = GetPlacementMethod();
                    m_startArcDefinition = CurrentRule.StartArcDefinitionMethod;
                    m_endArcDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }
        }

        /// <summary>
        /// End-tangent counterpart of SetStartDirectionValue. Afterwards the arc's end is switched
        /// to be defined by the end point if it is not already, even when no swap happened, because
        /// isValueRequired starts true.
        /// </summary>
        public void SetEndDirectionValue(DirectionEntry val)
        {
            CircularArc targetArc = TargetArc;
            bool isValueRequired = true;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            if (m_endTangentDirection.IsPassive)
            {
                if (CurrentRule.CircleRule is CircleByCenterRadiusRule)
                {
                    m_startPoint.Entry.Value = targetArc.StartPoint.Coordinates;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    isValueRequired = true;
                }
                else if (CurrentRule.CircleRule is CircleByCenterThroughPointRule)
                {
                    m_startPoint.Entry.Value = ((CircleByCenterThroughPointRule)(CurrentRule.CircleRule)).ThruPoint.Value;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    isValueRequired = true;
                }
                else if (CurrentRule.CircleRule is CircleByThroughPointRadiusDirectionRule)
                {
                    m_startPoint.Entry.Value = ((CircleByThroughPointRadiusDirectionRule)CurrentRule.CircleRule).ThruPoint.Value;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    isValueRequired = true;
                }
                else if (CurrentRule.CircleRule is CircleByCenterSweepLengthRule)
                {
                    m_startPoint.Entry.Value = targetArc.StartPoint.Coordinates;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    isValueRequired = true;
                }
                else if (CurrentRule.CircleRule is CircleByThroughPointSweepLengthDirectionRule)
                {
                    m_startPoint.Entry.Value = ((CircleByThroughPointSweepLengthDirectionRule)CurrentRule.CircleRule).ThruPoint.Value;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    isValueRequired = true;
                }

                CircleBy2ThroughPointsEndTangentDirectionRule circleBy2ThroughPointsEndTangentDirectionRule =
                    new CircleBy2ThroughPointsEndTangentDirectionRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_endTangentDirection.Entry, pointFactory);
                if (circleBy2ThroughPointsEndTangentDirectionRule != null)
                {
                    CurrentRule.SetCircleRule(circleBy2ThroughPointsEndTangentDirectionRule);
                    InitializeNullEntries();
                    SetPassiveEntries();
                    Method = GetPlacementMethod();
                }
            }
            if (isValueRequired)
            {
                ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                if (arcDef.EndDirectionMethod != ArcDefinitionMethod.Point)
                {
                    arcDef.SetEndDirectionByPoint(m_endPoint.Entry);
                    CurrentRule.SetArcDefinition(arcDef);
                }
            }
            m_startArcDefinition = CurrentRule.StartArcDefinitionMethod;
            m_endArcDefinition = CurrentRule.EndArcDefinitionMethod;
        }

        public void SetCenterDirectionValue(DirectionEntry val)
        {
        }

        /// <summary>
        /// Applies a start point edit, only while the start point is passive. Centre-radius becomes
        /// centre-through-point with the start as through point. The centre-through and
        /// through-radius-direction rules just take the new start as their thru point.
        /// Centre-sweep-length becomes a two-point length rule ending at the arc's current end. In
        /// these four cases the arc's start is switched to Point; other rule types keep their
        /// circle rule.
        /// </summary>
        public void SetStartPoint()
        {
            CircularArc targetArc = TargetArc;
            bool applySweep = false;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            if (m_startPoint.IsPassive)
            {
                if (CurrentRule.CircleRule is CircleByCenterRadiusRule)
                {
                    applySweep = true;
                    m_centerPoint.Entry.Value = targetArc.CenterPoint;
                    m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                    CircleByCenterThroughPointRule circleByCenterThroughPointRule = new CircleByCenterThroughPointRule(CurrentRule.CircleRule.CivilModel, m_centerPoint.Entry, m_thruPoint.Entry, pointFactory);
                    CurrentRule.SetCircleRule(circleByCenterThroughPointRule);
                }
                else if (CurrentRule.CircleRule is CircleByCenterThroughPointRule)
                {
                    applySweep = true;
                    m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                }
                else if (CurrentRule.CircleRule is CircleByThroughPointRadiusDirectionRule)
                {
                    applySweep = true;
                    m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                }
                else if (CurrentRule.CircleRule is CircleByCenterSweepLengthRule)
                {
                    applySweep = true;
                    m_endPoint.Entry.Value = targetArc.EndPoint.Coordinates;
                    CircleBy2ThroughPointsLengthRule circleBy2ThroughPointsLengthRule = new CircleBy2ThroughPointsLengthRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_arcLength.Entry, m_arcSide.Entry
                        , pointFactory);
                    CurrentRule.SetCircleRule(circleBy2ThroughPointsLengthRule);
                }

                if (applySweep)
                {
                    ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                    if (arcDef.StartDirectionMethod != ArcDefinitionMethod.Point)
                    {
                        arcDef.SetStartDirectionByPoint(m_startPoint.Entry);
                        CurrentRule.SetArcDefinition(arcDef);
                    }
                }
                // The passive flags, Method and definition methods are refreshed after any branch,
                // including when no branch matched.
                SetPassiveEntries();
                Method = GetPlacementMethod();
                m_startArcDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endArcDefinition = CurrentRule.EndArcDefinitionMethod;
            }
        }

        /// <summary>
        /// Applies an end point edit, only while the end point is passive. The centre rules take
        /// the end as their thru point. Every other rule is replaced by a two-point radius rule
        /// that keeps the current radius and side; for the through-point and sweep-length rules,
        /// its start comes from the thru point or the arc's start.
        /// </summary>
        public void SetEndPoint()
        {
            CircularArc targetArc = TargetArc;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            if (m_endPoint.IsPassive)
            {
                if (CurrentRule.CircleRule is CircleByCenterRadiusRule)
                {
                    m_thruPoint.Entry.Value = m_endPoint.Entry.Value;
                    CircleByCenterThroughPointRule circleByCenterThroughPointRule =
                        new CircleByCenterThroughPointRule(CurrentRule.CircleRule.CivilModel, m_centerPoint.Entry, m_thruPoint.Entry, pointFactory);
                    CurrentRule.SetCircleRule(circleByCenterThroughPointRule);
                }
                else if (CurrentRule.CircleRule is CircleByCenterThroughPointRule)
                {
                    m_thruPoint.Entry.Value = m_endPoint.Entry.Value;
                }
                else
                {
                    if (CurrentRule.CircleRule is CircleByThroughPointRadiusDirectionRule)
                    {
                        m_startPoint.Entry.Value = m_thruPoint.Entry.Value;
                    }
                    else if (CurrentRule.CircleRule is CircleByCenterSweepLengthRule)
                    {
                        m_startPoint.Entry.Value = targetArc.StartPoint.Coordinates;
                    }
                    else if (CurrentRule.CircleRule is CircleByThroughPointSweepLengthDirectionRule)
                    {
                        m_startPoint.Entry.Value = m_thruPoint.Entry.Value;
                    }

                    CircleBy2ThroughPointsRadiusRule circleBy2ThroughPointsRadiusRule =
                        new CircleBy2ThroughPointsRadiusRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_radius.Entry, m_arcSide.Entry, pointFactory);
                    CurrentRule.SetCircleRule(circleBy2ThroughPointsRadiusRule);
                }
                InitializeNullEntries();
                SetPassiveEntries();
                Method = GetPlacementMethod();
                m_startArcDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endArcDefinition = CurrentRule.EndArcDefinitionMethod;
            }
        }

        /// <summary>
        /// Applies a centre point edit, only while the centre is passive. The circle rule becomes
        /// centre-through-point with the start point as through point, whatever the previous type.
        /// changeStart makes the arc start at the start point; changeEnd switches an end defined by
        /// Point to one defined by the sweep holder.
        /// </summary>
        public void SetCenterPoint()
        {
            CircularArc targetArc = TargetArc;
            bool changeEnd = false;
            bool changeStart = false;
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            if (m_centerPoint.IsPassive)
            {
                if (CurrentRule.CircleRule is CircleBy2ThroughPointsRadiusRule)
                {
                    changeEnd = true;
                    m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                }
                else if (CurrentRule.CircleRule is CircleBy3ThroughPointsRule)
                {
                    changeEnd = true;
                    // For the three-point rule: an unconstrained thru point takes the start's
                    // value; a constrained thru with an unconstrained start copies the thru value
                    // into the start; if both are constrained, the thru point takes the start's
                    // value.
                    if (!m_thruPoint.Entry.PointElement.IsConstrained)
                    {
                        m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                    }
                    else if (!m_startPoint.Entry.PointElement.IsConstrained)
                    {
                        m_startPoint.Entry.Value = m_thruPoint.Entry.Value;
                    }
                    else
                    {
                        m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                    }
                    changeStart = true;
                }

                else if (CurrentRule.CircleRule is CircleBy2ThroughPointsStartTangentDirectionRule ||
                         CurrentRule.CircleRule is CircleBy2ThroughPointsSweepRule || CurrentRule.CircleRule is CircleBy2ThroughPointsLengthRule
                         || CurrentRule.CircleRule is CircleByStartPointSweepLengthThroughPointRule)
                {
                    changeEnd = true;
                    changeStart = true;
                    m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                }
                else if (CurrentRule.CircleRule is CircleBy2ThroughPointsEndTangentDirectionRule)
                {
                    m_thruPoint.Entry.Value = m_startPoint.Entry.Value;
                    changeStart = true;
                }

                CircleByCenterThroughPointRule circleBy2ThroughPointsRadiusRule =
                        new CircleByCenterThroughPointRule(CurrentRule.CircleRule.CivilModel, m_centerPoint.Entry, m_startPoint.Entry, pointFactory);
                CurrentRule.SetCircleRule(circleBy2ThroughPointsRadiusRule);

                if (changeStart)
                {
                    ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                    if (arcDef.StartDirectionMethod != ArcDefinitionMethod.Point)
                    {
                        arcDef.SetStartDirectionByPoint(m_startPoint.Entry);
                        CurrentRule.SetArcDefinition(arcDef);
                    }
                }
                if (changeEnd)
                {
                    ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                    if (arcDef.EndDirectionMethod == ArcDefinitionMethod.Point)
                    {
                        arcDef.SetEndDirectionBySweep(m_sweepAngle.Entry);
                        CurrentRule.SetArcDefinition(arcDef);
                    }
                }

                SetPassiveEntries();
                Method = GetPlacementMethod();
                m_startArcDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endArcDefinition = CurrentRule.EndArcDefinitionMethod;
            }

        }

        /// <summary>
        /// Applies a thru point edit, only while the thru point is passive. The circle becomes the
        /// three-point rule, and both ends of the arc are set to be defined by the start and end
        /// points before the flags, Method and definition methods are refreshed.
        /// </summary>
        public void SetThruPoint()
        {
            IPointEntity2dFactory pointFactory = m_geometricSpace.GetPointEntity2dFactory();
            if (m_thruPoint.IsPassive)
            {
                CircleBy3ThroughPointsRule circleBy3ThroughPointsRule = new CircleBy3ThroughPointsRule(CurrentRule.CircleRule.CivilModel, m_startPoint.Entry, m_endPoint.Entry, m_thruPoint.Entry, pointFactory);
                CurrentRule.SetCircleRule(circleBy3ThroughPointsRule);

                ArcDefinition arcDef = CurrentRule.GetArcDefinition();
                if (arcDef.StartDirectionMethod != ArcDefinitionMethod.Point)
                {
                    arcDef.SetStartDirectionByPoint(m_startPoint.Entry);
                }

                if (arcDef.EndDirectionMethod != ArcDefinitionMethod.Point)
                {
                    arcDef.SetEndDirectionByPoint(m_endPoint.Entry);
                }
                CurrentRule.SetArcDefinition(arcDef);
                SetPassiveEntries();
                Method = GetPlacementMethod();
                m_startArcDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endArcDefinition = CurrentRule.EndArcDefinitionMethod;
            }
        }

        /// <summary>
        /// Writes the integer straight into the side option's handle; the rule is not rebuilt here.
        /// </summary>
        public void SetArcSide(int value)
        {
            m_arcSide.Entry.OptionEntryHandle.IntValue = value;
        }

        /// <summary>
        /// Reloads the entries only when the circle rule instance has changed since the last
        /// SetEntries; with no recorded rule it does nothing. It uses the same try/finally order as
        /// the constructor, then sets the passive flags.
        /// </summary>
        protected override void UpdateEntries()
        {
            if (m_subRule == null || CurrentRule.CircleRule == m_subRule)
                return;

            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        /// <summary>
        /// Writes values read from the valid target arc into each holder that exists and is
        /// passive; active holders keep what was entered. Without a valid arc, nothing is written.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            CircularArc targetCircularArc = TargetArc;
            if (targetCircularArc != null)
            {
                if (m_radius != null && m_radius.IsPassive)
                {
                    m_radius.Entry.SetParameter(new RadiusParameter(targetCircularArc.Radius));
                }

                if(m_arcType != null && m_arcType.IsPassive)
                {
                    // A positive sweep means Left; a zero or negative sweep means Right.
                    m_arcType.Entry.Value = targetCircularArc.SweepAngle > 0 ? Hand.Left: Hand.Right;
                }

                if(m_sweepAngle != null && m_sweepAngle.IsPassive)
                {
                    // The hand passed matches the sweep's sign, so a negative sweep becomes its
                    // absolute value, a positive one stays, and a zero sweep becomes
                    // 6.283185307179586 through the Right branch.
                    m_sweepAngle.Entry.SetParameter(new AngleParameter(GetUnsignedSweepAngle(targetCircularArc.SweepAngle > 0 ? Hand.Left : Hand.Right, targetCircularArc.SweepAngle)));
                }

                if(m_arcLength != null && m_arcLength.IsPassive)
                {
                    m_arcLength.Entry.SetParameter(new DistanceParameter(targetCircularArc.Length));
                }

                if(m_arcSide != null && m_arcSide.IsPassive)
                {
                    // The side is recomputed from the arc's centre, start and end; see the worked
                    // example in DetermineCenterSide.
                    m_arcSide.Entry.Value = DetermineCenterSide(targetCircularArc.CenterPoint, targetCircularArc.StartPoint.Coordinates, targetCircularArc.EndPoint.Coordinates);
                }

                if(m_startTangentDirection != null && m_startTangentDirection.IsPassive)
                {
                    m_startTangentDirection.Entry.SetParameter(new DirectionParameter(targetCircularArc.StartPoint.TangentDirection));
                }

                if(m_endTangentDirection != null && m_endTangentDirection.IsPassive)
                {
                    m_endTangentDirection.Entry.SetParameter(new DirectionParameter(targetCircularArc.EndPoint.TangentDirection));
                }

                if(m_centerTangentDirection != null && m_centerTangentDirection.IsPassive)
                {
                    // A passive centre direction is reset to 0 rather than read from the arc.
                    m_centerTangentDirection.Entry.SetParameter(new DirectionParameter(0));
                }

                if(m_startDirection != null && m_startDirection.IsPassive)
                {
                    m_startDirection.Entry.SetParameter(new DirectionParameter(targetCircularArc.StartDirection));
                }

                if(m_centerPoint != null && m_centerPoint.IsPassive)
                {
                    m_centerPoint.Entry.Value = targetCircularArc.CenterPoint;
                }

                if(m_startPoint != null && m_startPoint.IsPassive)
                {
                    m_startPoint.Entry.Value = targetCircularArc.StartPoint.Coordinates;
                }

                if(m_endPoint != null && m_endPoint.IsPassive)
                {
                    m_endPoint.Entry.Value = targetCircularArc.EndPoint.Coordinates;
                }

                if(m_thruPoint != null && m_thruPoint.IsPassive)
                {
                    // The thru point is moved to the point at half the arc length through its
                    // point element, not through Entry.Value like the other points.
                    m_thruPoint.Entry.PointElement.Coordinates = targetCircularArc.GetPointAtDistanceOffset(targetCircularArc.Length / 2.0, 0.0).Coordinates;
                }
            }
        }

        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }

        /// <summary>
        /// Returns Tangent for the start or end point when that end's constraint method is Tangent
        /// or TangentPoint, or when its point element already carries the sliding rule; otherwise
        /// None. Points are matched by point element reference.
        /// </summary>
        SnapPositionType IPointEntrySnapMode.GetSnapMode(PointEntry pointEntry)
        {
            if (pointEntry.PointElement == m_startPoint.PointElement)
            {
                if (this.StartPointConstraintMethod == ConstructionConstraintMethod.Tangent ||
                    this.StartPointConstraintMethod == ConstructionConstraintMethod.TangentPoint ||
                    m_startPoint.PointElement.GeometricRule is Pnt2dToLinElemFromPnt2dAndAngleRule)
                    return SnapPositionType.Tangent;
            }
            if (pointEntry.PointElement == m_endPoint.PointElement)
            {
                if (this.EndPointConstraintMethod == ConstructionConstraintMethod.Tangent ||
                    this.EndPointConstraintMethod == ConstructionConstraintMethod.TangentPoint ||
                    m_endPoint.PointElement.GeometricRule is Pnt2dToLinElemFromPnt2dAndAngleRule)
                    return SnapPositionType.Tangent;
            }
            return SnapPositionType.None;
        }
    }
}
