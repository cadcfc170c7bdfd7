using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using LoggerManager = Bentley.ECSystem.Logging.LoggerManager;
using ILogger = Bentley.Logging.ILogger;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Provides a controller for a profile curve rule. Depending on the placement method, the geometry type and the
    /// constraints at its ends, the controller selects the base rule used to construct the profile curve.
    /// </summary>
    [CLSCompliant(false)]
    public class ProfileCurveRuleController : GeometricRuleController<ProfileCurveRule>, IProfileEntityRuleControler
        {

        /// <summary>
        /// The explicit values start at 1, so default(PlacementMethod), which is 0, matches no
        /// member. GetProfileCurveBaseRuleType then falls into its default case: a debug assertion,
        /// and the three-through-points type it started with is kept. GetPlacementMethod maps a
        /// base rule back to one of these three values.
        /// </summary>
        public enum PlacementMethod
            {
            /// <summary>
            /// Uses Start point, end point and an through point
            /// </summary>
            StartPointEndPointThruPoint = 1,
            /// <summary>
            /// Uses Start point, end point and a VPI Point
            /// </summary>
            StartPointEndPointVpiPoint = 2,
            /// <summary>
            /// Uses High/low point and end point
            /// </summary>
            HighLowPointEndPoint = 3
            }

        /// <summary>
        /// Holds one static logger that is created when the nested class is first used. Log hands
        /// back that same instance on every call.
        /// </summary>
        internal class Logger
            {
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.CircularArcRuleController");
            public static ILogger Log
                {
                get { return s_logger; }
                }
            }

        #region private enum ProfileCurveBaseRuleType
        //--------------------------------------------------------------------
        //  private enum ProfileCurveBaseRuleType
        //--------------------------------------------------------------------
        private enum ProfileCurveBaseRuleType
            {
            /// <summary>
            /// UnknownType makes UpdateRule return without touching the rule.
            /// GetProfileCurveBaseRuleType starts from the three-points type and each of its
            /// branches assigns a concrete type, so it never yields this value.
            /// </summary>
            UnknownType = 0,
            /// <summary>
            /// Each remaining member names the base rule class that UpdateRule constructs for it.
            /// The link is kept only by the matching case labels, so a new member needs a case in
            /// UpdateRule and a path in GetProfileCurveBaseRuleType that can select it.
            /// </summary>
            ProfileCurve2ThroughPointsVCParameterRule,
            ProfileCurveHighLowPointRule,
            ProfileCurve3ThroughPointsRule,
            ProfileCurve2ThroughPointsVPIRule,
            ProfileCurve2ThroughPointsStartSlopeRule,
            ProfileCurve2ThroughPointsEndSlopeRule,
            ProfileCurve2ThroughPointsElementRule,
            ProfileCurveVCParameter2ElementsRule,
            ProfileCurveThroughPoint2ElementsRule,
            ProfileCurveVCParameterElementRule,
            ProfileCircularArcThroughPointsRadiusRule,
            ProfileCircularArcRadiusElementRule,
            ProfileCircularArcRadius2ElementsRule,
            }
        #endregion

        #region private member data
        //--------------------------------------------------------------------
        // private member data
        //--------------------------------------------------------------------
        private PointEntryHolder m_startPoint;
        /// <summary>
        /// The point holders can stay null until their public property is first read; the property
        /// then creates the holder through CreateIfUndefined. UpdateRule, SetPassiveEntries and the
        /// post-rule setters read these fields directly. They depend on SetEntries having copied
        /// the holders, or on InitializeNullEntries having seeded them from an existing target
        /// curve.
        /// </summary>
        private PointEntryHolder m_endPoint;
        private PointEntryHolder m_thruPoint;
        private PointEntryHolder m_vpiPoint;
        private PointEntryHolder m_highLowPoint;

        /// <summary>
        /// After either constructor these numeric holders are non-null, because
        /// InitializeNullEntries gives each missing one a zero-valued entry. Each holder's
        /// IsPassive flag decides whether its value drives base-rule selection or is only
        /// overwritten from the current curve by UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<VerticalCurveParameterEntry> m_vcParameter;
        private EntryHolder<RadiusEntry> m_radius;
        /// <summary>
        /// Unsigned magnitude of m_signedProjectedLength. SetEntries derives it with Math.Abs, and
        /// SetLengthValue converts an edited magnitude back to a signed value using the sign of the
        /// rule's current signed distance.
        /// </summary>
        private EntryHolder<DistanceEntry> m_projectedLength;
        private EntryHolder<SlopeEntry> m_startSlope;
        private EntryHolder<SlopeEntry> m_endSlope;
        /// <summary>
        /// Horizontal offsets used when the arc definition pins the start or end by DeltaX instead
        /// of by a point.
        /// </summary>
        private EntryHolder<SignedDistanceEntry> m_startDeltaX;
        private EntryHolder<SignedDistanceEntry> m_endDeltaX;
        /// <summary>
        /// Its sign matters beyond the arc definition. A negative value makes InitializeNullEntries
        /// and UpdatePassiveEntries take the start point from the curve's end and the end point
        /// from the curve's start.
        /// </summary>
        private EntryHolder<SignedDistanceEntry> m_signedProjectedLength;

        /// <summary>
        /// Backing store for Method, defaulting to StartPointEndPointThruPoint.
        /// GetProfileCurveBaseRuleType and the two position-method getters branch on it.
        /// </summary>
        private OptionEntryHolder<OptionEntry<PlacementMethod>> m_placementMethod;
        /// <summary>
        /// Defaults to Parabola. Parabola pairs with the vertical-curve parameter rules and
        /// ArcOfCircle pairs with the radius rules when GetProfileCurveBaseRuleType chooses a rule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> m_curveGeometry;

        /// <summary>
        /// A null constraint stands for a plain Point constraint. The public properties substitute
        /// a default without storing it, and SetEntries rebuilds a Tangent constraint when the rule
        /// it reads is a through-points element rule.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint;
        private ConstructionConstraint m_endPointConstraint;

        /// <summary>
        /// Supplies the point factories used whenever a base rule is built, so UpdateRule and the
        /// post-rule setters dereference it without a null check. It is assigned by the rule
        /// constructor, by Install and by SetLongSectionSpace.
        /// </summary>
        private SectionSpace m_geometricSpace;
        /// <summary>
        /// Handed to the ProfileCurveRule constructor only when UpdateRule creates a rule because
        /// none exists yet.
        /// </summary>
        private BaseProfileEntityFactory m_factory;
        /// <summary>
        /// Passed only to the rules that are tangent to a reference element (the Element and
        /// 2Elements rules). It is set by the four-argument Install and by SetLongSectionSpace.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;

        /// <summary>
        /// The base rule the entries were last copied from or flagged against. UpdateEntries
        /// compares it with the rule's current base rule to tell whether something else replaced
        /// the base rule.
        /// </summary>
        private object m_subRule;
        /// <summary>
        /// Copies of the rule's start and end arc definition methods. They start at Point and are
        /// refreshed after a post-rule setter changes the rule.
        /// </summary>
        private OptionEntry<ProfileCurveArcDefinitionMethod> m_startCurveDefinition = new OptionEntry<ProfileCurveArcDefinitionMethod>(ProfileCurveArcDefinitionMethod.Point);
        private OptionEntry<ProfileCurveArcDefinitionMethod> m_endCurveDefinition = new OptionEntry<ProfileCurveArcDefinitionMethod>(ProfileCurveArcDefinitionMethod.Point);

        /// <summary>
        /// Sag or crest choice for the two-points vertical-curve and radius rules. It defaults to
        /// Sag. SetEntries keeps the rule's own option when the rule has one, and
        /// SetVCParameterValue and SetRadius recompute it from the sign of the target radius.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>> m_solutionSelect;
        #endregion

        #region Constructors

        //--------------------------------------------------------------------
        // Constructors
        //--------------------------------------------------------------------
        /// <summary>
        /// Default constructor
        /// </summary>
        public ProfileCurveRuleController()
            {
            // With no current rule, TargetProfileCurveEntity is null. InitializeNullEntries
            // therefore creates only the option and numeric holders here, and the point holders
            // appear later through their properties.
            InitializeNullEntries();
            }

        /// <summary>
        /// Order matters here. The entries are copied from the rule, gaps are filled with defaults,
        /// passive flags are set, and only then is the placement method derived from the base rule
        /// type.
        /// </summary>
        public ProfileCurveRuleController(
            IObjectTracker objectSpace,
            ProfileCurveRule rule
            ) : base(objectSpace, rule)
            {
            // If SetEntries throws part way, the finally still fills the remaining holders so that
            // the object is not left with null holders, and the exception still propagates.
            try
                {
                // The cast yields null when the rule's target space is not a LongSectionSpace. The
                // field is replaced again from the target entity at the end of the constructor.
                m_geometricSpace = rule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();
                }
            finally
                {
                // Fills only the holders SetEntries did not create. For example, a three-points
                // rule leaves m_vpiPoint null, so it gets seeded here from the curve's VPI.
                InitializeNullEntries();
                }

            // Needs every numeric holder to be non-null, which the finally above guarantees. It
            // returns early when the target curve is missing or not in a valid state.
            SetPassiveEntries();
            // Derived from the base rule class, so a rule read from a model shows the placement
            // method that UpdateRule would map back onto it.
            Method = GetPlacementMethod();
            // The rule's current arc definition methods are captured so that the snapshot matches
            // the rule that was read.
            m_startCurveDefinition = rule.StartArcDefinitionMethod;
            m_endCurveDefinition = rule.EndArcDefinitionMethod;

            // The final geometric space is the target profile entity's own space, or null when
            // that space is not a SectionSpace.
            m_geometricSpace = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
            }

        /// <summary>
        /// Install in an existing model the model of an existing rule
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, SectionSpace sectionSpace, BaseProfileEntityFactory factory)
            {
            // Unlike the other overload, this one also replaces the profile entity factory, the
            // geometric space and the constrained point factory. Tangent-element rules need that
            // last factory.
            InstallInternal(objectSpace, civilModel);
            m_factory = factory;
            m_geometricSpace = sectionSpace;
            // Taken from the same section space, so points constrained to reference elements are
            // created in the space the curve lives in.
            m_constrainedPointFactory = sectionSpace.GetConstrainedPointEntity2dFactory();
            }
        /// <summary>
        /// Install in an existing model the model of an existing rule
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel)
            {
            // Leaves the factories and the geometric space as they were; only the base
            // installation runs.
            InstallInternal(objectSpace, civilModel);
            }

        /// <summary>
        /// Points the controller at another long-section space. The constrained point factory
        /// always comes from that space, and the profile entity factory comes from it only when
        /// none is passed.
        /// </summary>
        public void SetLongSectionSpace(
            LongSectionSpace longSectionSpace,
            BaseProfileEntityFactory factory
            )
            {
            m_geometricSpace = longSectionSpace;
            // A null factory falls back to the space's own profile entity factory.
            if (factory == null)
                {
                m_factory = m_geometricSpace.GetProfileEntityFactory();
                }
            else
                {
                m_factory = factory;
                }
            m_constrainedPointFactory = longSectionSpace.GetConstrainedPointEntity2dFactory();
            }
        #endregion

        #region Public Properties

        //--------------------------------------------------------------------
        // Public Properties
        //--------------------------------------------------------------------

        public PlacementMethod Method
            {
            // Reads the option entry each time, so a value set through PlacementMethodOption is
            // seen here too.
            get
                {
                return m_placementMethod.Entry.Value;
                }
            // Only stores the choice. The rule changes when UpdateRule next runs
            // GetProfileCurveBaseRuleType.
            set
                {
                m_placementMethod.Entry.Value = value;
                }

            }

        /// <summary>
        /// Returns the placement method option used to set the rule
        /// </summary>
        public OptionEntryHolder<OptionEntry<PlacementMethod>> PlacementMethodOption
            {
            get { return m_placementMethod; }
            }

        /// <summary>
        /// Returns the curve geometry option used to set the rule
        /// </summary>
        public OptionEntryHolder<OptionEntry<ProfileCurveGeometry>> CurveGeometryOption
            {
            get { return m_curveGeometry; }
            }

        public PointEntryHolder StartPoint
            {
            get
                {
                // Creates the holder on first access, so this property never returns null. Code
                // that reads m_startPoint directly gets no such guarantee.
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

        public PointEntryHolder ThruPoint
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
                }
            }

        public PointEntryHolder VPIPoint
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_vpiPoint, this);
                return m_vpiPoint;
                }
            }

        public PointEntryHolder HighLowPoint
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_highLowPoint, this);
                return m_highLowPoint;
                }
            }

        /// <summary>
        /// Unlike the point properties, these return the field as it stands. The constructors make
        /// sure each one is non-null.
        /// </summary>
        public EntryHolder<VerticalCurveParameterEntry> VCParameter
            {
            get { return m_vcParameter; }
            }

        public EntryHolder<RadiusEntry> Radius
            {
            get { return m_radius; }
            }

        public EntryHolder<DistanceEntry> Length
            {
            get { return m_projectedLength; }
            }

        public EntryHolder<SignedDistanceEntry> SignedProjectedLength
            {
            get { return m_signedProjectedLength; }
            }

        public EntryHolder<SlopeEntry> StartSlope
            {
            get { return m_startSlope; }
            }

        public EntryHolder<SlopeEntry> EndSlope
            {
            get { return m_endSlope; }
            }

        public EntryHolder<SignedDistanceEntry> StartDeltaX
            {
            get { return m_startDeltaX; }
            }

        public EntryHolder<SignedDistanceEntry> EndDeltaX
            {
            get { return m_endDeltaX; }
            }

        public OptionEntryHolder<OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>> SolutionSelect
            {
            get { return m_solutionSelect; }
            }

        /// <summary>
        /// Sets the start construction constraint
        /// </summary>
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
            {
            m_startPointConstraint = pointConstraint;
            }

        /// <summary>
        /// When no start constraint was set, each call returns a new default constraint that is not
        /// stored, so changes made to it are lost. Use SetStartPointConstraint instead.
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
        /// A null constraint reads as Point. GetProfileCurveBaseRuleType compares this against
        /// Tangent to choose the element rules.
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
        /// Sets the end construction constraint
        /// </summary>
        public void SetEndPointConstraint(ConstructionConstraint pointConstraint)
            {
            m_endPointConstraint = pointConstraint;
            }

        /// <summary>
        /// Mirrors StartPointConstraintMethod: a null end constraint reads as Point.
        /// </summary>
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
        /// Like StartPointConstraint, returns an unstored default when the end constraint was never
        /// set.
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
        /// For each end whose constraint method is TangentPoint, ensures its slope is driven by a
        /// SlopeParameterFromProfileEntityRule and makes that slope active. A matching rule already
        /// on the slope parameter is reused. A different rule there is added to removedRule, and a
        /// new rule is created in its place. The rules are returned for the caller; this method
        /// does not attach them to the slope entries.
        /// </summary>
        public List<Object> UpdateConstraints(List<EnhancedRule> removedRule)
            {
            List<object> rules = new List<object>();
            if (m_startPointConstraint != null && m_startPointConstraint.Method == ConstructionConstraintMethod.TangentPoint)
                {
                SlopeParameterFromProfileEntityRule rule = null;
                // A slope parameter without any rule skips straight to creating a new one.
                if (m_startSlope.Entry.Parameter.Rule != null)
                    {
                    rule = m_startSlope.Entry.Parameter.Rule as SlopeParameterFromProfileEntityRule;
                    if (rule != null)
                        {
                        rules.Add(rule);
                        }
                    else
                        {
                        // The existing rule is cast with as before it is queued, so a rule that is
                        // not an EnhancedRule is queued as null.
                        removedRule.Add(m_startSlope.Entry.Parameter.Rule as EnhancedRule);
                        }
                    }
                if(rule == null)
                {
                    // The new rule refers to the constraint's element and reference point,
                    // starting from a slope of 0 until it is evaluated.
                    rule = new SlopeParameterFromProfileEntityRule(m_startPointConstraint.ReferenceElement as ProfileEntity, m_startPointConstraint.ReferencePoint, new SlopeParameter(0));
                    rules.Add(rule);
                }
                // Making the start slope active steers GetProfileCurveBaseRuleType toward the
                // start-slope rule. Under StartPointEndPointVpiPoint it takes precedence over
                // everything else; under thru-point placement it does so when no end is Tangent
                // and neither the VC parameter nor the radius is active.
                m_startSlope.IsPassive = false;
                }

            // Same handling for the end, using the end constraint and m_endSlope.
            if (m_endPointConstraint != null && m_endPointConstraint.Method == ConstructionConstraintMethod.TangentPoint)
                {
                SlopeParameterFromProfileEntityRule rule = null;
                if (m_endSlope.Entry.Parameter.Rule != null)
                    {
                    rule = m_endSlope.Entry.Parameter.Rule as SlopeParameterFromProfileEntityRule;
                    if (rule != null)
                        {
                        rules.Add(rule);
                        }
                    else
                        {
                        removedRule.Add(m_endSlope.Entry.Parameter.Rule as EnhancedRule);
                        }
                    }
                if(rule == null)
                {
                    rule = new SlopeParameterFromProfileEntityRule(m_endPointConstraint.ReferenceElement as ProfileEntity, m_endPointConstraint.ReferencePoint, new SlopeParameter(0));
                    rules.Add(rule);
                }
                // An active end slope leads to the end-slope rule only when the start slope is
                // passive, because GetProfileCurveBaseRuleType tests the start slope first.
                m_endSlope.IsPassive = false;
                }
            return rules;
            }
        #endregion Public Properties

        #region Public Methods
        //--------------------------------------------------------------------
        // Public Methods
        //--------------------------------------------------------------------

        public override void UpdateRule()
            {
            // The arc end methods are resolved first from Method, the sliding constraints and the
            // active length entries, and then the private overload builds or reuses the base rule.
            UpdateRule(GetStartPositionMethod(), GetEndPositionMethod());
            }

        #endregion Public Methods

        #region Private Properties
        //--------------------------------------------------------------------
        // Private Properties
        //--------------------------------------------------------------------

        private ProfileEntity TargetProfileCurveEntity
            {
            // Returns the target entity without checking its state. InitializeNullEntries uses
            // this, so it can seed points from an entity that TargetProfileCurve would reject.
            get
                {
                if (CurrentRule == null)
                    return null;
                return CurrentRule.TargetProfileEntity;
                }
            }

        /// <summary>
        /// Null unless a rule exists, its target entity is in the Valid state and that entity's
        /// base geometry is a ProfileElement. SetPassiveEntries uses a null result to skip all
        /// passive work.
        /// </summary>
        private ProfileElement TargetProfileCurve
            {
            get
                {
                if (CurrentRule == null)
                    return null;
                if (CurrentRule.TargetProfileEntity == null)
                    return null;
                if (CurrentRule.TargetProfileEntity.State != State.Valid)
                    return null;
                return CurrentRule.TargetProfileEntity.BaseGeometry as ProfileElement;
                }
            }

        #endregion Private Properties

        #region Private Methods
        //--------------------------------------------------------------------
        // Private Methods
        //--------------------------------------------------------------------

        private bool IsStartPointEndPointBasedMethod(PlacementMethod placeMethod)
            {
            // True for the two placements that use explicit start and end points, and false for
            // HighLowPointEndPoint.
            return placeMethod == PlacementMethod.StartPointEndPointThruPoint || placeMethod == PlacementMethod.StartPointEndPointVpiPoint;
            }

        /// <summary>
        /// Counts a point as sliding only when its geometric rule is a
        /// Pnt2dToLinElemFromPnt2dAndAngleRule. The point itself must be non-null, because its rule
        /// is read without a check.
        /// </summary>
        private static bool IsPointHasSlidingConstraint(PointEntity2d point)
            {
            if (point.GeometricRule == null)
                {
                return false;
                }
            else if (point.GeometricRule is Pnt2dToLinElemFromPnt2dAndAngleRule)
                {
                return true;
                }
            else
                {
                return false;
                }
            }

        /// <summary>
        /// Every case follows the same pattern: keep the current base rule if it is already of the
        /// chosen class, otherwise build a new one from this controller's entries. A kept rule
        /// keeps the entry objects it was built with; only a newly built rule receives the
        /// controller's current entries. The arc definition is then rebuilt from the two position
        /// methods and applied to the rule.
        /// </summary>
        private void UpdateRule(ProfileCurveArcDefinitionMethod startPosition, ProfileCurveArcDefinitionMethod endPosition)
            {
            ProfileCurveBaseRule baseRule = CurrentRule == null ? null : CurrentRule.CurveBaseRule;

            // Needs m_geometricSpace to be set (by the constructor, Install or
            // SetLongSectionSpace), because it is dereferenced without a check.
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();

            switch (GetProfileCurveBaseRuleType())
                {
                case ProfileCurveBaseRuleType.UnknownType:
                    // Nothing is changed, not even the arc definition.
                    return;

                case ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsVCParameterRule:
                    if (baseRule != null)
                        {
                        // The is test also accepts a class derived from the chosen rule. Any other
                        // rule is dropped, so a new one is built below.
                        baseRule = baseRule is ProfileCurve2ThroughPointsVCParameterRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // With a Point end the curve runs to the end point. Otherwise the thru
                        // point becomes the second defining point, because the end is pinned later
                        // by the arc definition (length, delta X or tangency).
                        PointEntry end = (endPosition == ProfileCurveArcDefinitionMethod.Point) ? EndPoint.Entry : ThruPoint.Entry;
                        // Uses the VC parameter, the sag/crest selection and the geometry option,
                        // together with both defining points.
                        baseRule = new ProfileCurve2ThroughPointsVCParameterRule(this.CivilModel, StartPoint.Entry, end, m_vcParameter.Entry, m_solutionSelect.Entry, m_curveGeometry.Entry, pointFactory);
                        }
                    break;
                case ProfileCurveBaseRuleType.ProfileCircularArcThroughPointsRadiusRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCircularArcThroughPointsRadiusRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Same end-point choice as for the VC parameter rule, but the radius entry
                        // takes the place of the VC parameter.
                        PointEntry end = (endPosition == ProfileCurveArcDefinitionMethod.Point) ? EndPoint.Entry : ThruPoint.Entry;
                        baseRule = new ProfileCircularArcThroughPointsRadiusRule(this.CivilModel, StartPoint.Entry, end, m_radius.Entry, m_solutionSelect.Entry, m_curveGeometry.Entry, pointFactory);
                        }
                    break;
                case ProfileCurveBaseRuleType.ProfileCurve3ThroughPointsRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurve3ThroughPointsRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Start, end and thru point fully define the curve, so no numeric entry is
                        // passed.
                        baseRule = new ProfileCurve3ThroughPointsRule(this.CivilModel, StartPoint.Entry, EndPoint.Entry, ThruPoint.Entry, m_curveGeometry.Entry, pointFactory);
                        }

                    break;

                case ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsStartSlopeRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurve2ThroughPointsStartSlopeRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Start and end points plus the start slope; the end slope is not passed.
                        baseRule = new ProfileCurve2ThroughPointsStartSlopeRule(CivilModel, StartPoint.Entry, EndPoint.Entry, m_startSlope.Entry, m_curveGeometry.Entry, pointFactory);
                        }

                    break;

                case ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsEndSlopeRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurve2ThroughPointsEndSlopeRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Start and end points plus the end slope; the start slope is not passed.
                        baseRule = new ProfileCurve2ThroughPointsEndSlopeRule(this.CivilModel, StartPoint.Entry, EndPoint.Entry, m_endSlope.Entry, m_curveGeometry.Entry, pointFactory);
                        }

                    break;

                case ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsVPIRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurve2ThroughPointsVPIRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // The curve is set by its ends and the vertical point of intersection, so
                        // neither the VC parameter nor the slopes are passed.
                        baseRule = new ProfileCurve2ThroughPointsVPIRule(this.CivilModel, StartPoint.Entry, EndPoint.Entry, VPIPoint.Entry,
                                                                         m_curveGeometry.Entry, pointFactory);
                        }
                    break;

                case ProfileCurveBaseRuleType.ProfileCurveHighLowPointRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurveHighLowPointRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Only the start point and the high/low point are passed. The far end
                        // comes from the arc definition, which GetEndPositionMethod sets to DeltaX
                        // or Length for this placement.
                        baseRule = new ProfileCurveHighLowPointRule(this.CivilModel, StartPoint.Entry, HighLowPoint.Entry, m_curveGeometry.Entry, pointFactory);
                        }

                    break;

                case ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsElementRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurve2ThroughPointsElementRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // This type is chosen only when exactly one end is Tangent. If it is the
                        // start, the start constraint's element is the reference, the curve runs
                        // through the thru point to the end point, and the flag is true. Otherwise
                        // the end constraint's element is used, the start point becomes the free
                        // end, and the flag is false. SetEntries reads the flag back the same way.
                        if (StartPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                            {
                            baseRule = new ProfileCurve2ThroughPointsElementRule(this.CivilModel, StartPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            ThruPoint.Entry, EndPoint.Entry, m_curveGeometry.Entry,
                                                                                            true,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                            }
                        else
                            {
                            baseRule = new ProfileCurve2ThroughPointsElementRule(this.CivilModel, EndPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            ThruPoint.Entry, StartPoint.Entry, m_curveGeometry.Entry,
                                                                                            false,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                            }
                        }

                    break;

                case ProfileCurveBaseRuleType.ProfileCurveVCParameterElementRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurveVCParameterElementRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Same start-or-end choice as the through-points element rule, but the VC
                        // parameter replaces the free end point and only the thru point is passed.
                        if (StartPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                            {
                            baseRule = new ProfileCurveVCParameterElementRule(CivilModel, StartPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            m_vcParameter.Entry, ThruPoint.Entry, m_curveGeometry.Entry,
                                                                                            true,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                            }
                        else
                            {
                            baseRule = new ProfileCurveVCParameterElementRule(CivilModel, EndPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            m_vcParameter.Entry, ThruPoint.Entry, m_curveGeometry.Entry,
                                                                                            false,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                            }
                        }
                    break;

                case ProfileCurveBaseRuleType.ProfileCircularArcRadiusElementRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCircularArcRadiusElementRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Same start-or-end choice, but with the radius entry. SetRadius rebuilds
                        // this rule in the same way.
                        if (StartPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                            {
                            baseRule = new ProfileCircularArcRadiusElementRule(CivilModel, StartPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            m_radius.Entry, ThruPoint.Entry, m_curveGeometry.Entry,
                                                                                            true,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                            }
                        else
                            {
                            baseRule = new ProfileCircularArcRadiusElementRule(CivilModel, EndPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            m_radius.Entry, ThruPoint.Entry, m_curveGeometry.Entry,
                                                                                            false,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                            }
                        }
                    break;

                case ProfileCurveBaseRuleType.ProfileCurveVCParameter2ElementsRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurveVCParameter2ElementsRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Both ends are Tangent. The curve lies between the two reference elements
                        // and its shape comes only from the VC parameter, so no point entry is
                        // passed.
                        baseRule = new ProfileCurveVCParameter2ElementsRule(this.CivilModel, StartPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            EndPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            m_vcParameter.Entry,
                                                                                            m_curveGeometry.Entry,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);

                        }
                    break;
                case ProfileCurveBaseRuleType.ProfileCircularArcRadius2ElementsRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCircularArcRadius2ElementsRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Both ends are Tangent, and the radius entry replaces the VC parameter.
                        baseRule = new ProfileCircularArcRadius2ElementsRule(CivilModel, StartPointConstraint.ReferenceElement as ProfileEntity,
                                                                                    EndPointConstraint.ReferenceElement as ProfileEntity,
                                                                                    m_radius.Entry,
                                                                                    m_curveGeometry.Entry,
                                                                                    pointFactory,
                                                                                    m_constrainedPointFactory);
                        }
                    break;
                case ProfileCurveBaseRuleType.ProfileCurveThroughPoint2ElementsRule:
                    if (baseRule != null)
                        {
                        baseRule = baseRule is ProfileCurveThroughPoint2ElementsRule ? baseRule : null;
                        }
                    if (baseRule == null)
                        {
                        // Both ends are Tangent, and the shape is fixed by passing through the
                        // thru point instead of by a numeric entry.
                        baseRule = new ProfileCurveThroughPoint2ElementsRule(this.CivilModel, StartPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            EndPointConstraint.ReferenceElement as ProfileEntity,
                                                                                            ThruPoint.Entry,
                                                                                            m_curveGeometry.Entry,
                                                                                            pointFactory,
                                                                                            m_constrainedPointFactory);
                        }
                    break;

                default:
                    // Debug.Assert stops only debug builds. A release build returns without
                    // changing the rule.
                    System.Diagnostics.Debug.Assert(false);
                    return;
                }
            // A new definition is built on every call, so each end method set on the previous
            // definition is discarded.
            ProfileCurveArcDefinition definition = new ProfileCurveArcDefinition();
            switch (startPosition)
                {
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    definition.SetStartByDeltaX(m_startDeltaX.Entry);
                    break;
                case ProfileCurveArcDefinitionMethod.Point:
                    // Reads the field rather than the StartPoint property, so the holder must
                    // already exist; the property calls made while building a new base rule above
                    // create it if needed.
                    definition.SetStartByPoint(m_startPoint.Entry);
                    break;
                case ProfileCurveArcDefinitionMethod.TangencyPoint:
                    // The start is fixed by tangency with the start constraint's element instead
                    // of by a point. GetStartPositionMethod picks this when the start constraint
                    // is sliding.
                    definition.SetStartByElementTangency(StartPointConstraint.ReferenceElement as ProfileEntity);
                    break;
                default:
                    System.Diagnostics.Debug.Assert(false);
                    break;
                }

            switch (endPosition)
                {
                case ProfileCurveArcDefinitionMethod.Point:
                    // The end falls back to the thru point entry when no end point holder was ever
                    // created.
                    if (m_endPoint == null)
                        {
                        definition.SetEndByPoint(m_thruPoint.Entry);
                        }
                    else
                        {
                        definition.SetEndByPoint(m_endPoint.Entry);
                        }
                    break;
                case ProfileCurveArcDefinitionMethod.Length:
                    // The signed entry keeps the direction: a negative length runs the curve in
                    // the opposite horizontal direction from the start.
                    definition.SetEndByLength(m_signedProjectedLength.Entry);
                    break;
                case ProfileCurveArcDefinitionMethod.TangencyPoint:
                    definition.SetEndByElementTangency(EndPointConstraint.ReferenceElement as ProfileEntity);
                    break;
                case ProfileCurveArcDefinitionMethod.DeltaX:
                    definition.SetEndByDeltaX(m_endDeltaX.Entry);
                    break;
                }

            // A rule is created only the first time, using m_factory. After that, the base rule is
            // replaced only when it is a different object, and the arc definition is always
            // replaced.
            if (CurrentRule == null)
                {
                CurrentRule = new ProfileCurveRule(this.CivilModel, baseRule, definition, m_factory);
                }
            else
                {
                if(baseRule != CurrentRule.CurveBaseRule)
                {
                    CurrentRule.SetProfileCurveBaseRule(baseRule);
                }
                CurrentRule.SetArcDefinition(definition);
                }
            }

        /// <summary>
        /// Priority order for thru-point placement: both ends Tangent, then one end Tangent, then
        /// an active VC parameter (parabola) or radius (arc), then an active start slope, end slope
        /// or signed length, and finally three points. For example, with no Tangent ends,
        /// ArcOfCircle geometry, a passive radius and an active start slope, the result is the
        /// start-slope rule.
        /// </summary>
        private ProfileCurveBaseRuleType GetProfileCurveBaseRuleType()
            {
            ProfileCurveBaseRuleType type = ProfileCurveBaseRuleType.ProfileCurve3ThroughPointsRule;

            switch (Method)
                {
                // The VPI rule is the default here, but an active start slope, then an active end
                // slope, then an active VC parameter or radius matching the geometry replaces it.
                // End constraints are not consulted for this placement.
                case PlacementMethod.StartPointEndPointVpiPoint:
                    type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsVPIRule;
                    if (m_startSlope.IsPassive == false)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsStartSlopeRule;
                        }
                    else if (m_endSlope.IsPassive == false)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsEndSlopeRule;
                        }
                    else if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.Parabola && !m_vcParameter.IsPassive)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsVCParameterRule;
                        }
                    else if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.ArcOfCircle && !m_radius.IsPassive)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCircularArcThroughPointsRadiusRule;
                        }
                    break;
                case PlacementMethod.StartPointEndPointThruPoint:
                    // Only the Tangent method counts here. A TangentPoint constraint, which
                    // UpdateConstraints handles, takes the non-Tangent branches below.
                    if (StartPointConstraintMethod == ConstructionConstraintMethod.Tangent &&
                        EndPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                        {
                        if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.Parabola && !m_vcParameter.IsPassive)
                            {
                            type = ProfileCurveBaseRuleType.ProfileCurveVCParameter2ElementsRule;
                            }
                        else if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.ArcOfCircle && !m_radius.IsPassive)
                            {
                            type = ProfileCurveBaseRuleType.ProfileCircularArcRadius2ElementsRule;
                            }
                        else
                            {
                            type = ProfileCurveBaseRuleType.ProfileCurveThroughPoint2ElementsRule;
                            }
                        }
                    else if (StartPointConstraintMethod == ConstructionConstraintMethod.Tangent ||
                        EndPointConstraintMethod == ConstructionConstraintMethod.Tangent)
                        {
                        // Exactly one Tangent end picks a single-element rule. Matching geometry
                        // with an active VC parameter or radius chooses which one; otherwise the
                        // curve is fixed by the thru point.
                        if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.Parabola && !m_vcParameter.IsPassive)
                            {
                            type = ProfileCurveBaseRuleType.ProfileCurveVCParameterElementRule;
                            }
                        else if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.ArcOfCircle && !m_radius.IsPassive)
                            {
                            type = ProfileCurveBaseRuleType.ProfileCircularArcRadiusElementRule;
                            }
                        else
                            {
                            type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsElementRule;
                            }
                        }
                    else if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.Parabola && !m_vcParameter.IsPassive)
                        {
                        // With no Tangent ends, the geometry-specific numeric entries win over the
                        // slopes, so an active VC parameter under Parabola is preferred even if a
                        // slope is also active.
                        type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsVCParameterRule;
                        }
                    else if (m_curveGeometry.Entry.Value == ProfileCurveGeometry.ArcOfCircle && !m_radius.IsPassive)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCircularArcThroughPointsRadiusRule;
                        }
                    else if (!m_startSlope.IsPassive)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsStartSlopeRule;
                        }
                    else if (!m_endSlope.IsPassive)
                        {
                        type = ProfileCurveBaseRuleType.ProfileCurve2ThroughPointsEndSlopeRule;
                        }
                    else if (!m_signedProjectedLength.IsPassive)
                        {
                        // An active signed length with nothing else active selects the high/low
                        // rule even under thru-point placement, because the length can then pin
                        // the far end.
                        type = ProfileCurveBaseRuleType.ProfileCurveHighLowPointRule;
                        }
                    else
                        {
                        type = ProfileCurveBaseRuleType.ProfileCurve3ThroughPointsRule;
                        }
                    break;
                case PlacementMethod.HighLowPointEndPoint:
                    // High/low placement always uses the high/low rule, whatever the constraints
                    // or active entries are.
                    type = ProfileCurveBaseRuleType.ProfileCurveHighLowPointRule;
                    break;
                default:
                    // Debug builds assert; otherwise the three-points type assigned at the start
                    // is returned.
                    System.Diagnostics.Debug.Assert(false);
                    break;
                }
            return type;
            }

        /// <summary>
        /// Returns true unconditionally, whatever the current entries are.
        /// </summary>
        public bool IsSolutionCalculable()
            {
            return true;
            }

        /// <summary>
        /// Under either start/end placement, a sliding start constraint pins the start by tangency;
        /// every other case pins it by a point. When no constraint was set, the check runs on the
        /// unstored default that StartPointConstraint returns.
        /// </summary>
        public ProfileCurveArcDefinitionMethod GetStartPositionMethod()
            {
            ProfileCurveArcDefinitionMethod startMethod = ProfileCurveArcDefinitionMethod.Point;
            switch (Method)
                {
                case PlacementMethod.StartPointEndPointThruPoint:
                case PlacementMethod.StartPointEndPointVpiPoint:
                    if (StartPointConstraint.IsASlidingPointConstraint)
                        return ProfileCurveArcDefinitionMethod.TangencyPoint;
                    else
                        startMethod = ProfileCurveArcDefinitionMethod.Point;
                    break;

                case PlacementMethod.HighLowPointEndPoint:
                    startMethod = ProfileCurveArcDefinitionMethod.Point;
                    break;
                default:
                    startMethod = ProfileCurveArcDefinitionMethod.Point;
                    break;
                }

            return startMethod;
            }

        /// <summary>
        /// Under either start/end placement the order is: sliding end constraint, then an active
        /// end delta X, then an active signed length, then a point. High/low placement never ends
        /// at a point. For example, with delta X passive it returns Length, so the high/low rule's
        /// far end comes from m_signedProjectedLength.
        /// </summary>
        public ProfileCurveArcDefinitionMethod GetEndPositionMethod()
            {
            ProfileCurveArcDefinitionMethod endMethod = ProfileCurveArcDefinitionMethod.Point;
            switch (Method)
                {
                case PlacementMethod.StartPointEndPointThruPoint:
                case PlacementMethod.StartPointEndPointVpiPoint:
                    if (EndPointConstraint.IsASlidingPointConstraint)
                        return ProfileCurveArcDefinitionMethod.TangencyPoint;
                    else if (EndDeltaX.IsPassive == false)
                        endMethod = ProfileCurveArcDefinitionMethod.DeltaX;
                    else if (SignedProjectedLength.IsPassive == false)
                        endMethod = ProfileCurveArcDefinitionMethod.Length;
                    else
                        endMethod = ProfileCurveArcDefinitionMethod.Point;
                    break;
                case PlacementMethod.HighLowPointEndPoint:
                    if (EndDeltaX.IsPassive == false)
                        endMethod = ProfileCurveArcDefinitionMethod.DeltaX;
                    else
                        endMethod = ProfileCurveArcDefinitionMethod.Length;
                    break;
                default:
                    endMethod = ProfileCurveArcDefinitionMethod.Point;
                    break;
                }

            return endMethod;
            }

        #endregion Private Methods

        /// <summary>
        /// Copies entries out of CurrentRule, which must be non-null, building holders from
        /// ShallowCopy of the rule's entries. Only the entries the base rule and arc definition use
        /// are set. Holders left untouched keep their earlier value, or are filled later by
        /// InitializeNullEntries.
        /// </summary>
        private void SetEntries()
            {
            // The base rule is recorded first, so UpdateEntries can later tell whether the rule
            // was given a different one.
            m_subRule = CurrentRule.CurveBaseRule;
            ProfileCurve2ThroughPointsRule twoPointsRule = CurrentRule.CurveBaseRule as ProfileCurve2ThroughPointsRule;
            ProfileCurveArcDefinition definition;
            if (twoPointsRule != null)
                {
                if (twoPointsRule is ProfileCurve2ThroughPointsElementRule)
                    {
                    // The rule's StartPointConstraint flag says which end is tangent to the
                    // reference element. A true flag copies the end point and rebuilds a Tangent
                    // start constraint; a false flag copies the start point and a Tangent end
                    // constraint. This mirrors the flag UpdateRule passes when it builds this
                    // rule.
                    if ((twoPointsRule as ProfileCurve2ThroughPointsElementRule).StartPointConstraint)
                        {
                        m_endPoint = PointEntryHolder.CreateFromShallowCopy(twoPointsRule.EndPoint, this);
                        m_startPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, (twoPointsRule as ProfileCurve2ThroughPointsElementRule).ReferencedElement);
                        }
                    else
                        {
                        m_startPoint = PointEntryHolder.CreateFromShallowCopy(twoPointsRule.StartPoint, this);
                        m_endPointConstraint = new ConstructionConstraint(ConstructionConstraintMethod.Tangent, (twoPointsRule as ProfileCurve2ThroughPointsElementRule).ReferencedElement);

                        }
                    // Both orientations define the curve through the thru point, so it is copied
                    // either way.
                    m_thruPoint = PointEntryHolder.CreateFromShallowCopy(((twoPointsRule as ProfileCurve2ThroughPointsElementRule).ThruPoint), this);
                    }
                else
                    {
                    // Every other two-points rule has explicit start and end points, so both are
                    // copied before the rule-specific entry.
                    m_startPoint = PointEntryHolder.CreateFromShallowCopy(twoPointsRule.StartPoint, this);
                    m_endPoint = PointEntryHolder.CreateFromShallowCopy(twoPointsRule.EndPoint, this);
                    if (twoPointsRule is ProfileCurve2ThroughPointsVCParameterRule)
                        {
                        m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>((VerticalCurveParameterEntry)(twoPointsRule as ProfileCurve2ThroughPointsVCParameterRule).VCParameter.ShallowCopy());
                        // The sag/crest option is replaced only when the rule carries one.
                        // Otherwise InitializeNullEntries supplies Sag.
                        if ((twoPointsRule as ProfileCurve2ThroughPointsVCParameterRule).SolutionSelect != null)
                            {
                            m_solutionSelect = new OptionEntryHolder<OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>>((twoPointsRule as ProfileCurve2ThroughPointsVCParameterRule).SolutionSelect);
                            }
                        }
                    else if (twoPointsRule is ProfileCircularArcThroughPointsRadiusRule)
                        {
                        m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)(twoPointsRule as ProfileCircularArcThroughPointsRadiusRule).Radius.ShallowCopy());
                        if ((twoPointsRule as ProfileCircularArcThroughPointsRadiusRule).SolutionSelect != null)
                            {
                            m_solutionSelect = new OptionEntryHolder<OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>>((twoPointsRule as ProfileCircularArcThroughPointsRadiusRule).SolutionSelect);
                            }
                        }
                    else if (twoPointsRule is ProfileCurve2ThroughPointsStartSlopeRule)
                        {
                        m_startSlope = new EntryHolder<SlopeEntry>((SlopeEntry)(twoPointsRule as ProfileCurve2ThroughPointsStartSlopeRule).Slope.ShallowCopy());
                        }
                    else if (twoPointsRule is ProfileCurve2ThroughPointsEndSlopeRule)
                        {
                        m_endSlope = new EntryHolder<SlopeEntry>((SlopeEntry)(twoPointsRule as ProfileCurve2ThroughPointsEndSlopeRule).Slope.ShallowCopy());
                        }
                    else if (twoPointsRule is ProfileCurve3ThroughPointsRule)
                        {
                        m_thruPoint = PointEntryHolder.CreateFromShallowCopy((twoPointsRule as ProfileCurve3ThroughPointsRule).ThruPoint, this);
                        }
                    else if (twoPointsRule is ProfileCurve2ThroughPointsVPIRule)
                        {
                        m_vpiPoint = PointEntryHolder.CreateFromShallowCopy((twoPointsRule as ProfileCurve2ThroughPointsVPIRule).VpiPoint, this);
                        }
                    else if (twoPointsRule is ProfileCurve2ThroughPointsElementRule)
                        {
                        m_thruPoint = PointEntryHolder.CreateFromShallowCopy((twoPointsRule as ProfileCurve2ThroughPointsElementRule).ThruPoint, this);
                        }
                    }
                }
            else if (CurrentRule.CurveBaseRule is ProfileCurveHighLowPointRule)
                {
                // Only the high/low point comes from the base rule. The start point is taken from
                // the arc definition below, because its start method is Point.
                ProfileCurveHighLowPointRule highLowPointRule = CurrentRule.CurveBaseRule as ProfileCurveHighLowPointRule;
                if (highLowPointRule != null)
                    {
                    m_highLowPoint = PointEntryHolder.CreateFromShallowCopy(highLowPointRule.HighLowPoint, this);
                    }
                }
            else if (CurrentRule.CurveBaseRule is ProfileCurveVCParameterElementRule)
                {
                // Only the VC parameter is copied. This branch restores no end constraint and no
                // points, so those come from the arc definition or from InitializeNullEntries.
                ProfileCurveVCParameterElementRule vcParameterRule = CurrentRule.CurveBaseRule as ProfileCurveVCParameterElementRule;
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>((VerticalCurveParameterEntry)vcParameterRule.VCParameter.ShallowCopy());

                }
            else if (CurrentRule.CurveBaseRule is ProfileCircularArcRadiusElementRule)
                {
                // As in the VC parameter element branch, only the radius is copied from the rule.
                ProfileCircularArcRadiusElementRule vcParameterRule = CurrentRule.CurveBaseRule as ProfileCircularArcRadiusElementRule;
                m_radius = new EntryHolder<RadiusEntry>((RadiusEntry)vcParameterRule.Radius.ShallowCopy());
                }

            // The arc definition supplies the length or delta X that pins the end. For example, a
            // Length end of -25 gives a signed projected length of -25 and a projected length of
            // 25.
            definition = CurrentRule.GetArcDefinition();
            if (definition.EndMethod == ProfileCurveArcDefinitionMethod.Length)
                {
                m_signedProjectedLength = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)definition.EndEntry.ShallowCopy());
                m_projectedLength = new EntryHolder<DistanceEntry>(new DistanceEntry(Math.Abs(m_signedProjectedLength.Entry.Value)));
                }

            if (definition.EndMethod == ProfileCurveArcDefinitionMethod.DeltaX)
            {
                m_endDeltaX = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)definition.EndEntry.ShallowCopy());
            }

            // Points from the arc definition are used only when the base rule did not already
            // supply them.
            if (definition.StartMethod == ProfileCurveArcDefinitionMethod.Point)
                {
                if (m_startPoint == null)
                    m_startPoint = PointEntryHolder.CreateFromShallowCopy((PointEntry)definition.StartEntry, this);
                }
            if (definition.EndMethod == ProfileCurveArcDefinitionMethod.Point)
                {
                if (m_endPoint == null)
                    m_endPoint = PointEntryHolder.CreateFromShallowCopy((PointEntry)definition.EndEntry, this);
                }
            }


        #region Private Methods
        //--------------------------------------------------------------------
        // Private Methods
        //--------------------------------------------------------------------

        private void InitializeNullEntries()
            {
            // Every holder is filled only when null, so entries copied by SetEntries are never
            // overwritten. The defaults are thru-point placement, parabola geometry, zero values
            // and Sag.
            if (m_placementMethod == null)
                {
                m_placementMethod = new OptionEntryHolder<OptionEntry<PlacementMethod>>(new OptionEntry<PlacementMethod>(PlacementMethod.StartPointEndPointThruPoint));
                }
            if (m_curveGeometry == null)
                {
                m_curveGeometry = new OptionEntryHolder<OptionEntry<ProfileCurveGeometry>>(new OptionEntry<ProfileCurveGeometry>(ProfileCurveGeometry.Parabola));
                }

            if (m_vcParameter == null)
                {
                m_vcParameter = new EntryHolder<VerticalCurveParameterEntry>(new VerticalCurveParameterEntry(0, 0));
                }
            if (m_radius == null)
                {
                m_radius = new EntryHolder<RadiusEntry>(new RadiusEntry(0));
                }
            if (m_projectedLength == null)
                {
                m_projectedLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
                }
            if (m_signedProjectedLength == null)
                {
                m_signedProjectedLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0));
                }
            if (m_startDeltaX == null)
            {
                m_startDeltaX = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0));
            }
            if (m_endDeltaX == null)
            {
                m_endDeltaX = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0));
            }
            if (m_startSlope == null)
                {
                m_startSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0));
                }
            if (m_endSlope == null)
                {
                m_endSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0));
                }
            if (m_solutionSelect == null)
                {
                m_solutionSelect = new OptionEntryHolder<OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>>(new OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>(ProfileCurve2ThroughPointsRule.SolutionSelection.Sag));
                }

            ProfileEntity pce = TargetProfileCurveEntity;
            // Points are seeded only when the rule has a target entity. A controller built without
            // a rule leaves them to the lazy properties.
            if (pce != null)
                {
                ProfileElement pc = pce.BaseGeometry as ProfileElement;

                if (pc != null)
                    {
                    // A negative signed length swaps the curve ends. For example, with a signed
                    // length of -10, the start point is seeded from the curve's end point and the
                    // end point from its start.
                    PointEntryHolder.CreateIfUndefined(ref m_startPoint, ((m_signedProjectedLength.Entry.Value < 0) ? pc.EndPoint.Coordinates : pc.StartPoint.Coordinates), this);
                    PointEntryHolder.CreateIfUndefined(ref m_endPoint, ((m_signedProjectedLength.Entry.Value < 0) ? pc.StartPoint.Coordinates : pc.EndPoint.Coordinates), this);

                    // The default thru point lies halfway along the curve's length, with zero
                    // offset.
                    PointEntryHolder.CreateIfUndefined(ref m_thruPoint, pc.GetPointAtDistanceOffset(pc.Length / 2.0, 0).Coordinates, this);
                    }

                // A VPI point is taken only from a parabola or a circular arc. For any other
                // geometry, or for a target without a ProfileElement, the holder is created at the
                // zero point.
                DPoint3d vipPoint = DPoint3d.Zero;
                if (pc != null)
                    {
                    ProfileParabola parabl = pc as ProfileParabola;
                    if (parabl != null)
                        {
                        vipPoint = parabl.VPIPoint;
                        }
                    else
                        {
                        ProfileCircularArc arc = pc as ProfileCircularArc;
                        if (arc != null)
                            {
                            vipPoint = arc.VPIPoint;
                            }
                        }
                    }
                PointEntryHolder.CreateIfUndefined(ref m_vpiPoint, vipPoint, this);

                // For a parabola the high/low point is its summit. For an arc it is the point on
                // the arc above the center's X; any other case gets the zero point.
                DPoint3d lhPoint = DPoint3d.Zero;
                if (pc != null)
                    {
                    ProfileParabola parabl = pc as ProfileParabola;
                    if (parabl != null)
                        {
                        lhPoint = parabl.SummitPoint.Coordinates;
                        }
                    else
                        {
                        ProfileCircularArc arc = pc as ProfileCircularArc;
                        if (arc != null)
                            {
                            lhPoint = new DPoint3d(arc.CenterPoint.X, arc.GetYAtX(arc.CenterPoint.X));
                            }
                        }
                    }
                PointEntryHolder.CreateIfUndefined(ref m_highLowPoint, lhPoint, this);

                }
            }

        /// <summary>
        /// Clears every entry holder except the curve geometry option, and it leaves the
        /// constraints alone. Running InitializeNullEntries afterwards brings back defaults.
        /// </summary>
        private void NullEntries()
            {
            m_placementMethod = null;
            m_vcParameter = null;
            m_radius = null;
            m_projectedLength = null;
            m_signedProjectedLength = null;
            m_startDeltaX = null;
            m_endDeltaX = null;
            m_startSlope = null;
            m_endSlope = null;

            m_startPoint = null;
            m_endPoint = null;
            m_thruPoint = null;
            m_vpiPoint = null;
            m_highLowPoint = null;

            m_solutionSelect = null;
            }

        /// <summary>
        /// Marks every entry passive, then reactivates the entries that drive the current base rule
        /// and arc definition, and finally recomputes the passive ones from the curve. For example,
        /// a start-slope rule with a Point end leaves the start slope, start point, end point and
        /// solution selection active. It does nothing when there is no valid target curve.
        /// </summary>
        private void SetPassiveEntries()
            {
            ProfileElement pc = TargetProfileCurve;
            if (pc == null)
                {
                return;
                }

            // The base rule is recorded again, so an UpdateEntries that follows a post-rule setter
            // sees the entries as already synchronised.
            m_subRule = CurrentRule.CurveBaseRule;
            m_vcParameter.IsPassive = true;
            m_radius.IsPassive = true;
            m_projectedLength.IsPassive = true;
            m_curveGeometry.IsPassive = true;
            m_endSlope.IsPassive = true;
            m_startSlope.IsPassive = true;
            m_startDeltaX.IsPassive = true;
            m_endDeltaX.IsPassive = true;

            // Point holders may be null, so each is guarded here. The reactivation steps below
            // assume the points that the matching rule uses exist.
            if (m_startPoint != null) m_startPoint.IsPassive = true;
            if (m_endPoint != null) m_endPoint.IsPassive = true;
            if (m_thruPoint != null) m_thruPoint.IsPassive = true;
            if (m_vpiPoint != null) m_vpiPoint.IsPassive = true;
            if (m_highLowPoint != null) m_highLowPoint.IsPassive = true;

            if (m_subRule is ProfileCurveHighLowPointRule)
                {
                m_highLowPoint.IsPassive = false;
                }

            ProfileCurve2ThroughPointsRule twoPointsRule = m_subRule as ProfileCurve2ThroughPointsRule;
            if (twoPointsRule != null)
                {
                // The first matching subclass wins. Any other two-points rule makes the thru point
                // active instead of a numeric entry.
                if (twoPointsRule is ProfileCurve2ThroughPointsVCParameterRule)
                    m_vcParameter.IsPassive = false;
                else if (twoPointsRule is ProfileCircularArcThroughPointsRadiusRule)
                    m_radius.IsPassive = false;
                else if (twoPointsRule is ProfileCurve2ThroughPointsStartSlopeRule)
                    m_startSlope.IsPassive = false;
                else if (twoPointsRule is ProfileCurve2ThroughPointsEndSlopeRule)
                    m_endSlope.IsPassive = false;
                else
                    m_thruPoint.IsPassive = false;
                }

            // The radius-element rule is driven by its radius, so the radius is reactivated even
            // though this rule is not handled in the two-points branch.
            if (m_subRule is ProfileCircularArcRadiusElementRule)
            {
                m_radius.IsPassive = false;
            }

            if (m_subRule is ProfileCurve3ThroughPointsRule)
                {
                m_thruPoint.IsPassive = false;
                }

            if (m_subRule is ProfileCurve2ThroughPointsElementRule)
                {
                m_thruPoint.IsPassive = false;
                }

            // A Length end makes both the signed and the unsigned length active. Any other end
            // method, delta X included, activates the end point instead.
            if (CurrentRule.GetArcDefinition().EndMethod == ProfileCurveArcDefinitionMethod.Length)
                {
                m_projectedLength.IsPassive = false;
                m_signedProjectedLength.IsPassive = false;
                }
            else
                {
                m_endPoint.IsPassive = false;
                }


            // Whenever a valid curve exists, the start point and the sag/crest choice stay active,
            // whatever the base rule is.
            m_startPoint.IsPassive = false;
            m_solutionSelect.IsPassive = false;

            // Runs last, so it sees the final flags and overwrites only the entries that ended up
            // passive.
            UpdatePassiveEntries();
            }

        /// <summary>
        /// Only the high/low and VPI rules map to their own placements. Every other base rule,
        /// including the tangent-element rules, reads back as StartPointEndPointThruPoint.
        /// </summary>
        private PlacementMethod GetPlacementMethod()
            {
            ProfileCurveBaseRule baseRule = CurrentRule.CurveBaseRule;

            if (baseRule is ProfileCurveHighLowPointRule)
                {
                return PlacementMethod.HighLowPointEndPoint;
                }
            else if (baseRule is ProfileCurve2ThroughPointsVPIRule)
                {
                return PlacementMethod.StartPointEndPointVpiPoint;
                }
            else
                {
                return PlacementMethod.StartPointEndPointThruPoint;
                }
            }

        #endregion Private Methods

        #region Post Rule Methods

        /// <summary>
        /// Acts only when the VC parameter was passive, that is when editing it means switching to
        /// a rule the parameter drives. A high/low rule is rebuilt around a reshaped curve; any
        /// other rule becomes a two-points VC parameter rule. SetPassiveEntries runs in every case.
        /// </summary>
        public void SetVCParameterValue(VerticalCurveParameterEntry val)
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();
            if (m_vcParameter.IsPassive == true)
                {
                ProfileParabola parbl = this.TargetProfileCurve as ProfileParabola;
                ProfileCircularArc arc = this.TargetProfileCurve as ProfileCircularArc;
                if (CurrentRule.CurveBaseRule is ProfileCurveHighLowPointRule)
                    {
                    if (parbl != null)
                        {
                        DPoint3d startPt = parbl.StartPoint.Coordinates;
                        DPoint3d endPt = parbl.EndPoint.Coordinates;
                        DPoint3d vpiPoint = parbl.SummitPoint.Coordinates;
                        // Half-width of the curve, measured horizontally from the start to the
                        // summit; the new parabola spans from -x to +x about the summit.
                        double x = vpiPoint.X - startPt.X;
                        // The coefficient is 1/(2K). For example, K = 50 gives 0.01. It is negated
                        // when the summit lies above the start, so a summit 4 units above the
                        // start gives -0.01, a crest.
                        double c = 1.0 / (2 * val.Value);
                        if (vpiPoint.Y - startPt.Y > 0)
                            {
                            c = -c;
                            }
                        ProfileParabola newParbl = new ProfileParabola(vpiPoint, c, -x, x);
                        // The start and high/low points are read back from the reshaped parabola,
                        // so the high/low rule built below reproduces it.
                        m_startPoint.Entry.Value = newParbl.StartPoint.Coordinates;
                        m_highLowPoint.Entry.Value = newParbl.SummitPoint.Coordinates;
                        }
                    else if (arc != null)
                        {
                        DPoint3d startPt = arc.StartPoint.Coordinates;
                        DPoint3d endPt = arc.EndPoint.Coordinates;
                        DPoint3d centerPt = arc.CenterPoint;
                        double length = arc.RightLength;
                        double radius = arc.Radius;

                        // The center moves so that the top of the circle stays put. For example,
                        // with a center Y of 0, radius 100 and a new value of 150, the center
                        // drops to -50 and the top stays at 100.
                        centerPt.Y = centerPt.Y + radius - val.Value;
                        radius = val.Value;

                        ProfileCircularArc newarc = ProfileCircularArcConstructor.CreateCircularArcByParameters(centerPt, radius, -length, length);
                        m_startPoint.Entry.Value = newarc.StartPoint.Coordinates;
                        m_highLowPoint.Entry.Value = new DPoint3d(newarc.CenterPoint.X, newarc.CenterPoint.Y + newarc.Radius);
                        }
                    // Rebuilt with the existing curve geometry option and the updated start and
                    // high/low point entries.
                    ProfileCurveHighLowPointRule baseRule = new ProfileCurveHighLowPointRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                            m_highLowPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                    CurrentRule.SetProfileCurveBaseRule(baseRule);

                    }
                else
                    {
                    // Defaults to Sag, and switches to Crest when the target radius sign says so:
                    // a negative radius for a parabola, a positive one for an arc.
                    m_solutionSelect.Entry.Value = ProfileCurve2ThroughPointsRule.SolutionSelection.Sag;
                    if (this.CurrentRule.CurveBaseRule.TargetRadius.Distance < 0 && parbl != null)
                        {
                        m_solutionSelect.Entry.Value = ProfileCurve2ThroughPointsRule.SolutionSelection.Crest;
                        }
                    if (this.CurrentRule.CurveBaseRule.TargetRadius.Distance > 0 && arc != null)
                        {
                        m_solutionSelect.Entry.Value = ProfileCurve2ThroughPointsRule.SolutionSelection.Crest;
                        }
                    // Built from the controller's m_vcParameter entry and both end points, not
                    // from val directly.
                    ProfileCurve2ThroughPointsVCParameterRule twoPointsVCParmeterRule =
                                            new ProfileCurve2ThroughPointsVCParameterRule(this.CurrentRule.CurveBaseRule.CivilModel, this.m_startPoint.Entry, m_endPoint.Entry,
                                                                                            m_vcParameter.Entry,
                                                                                            m_solutionSelect.Entry,
                                                                                            this.CurrentRule.CurveBaseRule.CurveGeometry,
                                                                                            pointFactory);
                    CurrentRule.SetProfileCurveBaseRule(twoPointsVCParmeterRule);

                    }
                }
            SetPassiveEntries();
            }

        /// <summary>
        /// Radius counterpart of SetVCParameterValue. It acts only when the radius was passive,
        /// reshapes high/low arcs, and otherwise switches to a radius-driven rule, keeping the
        /// tangent-element form when that was the current rule.
        /// </summary>
        public void SetRadius(RadiusEntry val)
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();

            if (m_radius.IsPassive == true)
                {
                ProfileCircularArc arc = this.TargetProfileCurve as ProfileCircularArc;
                if (CurrentRule.CurveBaseRule is ProfileCurveHighLowPointRule)
                    {
                    if (arc != null)
                        {
                        DPoint3d startPt = arc.StartPoint.Coordinates;
                        DPoint3d endPt = arc.EndPoint.Coordinates;
                        DPoint3d centerPt = arc.CenterPoint;
                        double length = arc.RightLength;
                        double radius = arc.Radius;

                        // Same rule as for the VC parameter: the top of the circle keeps its
                        // height. For example, radius 80 to 60 with center Y 10 moves the center
                        // to 30, and the top stays at 90.
                        centerPt.Y = centerPt.Y + radius - val.Value;
                        radius = val.Value;

                        ProfileCircularArc newarc = ProfileCircularArcConstructor.CreateCircularArcByParameters(centerPt, radius, -length, length);
                        m_startPoint.Entry.Value = newarc.StartPoint.Coordinates;
                        m_highLowPoint.Entry.Value = new DPoint3d(newarc.CenterPoint.X, newarc.CenterPoint.Y + newarc.Radius);
                        }
                    // Stored into the radius entry before the high/low rule is rebuilt, even when
                    // the curve is not an arc.
                    m_radius.Entry.Value = val.Value;
                    ProfileCurveHighLowPointRule baseRule = new ProfileCurveHighLowPointRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                            m_highLowPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                    CurrentRule.SetProfileCurveBaseRule(baseRule);
                    }
                else
                    {
                    m_solutionSelect.Entry.Value = ProfileCurve2ThroughPointsRule.SolutionSelection.Sag;
                    // Only arcs are checked here: a positive target radius selects Crest, and
                    // everything else stays Sag.
                    if (this.CurrentRule.CurveBaseRule.TargetRadius.Distance > 0 && arc != null)
                        {
                        m_solutionSelect.Entry.Value = ProfileCurve2ThroughPointsRule.SolutionSelection.Crest;
                        }
                    // A radius-element rule is rebuilt with the tangent end as the reference, as
                    // in UpdateRule.
                    if(this.CurrentRule.CurveBaseRule is ProfileCircularArcRadiusElementRule)
                    {
                        bool startTangent = StartPointConstraintMethod == ConstructionConstraintMethod.Tangent;
                        ProfileCircularArcRadiusElementRule twoPointsRule = new ProfileCircularArcRadiusElementRule(this.CurrentRule.CurveBaseRule.CivilModel,
                                                                                    (startTangent ? StartPointConstraint.ReferenceElement : EndPointConstraint.ReferenceElement) as ProfileEntity,
                                                                                    m_radius.Entry, ThruPoint.Entry, m_curveGeometry.Entry,
                                                                                    startTangent,
                                                                                    pointFactory,
                                                                                    m_constrainedPointFactory);
                        CurrentRule.SetProfileCurveBaseRule(twoPointsRule);
                    }
                    else
                    {
                        ProfileCircularArcThroughPointsRadiusRule twoPointsRadiusRule =
                                                new ProfileCircularArcThroughPointsRadiusRule(this.CurrentRule.CurveBaseRule.CivilModel, this.m_startPoint.Entry, this.m_endPoint.Entry,
                                                                                                m_radius.Entry,
                                                                                                m_solutionSelect.Entry,
                                                                                                this.CurrentRule.CurveBaseRule.CurveGeometry,
                                                                                                pointFactory);
                        CurrentRule.SetProfileCurveBaseRule(twoPointsRadiusRule);
                    }
                    }
                }
            SetPassiveEntries();
            }

        public void SetStartSlopeValue(SlopeEntry val)
            {
            }

        public void SetEndSlopeValue(SlopeEntry val)
            {
            }

        /// <summary>
        /// Reacts only when the start point was passive. A high/low rule becomes a three-points
        /// rule whose thru point is seeded from the old rule's origin point, and its arc start is
        /// forced to Point. For other base rules, only the flags, the placement method and the
        /// arc-method snapshot are refreshed.
        /// </summary>
        public void SetStartPoint()
            {
            ProfileElement pc = TargetProfileCurve;
            bool wasHighLow = false;
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();
            if (m_startPoint.IsPassive == true)
                {
                if (CurrentRule.CurveBaseRule is ProfileCurveHighLowPointRule)
                    {
                    wasHighLow = true;
                    m_thruPoint.Entry.Value = CurrentRule.CurveBaseRule.TargetOriginPoint.Coordinates;
                    ProfileCurve3ThroughPointsRule newBase = new ProfileCurve3ThroughPointsRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                                            m_endPoint.Entry, m_thruPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                    CurrentRule.SetProfileCurveBaseRule(newBase);


                    }
                // Runs after the base rule swap, so the flags match the three-points rule before
                // the arc definition is adjusted.
                SetPassiveEntries();
                if (wasHighLow)
                    {
                    ProfileCurveArcDefinition definition = CurrentRule.GetArcDefinition();
                    // The arc definition is changed only when the rule was high/low and its start
                    // was not already a point.
                    if (definition.StartMethod != ProfileCurveArcDefinitionMethod.Point)
                        {
                        definition.SetStartByPoint(m_startPoint.Entry);
                        CurrentRule.SetArcDefinition(definition);
                        }
                    }
                this.Method = GetPlacementMethod();
                m_startCurveDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endCurveDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }

        /// <summary>
        /// Like SetStartPoint, a high/low rule becomes a three-points rule. InitializeNullEntries
        /// then fills any holder still missing before the flags are recomputed, and the arc
        /// definition is left as it is.
        /// </summary>
        public void SetEndPoint()
            {
            ProfileElement pc = TargetProfileCurve;

            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();

            if (m_endPoint.IsPassive == true)
                {
                if (CurrentRule.CurveBaseRule is ProfileCurveHighLowPointRule)
                    {
                    m_thruPoint.Entry.Value = CurrentRule.CurveBaseRule.TargetOriginPoint.Coordinates;
                    ProfileCurve3ThroughPointsRule newBase = new ProfileCurve3ThroughPointsRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                                            m_endPoint.Entry, m_thruPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                    CurrentRule.SetProfileCurveBaseRule(newBase);
                    }
                InitializeNullEntries();
                SetPassiveEntries();
                this.Method = GetPlacementMethod();
                m_startCurveDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endCurveDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }

        /// <summary>
        /// Editing a passive thru point always switches to a three-points rule and forces both ends
        /// of the arc definition to points. A length or delta X end is lost as a result.
        /// </summary>
        public void SetThruPoint()
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();
            if (m_thruPoint.IsPassive == true)
                {
                ProfileCurve3ThroughPointsRule newBase = new ProfileCurve3ThroughPointsRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                                        m_endPoint.Entry, m_thruPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                CurrentRule.SetProfileCurveBaseRule(newBase);
                ProfileCurveArcDefinition definition = CurrentRule.GetArcDefinition();
                if (definition.StartMethod != ProfileCurveArcDefinitionMethod.Point)
                    {
                    definition.SetStartByPoint(m_startPoint.Entry);
                    }
                if (definition.EndMethod != ProfileCurveArcDefinitionMethod.Point)
                    {
                    definition.SetEndByPoint(m_endPoint.Entry);
                    }
                CurrentRule.SetArcDefinition(definition);
                SetPassiveEntries();
                this.Method = GetPlacementMethod();
                this.m_startCurveDefinition = CurrentRule.StartArcDefinitionMethod;
                this.m_endCurveDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }

        /// <summary>
        /// Editing a passive VPI point switches to the VPI rule, with both arc ends forced to
        /// points, so GetPlacementMethod then reports VPI placement.
        /// </summary>
        public void SetVpiPoint()
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();
            if (m_vpiPoint.IsPassive == true)
                {
                ProfileCurve2ThroughPointsVPIRule newBase = new ProfileCurve2ThroughPointsVPIRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                                        m_endPoint.Entry, m_vpiPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                CurrentRule.SetProfileCurveBaseRule(newBase);
                ProfileCurveArcDefinition definition = CurrentRule.GetArcDefinition();
                if (definition.StartMethod != ProfileCurveArcDefinitionMethod.Point)
                    {
                    definition.SetStartByPoint(m_startPoint.Entry);
                    }
                if (definition.EndMethod != ProfileCurveArcDefinitionMethod.Point)
                    {
                    definition.SetEndByPoint(m_endPoint.Entry);
                    }
                CurrentRule.SetArcDefinition(definition);
                SetPassiveEntries();
                this.Method = GetPlacementMethod();
                m_startCurveDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endCurveDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }

        /// <summary>
        /// Editing a passive high/low point switches to the high/low rule. Because of the else-if,
        /// a call either forces the start to a point or forces the end to the signed length, never
        /// both; a non-point start takes priority.
        /// </summary>
        public void SetHighLowPoint()
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();
            if (m_highLowPoint.IsPassive == true)
                {
                ProfileCurveHighLowPointRule newBase = new ProfileCurveHighLowPointRule(this.CurrentRule.CurveBaseRule.CivilModel, m_startPoint.Entry,
                                                                        m_highLowPoint.Entry, this.CurrentRule.CurveBaseRule.CurveGeometry, pointFactory);
                CurrentRule.SetProfileCurveBaseRule(newBase);
                ProfileCurveArcDefinition definition = CurrentRule.GetArcDefinition();
                if (definition.StartMethod != ProfileCurveArcDefinitionMethod.Point)
                    {
                    definition.SetStartByPoint(m_startPoint.Entry);
                    }
                else if (definition.EndMethod != ProfileCurveArcDefinitionMethod.Length)
                    {
                    definition.SetEndByLength(m_signedProjectedLength.Entry);
                    }
                CurrentRule.SetArcDefinition(definition);
                SetPassiveEntries();
                this.Method = GetPlacementMethod();
                m_startCurveDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endCurveDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }

        /// <summary>
        /// Turns the unsigned length into a signed one using the sign of the rule's current signed
        /// distance, and treats zero as positive. For example, a current distance of -30 and a new
        /// length of 40 give -40.
        /// </summary>
        public void SetLengthValue(DistanceEntry val)
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();

            double sgnDist = CurrentRule.GetSignedDistance();
            double sgn = (sgnDist == 0) ? 1.0 : sgnDist / Math.Abs(sgnDist);
            m_signedProjectedLength.Entry.Value = val.Value * sgn;
            SetSignedLengthValue(m_signedProjectedLength.Entry);
            }

        /// <summary>
        /// Acts only when the signed length was passive. The start is forced to a point and the end
        /// to the length held in m_signedProjectedLength; the entry passed in is not read.
        /// </summary>
        public void SetSignedLengthValue(SignedDistanceEntry val)
            {
            IPointEntity2dFactory pointFactory = this.m_geometricSpace.GetPointEntity2dFactory();

            if (m_signedProjectedLength.IsPassive == true)
                {
                ProfileCurveArcDefinition definition = CurrentRule.GetArcDefinition();
                if (definition.StartMethod != ProfileCurveArcDefinitionMethod.Point)
                    {
                    definition.SetStartByPoint(m_startPoint.Entry);
                    }
                if (definition.EndMethod != ProfileCurveArcDefinitionMethod.Length)
                    {
                    definition.SetEndByLength(m_signedProjectedLength.Entry);
                    }
                CurrentRule.SetArcDefinition(definition);
                SetPassiveEntries();
                this.Method = GetPlacementMethod();
                m_startCurveDefinition = CurrentRule.StartArcDefinitionMethod;
                m_endCurveDefinition = CurrentRule.EndArcDefinitionMethod;
                }
            }

        /// <summary>
        /// Writes straight to the point element's coordinates without rebuilding the rule. The thru
        /// point holder must already exist.
        /// </summary>
        public void SetInitialThruPoint(DPoint3d pt)
            {
            this.m_thruPoint.PointElement.Coordinates = pt;
            }

        /// <summary>
        /// Same direct write for the VPI point, which must already exist.
        /// </summary>
        public void SetInitialVPIPoint(DPoint3d pt)
            {
            this.m_vpiPoint.PointElement.Coordinates = pt;
            }


        #endregion Post Rule Methods

        #region GeometricRuleController Overrides
        /// <summary>
        /// Updates the control entries for name changed or enhanced rule change
        /// </summary>
        protected override void UpdateEntries()
            {

            // Nothing is reread when no base rule has been recorded yet, or when the recorded base
            // rule is still current. Otherwise the same copy, fill and flag sequence as the rule
            // constructor runs.
            if (m_subRule == null || CurrentRule.CurveBaseRule == m_subRule)
                {
                return;
                }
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
        /// Update only the passive entries for the profile curve.
        /// </summary>
        private void UpdatePassiveEntries()
            {
            // Only SetPassiveEntries calls this, after checking that the target curve exists.
            // Later steps dereference pc without a check.
            ProfileElement pc = TargetProfileCurve;
            ProfileParabola parbl = pc == null ? null : pc as ProfileParabola;
            ProfileCircularArc arc = pc == null ? null : pc as ProfileCircularArc;

            if (parbl != null && m_vcParameter != null && m_vcParameter.IsPassive)
                {
                // The inverse of the formula in SetVCParameterValue: K = 1/(2c). For example, a
                // coefficient of 0.005 gives K = 100.
                m_vcParameter.Entry.SetParameter(new VerticalCurveParameter(1.0 / (2.0 * parbl.Coefficient)));
                }
            if (arc != null)
                {
                if (m_radius != null && m_radius.IsPassive)
                    {
                    m_radius.Entry.SetParameter(new RadiusParameter(arc.Radius));
                    }
                if (m_vcParameter != null && m_vcParameter.IsPassive)
                    {
                    // For a circular arc, the VC parameter shows the arc's radius.
                    m_vcParameter.Entry.SetParameter(new VerticalCurveParameter(arc.Radius));
                    }
                }
            if (m_projectedLength != null && m_projectedLength.IsPassive)
                {
                m_projectedLength.Entry.SetParameter(new DistanceParameter(pc.ProjectedLength));
                }
            if (m_signedProjectedLength != null && m_signedProjectedLength.IsPassive)
                {
                // The signed length comes from the rule, not from the curve, so its sign keeps the
                // direction the arc definition uses.
                m_signedProjectedLength.Entry.SetParameter(new SignedDistanceParameter(CurrentRule.GetSignedDistance()));
                }
            if (m_startSlope != null && m_startSlope.IsPassive)
                {
                // The slopes are evaluated at the X of the curve's own start and end points, even
                // when a negative signed length swaps the point entries below.
                m_startSlope.Entry.SetParameter(new SlopeParameter(pc.GetSlopeAtX(pc.StartPoint.Coordinates.X)));
                }
            if (m_endSlope != null && m_endSlope.IsPassive)
                {
                m_endSlope.Entry.SetParameter(new SlopeParameter(pc.GetSlopeAtX(pc.EndPoint.Coordinates.X)));
                }

            if (m_startPoint != null && m_startPoint.IsPassive)
                {
                // A negative signed length swaps the ends, matching how InitializeNullEntries
                // seeds them.
                if (m_signedProjectedLength.Entry.Value < 0)
                    {
                    m_startPoint.Entry.Value = pc.EndPoint.Coordinates;
                    }
                else
                    {
                    m_startPoint.Entry.Value = pc.StartPoint.Coordinates;
                    }
                }
            if (m_endPoint != null && m_endPoint.IsPassive)
                {
                if (m_signedProjectedLength.Entry.Value < 0)
                    {
                    m_endPoint.Entry.Value = pc.StartPoint.Coordinates;
                    }
                else
                    {
                    m_endPoint.Entry.Value = pc.EndPoint.Coordinates;
                    }
                }
            if (m_thruPoint != null && m_thruPoint.IsPassive)
                {
                // A passive thru point is moved back to the curve's mid-length point each time
                // this runs.
                m_thruPoint.Entry.PointElement.Coordinates = pc.GetPointAtDistanceOffset(pc.Length / 2.0, 0).Coordinates;
                }

            if (m_vpiPoint != null && m_vpiPoint.IsPassive)
                {
                if (parbl != null)
                    {
                    // A parabola and an arc each supply their own VPI. For other geometry the
                    // passive VPI point is left unchanged.
                    m_vpiPoint.Entry.PointElement.Coordinates = parbl.VPIPoint;
                    }
                if (arc != null)
                    {
                    m_vpiPoint.Entry.PointElement.Coordinates = arc.VPIPoint;
                    }
                }
            if (m_highLowPoint != null && m_highLowPoint.IsPassive)
                {
                if (parbl != null)
                    {
                    m_highLowPoint.Entry.PointElement.Coordinates = parbl.SummitPoint.Coordinates;
                    }
                if (arc != null)
                    {
                    // For an arc, the high/low point is the point on the arc at the center's X,
                    // the same point InitializeNullEntries seeds.
                    m_highLowPoint.Entry.PointElement.Coordinates = new DPoint3d(arc.CenterPoint.X, arc.GetYAtX(arc.CenterPoint.X));
                    }
                }
            }

        #endregion

        #region Implement of IRuleControler Interface

        /// <summary>
        /// Returns the space held by the controller, which the constructor, Install and
        /// SetLongSectionSpace may each have replaced.
        /// </summary>
        public override GeometricSpace GeometricSpace
            {
            get { return m_geometricSpace; }
            }
        #endregion Implement of IRuleControler Interface
        }
    }
