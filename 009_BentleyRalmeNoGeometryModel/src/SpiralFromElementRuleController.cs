/*
 * Holds the editable and derived values for a rule that builds a spiral off an existing back
 * element, and moves them between that rule and the entry holders an editor binds to. A controller
 * made from an existing rule copies the rule's values into holders, fills any gaps with defaults,
 * and then computes read-only values such as total length, tangent and deflection from the rule's
 * target geometry. A controller made with no rule holds only defaults; Install must supply the
 * plan space and factories before UpdateRule can create the rule from the current holders. After
 * that, UpdateRule and the Set...Value methods push holder entries into the rule, mostly where the
 * rule still lacks a value, and UpdateEntries rebuilds the holders from the rule.
 */
using System;
using System.Linq;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using ECObject = Bentley.RalmeNo.Model.Entry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The back offset, back element, transition method and spiral holders, and truncate option
    /// used here come from the base BackTransitionRuleControler.
    /// </summary>
    public class SpiralFromElementRuleController : BackTransitionRuleControler<SpiralFromElementRule>
    {
        #region Entries
        /// <summary>
        /// Holds the back spiral choice as a SpiralTransitionDefinition. UpdateRule maps it to a
        /// TransitionDefinitionMethod and writes that into BackTransitionDefinitionMethod, so this
        /// holder, not that one, decides the method sent to the rule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> m_backSpiralTransitionDefinition;
        private EntryHolder<RadiusEntry> m_radius;
        private EntryHolder<DistanceEntry> m_arcLength;

        private PointEntryHolder m_endPoint;
        private PointEntryHolder m_startPoint;

        /// <summary>
        /// Derived values: InitializeNullEntries resets total length, tangents, deflections and
        /// start direction to zero, and UpdatePassiveEntries replaces some of them from the target
        /// geometry.
        /// </summary>
        private EntryHolder<DistanceEntry> m_totalLength;
        private EntryHolder<AngleEntry> m_arcSweepAngle;
        private EntryHolder<DistanceEntry> m_arcTangent;
        private EntryHolder<DistanceEntry> m_totalTangent;
        private EntryHolder<AngleEntry> m_arcDeflection;
        private EntryHolder<AngleEntry> m_totalDeflection;
        private EntryHolder<DirectionEntry> m_startDirection;
        private EntryHolder<DirectionEntry> m_endDirection;
        private OptionEntryHolder<OptionEntry<Hand>> m_hand;
        /// <summary>
        /// Starts false. Only the default constructor replaces it with a true entry, and no code
        /// here reads the rule's value, so a controller built from an existing rule reports false
        /// until IsForward is assigned.
        /// </summary>
        private BoolEntryHolder m_isForward = new BoolEntryHolder(new BoolEntry(false));
        #endregion // Entries

        #region constructors
        /// <summary>
        /// To Create a Spiral from Element Rule with default values.
        /// </summary>
        public SpiralFromElementRuleController()
            : base()
        {
            // With no rule yet, radius and back offset start at 0, hand at Left and truncate
            // option at None.
            InitializeNullEntries();
            // Passive states are not computed on this path; SetPassiveEntries dereferences
            // CurrentRule without a null check.
            SetEntries1();
        }

        /// <summary>
        /// To Create a Spiral from Element Rule from an Existing Spiral from Element Rule.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="spiralFromElementRule"></param>
        public SpiralFromElementRuleController(IObjectTracker objectSpace, SpiralFromElementRule spiralFromElementRule, SpiralType defaultSpiralType)
            : base(objectSpace, spiralFromElementRule, defaultSpiralType)
        {
            // The finally block fills every holder SetEntries left null, even if copying from the
            // rule throws. If it does throw, m_backElement is never assigned, because that
            // assignment comes after SetEntries.
            try
            {
                m_geometricSpace = spiralFromElementRule.TargetTwoDSpace;
                this.SetEntries();
                // Must be set before SetPassiveEntries below, since UpdatePassiveEntries projects
                // the start point onto this element whenever the rule has a back transition.
                this.m_backElement = spiralFromElementRule.BackElement;
            }
            finally
            {
                this.InitializeNullEntries();
            }

            // The spiral choice is derived from the rule's method, and any method other than the
            // five spiral ones maps to Length. So a rule whose method is None is written back as
            // SpiralLength by the next UpdateRule.
            m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(this.GetSpiralTransitionGeometry(BackTransitionDefinitionMethod.Entry.Value)));
            m_backSpiralTransitionDefinition.IsPassive = false;
            SetPassiveEntries();
        }

        /// <summary>
        /// Must run before UpdateRule on a controller without a rule, because creating the rule
        /// needs m_factory and m_constrainedPointFactory. It also replaces any geometric space
        /// taken from the rule.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, TwoDSpace planSpace, ILinearEntity2dFactory factory)
        {
            base.InstallInternal(objectSpace, civilModel);
            m_factory = factory;
            m_geometricSpace = planSpace;
            m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
        }

        #endregion // constructors

        #region Properties

        public EntryHolder<RadiusEntry> Radius
        {
            get { return m_radius; }
        }
        public EntryHolder<DistanceEntry> ArcLength
        {
            get { return m_arcLength; }
        }

        /// <summary>
        /// SetHandValue writes this holder, and UpdatePassiveEntries may overwrite it from a spiral
        /// fillet's sweep angle while the holder is passive.
        /// </summary>
        public OptionEntryHolder<OptionEntry<Hand>> Handd
        {
            get { return m_hand; }
        }

        /// <summary>
        /// BoolEntry for whether Spiral Forward or Reverse.
        /// </summary>
        public BoolEntryHolder IsForward
        {
            get { return m_isForward; }
            set { m_isForward = value; }
        }

        #region Points

        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        public PointEntryHolder StartPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }


        #endregion // Points

        #region Passive Properties

        public EntryHolder<DistanceEntry> TotalLength { get { return m_totalLength; } }

        public EntryHolder<AngleEntry> ArcSweepAngle { get { return m_arcSweepAngle; } }

        public EntryHolder<DistanceEntry> ArcTangent { get { return m_arcTangent; } }

        public EntryHolder<DistanceEntry> TotalTangent { get { return m_totalTangent; } }

        public EntryHolder<AngleEntry> ArcDeflection { get { return m_arcDeflection; } }

        public EntryHolder<AngleEntry> TotalDeflection { get { return m_totalDeflection; } }

        public EntryHolder<DirectionEntry> StartDirection { get { return m_startDirection; } }

        public EntryHolder<DirectionEntry> EndDirection { get { return m_endDirection; } }

        /// <summary>
        /// True only for the five Spiral methods; the curve methods and None give false.
        /// </summary>
        public bool IsBackSpiral
        {
            get { return IsSpiralBasedTransition(BackTransitionDefinitionMethod.Entry.Value); }
        }
        #endregion // Passive Properties

        #region Point Constraints

        /// <summary>
        /// Sets the <see cref="ConstructionConstraint"/> which specifies the end point constraint.
        /// </summary>
        /// <param name="pointConstraint">Either a <see cref="ConstructionConstraint"/> or a null object which specifies unconstrained.</param>
        public void SetEndPointConstraint(ConstructionConstraint pointConstraint)
        {
            this.m_endPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Sets the <see cref="ConstructionConstraint"/> which specifies the start point constraint.
        /// </summary>
        /// <param name="pointConstraint">Either a <see cref="ConstructionConstraint"/> or a null object which specifies unconstrained.</param>
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            this.m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// With no constraint set, the method reads as Point; StartPointConstraintMethod follows
        /// the same rule.
        /// </summary>
        public ConstructionConstraintMethod EndPointConstraintMethod
        {
            get
            {
                if (null == this.m_endPointConstraint)
                    return ConstructionConstraintMethod.Point;
                else
                    return this.m_endPointConstraint.Method;
            }
        }

        public ConstructionConstraintMethod StartPointConstraintMethod
        {
            get
            {
                if (null == this.m_startPointConstraint)
                    return ConstructionConstraintMethod.Point;
                else
                    return this.m_startPointConstraint.Method;
            }
        }

        /// <summary>
        /// When no constraint is set, each read returns a new ConstructionConstraint that is not
        /// stored, so changes made to it are not kept by the controller.
        /// </summary>
        public ConstructionConstraint EndPointConstraint
        {
            get
            {
                if (null == this.m_endPointConstraint)
                    return new ConstructionConstraint();
                else
                    return this.m_endPointConstraint;
            }
        }

        public ConstructionConstraint StartPointConstraint
        {
            get
            {
                if (null == this.m_startPointConstraint)
                    return new ConstructionConstraint();
                else
                    return this.m_startPointConstraint;
            }
        }
        #endregion // Point Constraints

        #endregion // Properties

        #region Value modifiers
        /// <summary>
        /// The rule takes the controller's radius holder entry only while the rule has no radius;
        /// once it has one, this call leaves it unchanged. The arc length, arc sweep angle and end
        /// direction setters follow the same pattern.
        /// </summary>
        public void SetRadiusValue(RadiusEntry val)
        {
            if (this.CurrentRule.Radius == null)
            {
                this.CurrentRule.SetRadius(this.m_radius.Entry);
            }
        }

        public void SetArcLengthValue(DistanceEntry val)
        {
            if (this.CurrentRule.ArcLength == null)
            {
                this.CurrentRule.SetArcLength(this.m_arcLength.Entry);
            }
        }

        /// <summary>
        /// -1 selects Left and 1 selects Right. Any other value keeps the current hand, but the
        /// hand entry is still passed to the rule on every call.
        /// </summary>
        public void SetHandValue(int val)
        {
            switch (val)
            {
                case -1:
                    m_hand.Entry.Value = Hand.Left;
                    break;
                case 1:
                    m_hand.Entry.Value = Hand.Right;
                    break;
            }
            this.CurrentRule.SetHand(this.m_hand.Entry);
        }

        public void SetArcSweepAngleValue(AngleEntry val)
        {
            if (this.CurrentRule.ArcSweepAngle == null)
            {
                this.CurrentRule.SetArcSweepAngle(this.m_arcSweepAngle.Entry);
            }
        }

        public void SetBackOffsetValue(OffsetEntry val)
        {
        }

        public void SetEndDirectionValue(DirectionEntry value)
        {
            if (null == this.CurrentRule.EndDirection)
                this.CurrentRule.SetEndDirection(this.m_endDirection.Entry);
        }

        #region Points

        public void SetEndPoint()
        {
            if (null == this.CurrentRule.EndPoint)
                this.CurrentRule.SetEndPoint(this.m_endPoint.Entry);
        }

        /// <summary>
        /// The back element is first offset by the back offset, and the given point is projected
        /// onto that offset geometry along a perpendicular; the projected coordinates replace the
        /// held start point. The rule receives the start entry only while it has none, so later
        /// calls update only the controller's entry value.
        /// </summary>
        public void SetStartPoint(DPoint3d value)
        {
            LinearElement backLinearElement = this.BackElement.Geometry.GetOffsetElement(BackOffset.Entry.Value);
            value = backLinearElement.ProjectPointOnPerpendicular(value).Coordinates;
            m_startPoint.Entry.Value = value;
            if (this.CurrentRule.StartPoint == null)
                this.CurrentRule.SetStartPoint(this.m_startPoint.Entry);
        }
        #endregion // Points

        #region Spiral
        /// <summary>
        /// The int is cast straight to TransitionDefinitionMethod before the base setter runs, and
        /// passive entries are recomputed afterwards so derived values match the new method.
        /// </summary>
        public void SetBackTransitionDefinitionMethod(int value)
        {
            this.BackTransitionDefinitionMethod.Entry.Value = (TransitionDefinitionMethod)value;
            SetInternalBackTransitionDefinitionMethod(value);
            SetPassiveEntries();
        }
        private void SetInternalBackTransitionDefinitionMethod(int value)
        {
            // When the base setter reports false, the rule's back transition is replaced by an
            // empty TransitionDefinition.
            if (false == SetBaseBackTransitionDefinitionMethod(value))
                this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition());
        }

        /// <summary>
        /// Stores the value returned by the base SetTruncateOption rather than val itself.
        /// </summary>
        public void SetTruncateOptionValue(IObjectTracker objectSpace, ElementExtendOrTrimElementOption val)
        {
            m_truncateOption.Entry.Value = this.SetTruncateOption(objectSpace, val);
        }
        #endregion // Spiral

        #endregion // Value modifiers

        #region BaseGeometry override
        /// <summary>
        /// UpdateRule - Verify Entry contents and update ruleRule.
        /// </summary>
        public override void UpdateRule()
        {
            // The method is first taken from the spiral choice holder, replacing whatever
            // BackTransitionDefinitionMethod held. For example, Deflection gives SpiralDeflection,
            // and the deflection entry is then the one wrapped into the transition definition.
            BackTransitionDefinitionMethod.Entry.Value = this.GetBackTransitionDefinitionMethod();
            TransitionDefinition backTransitionDefinition = this.GetSpiralTransitionDefinition(this.BackTransitionDefinitionMethod.Entry.Value, this.BackTransitionSpiralLength.Entry, this.BackTransitionSpiralParameter.Entry, this.BackTransitionSpiralDeflection.Entry, this.BackTransitionSpiralDeltaR.Entry, this.BackTransitionSpiralRL.Entry);

            // On the first call for a new controller, the rule is built from the current holders
            // and the method returns. This needs Install to have run so the factories are set.
            if (this.CurrentRule == null)
            {

                this.CurrentRule = new SpiralFromElementRule(this.CivilModel, this.StartPoint.Entry, this.Radius.Entry, this.EndPoint.Entry, this.BackElement, this.BackOffset.Entry,
                    backTransitionDefinition, m_hand.Entry, m_isForward.Entry, this.m_truncateOption.Entry, m_factory, m_constrainedPointFactory);
                return;
            }

            SpiralFromElementRule matchRule = this.CurrentRule;

            // On an existing rule the back transition is always replaced. Radius and start point
            // go in only if their holders are editable and the rule lacks them; the end point goes
            // in whenever the rule lacks one.
            matchRule.SetBackTransitionDefinition(backTransitionDefinition);
            if (!this.Radius.IsPassive && (matchRule.Radius == null))
                matchRule.SetRadius(this.Radius.Entry);
            if (!this.StartPoint.IsPassive && (matchRule.StartPoint == null))
                matchRule.SetStartPoint(this.StartPoint.Entry);
            if (null == matchRule.EndPoint)
                matchRule.SetEndPoint(this.EndPoint.Entry);

        }

        /// <summary>
        /// Used only by the default constructor: it picks the spiral choice from the current method
        /// and makes IsForward an editable true entry.
        /// </summary>
        private void SetEntries1()
         {
            m_backSpiralTransitionDefinition = new OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>>(new OptionEntry<SpiralTransitionDefinition>(this.GetSpiralTransitionGeometry(BackTransitionDefinitionMethod.Entry.Value)));
            m_backSpiralTransitionDefinition.IsPassive = false;

            m_isForward = new BoolEntryHolder(new BoolEntry(true));
            m_isForward.IsPassive = false;
        }
        /// <summary>
        /// Each optional value replaces its holder only when the rule has that value. Missing ones
        /// keep their previous holder, or stay null after NullEntries, for InitializeNullEntries to
        /// fill.
        /// </summary>
        private void SetEntries()
        {
            TransitionDefinition backTransition = CurrentRule.GetBackTransitionDefinition();


            if (this.CurrentRule.Radius != null)
            {
                m_radius = new EntryHolder<RadiusEntry>(this.CurrentRule.Radius.ShallowCopy() as RadiusEntry);
            }
            if (null != this.CurrentRule.EndDirection)
                this.m_endDirection = new EntryHolder<DirectionEntry>((DirectionEntry)this.CurrentRule.EndDirection.ShallowCopy());
            if (null != this.CurrentRule.EndPoint)
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.EndPoint, this);
            if (null != this.CurrentRule.StartPoint)
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(this.CurrentRule.StartPoint, this);

            if (this.CurrentRule.ArcLength != null)
            {
                m_arcLength = new EntryHolder<DistanceEntry>(this.CurrentRule.ArcLength.ShallowCopy() as DistanceEntry);
            }
            if (this.CurrentRule.ArcSweepAngle != null)
            {
                m_arcSweepAngle = new EntryHolder<AngleEntry>(this.CurrentRule.ArcSweepAngle.ShallowCopy() as AngleEntry);
            }

            // Unlike the other values, the back offset is read without a null check, so the rule
            // must have a BackOffset.
            m_backOffset = new EntryHolder<OffsetEntry>(CurrentRule.BackOffset.ShallowCopy() as OffsetEntry);

            // The method holder wraps the rule's own entry rather than a ShallowCopy result; a
            // null method becomes None.
            if (null != CurrentRule.BackTransitionDefinitionMethod)
                BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionDefinitionMethod);
            else
                BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));

            if (null != backTransition)
            {
                // Only the holder for the current spiral method is taken from the rule's
                // transition entry. The as-cast yields a null entry if the type differs, and curve
                // methods or None leave all five holders unchanged.
                switch (BackTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength: BackTransitionSpiralLength = new EntryHolder<DistanceEntry>(backTransition.Entry.ShallowCopy() as DistanceEntry); break;
                    case TransitionDefinitionMethod.SpiralDeflection: BackTransitionSpiralDeflection = new EntryHolder<AngleEntry>(backTransition.Entry.ShallowCopy() as AngleEntry); break;
                    case TransitionDefinitionMethod.SpiralDeltaR: BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(backTransition.Entry.ShallowCopy() as DistanceEntry); break;
                    case TransitionDefinitionMethod.SpiralParameter: BackTransitionSpiralParameter = new EntryHolder<DoubleEntry>(backTransition.Entry.ShallowCopy() as DoubleEntry); break;
                    case TransitionDefinitionMethod.SpiralRL: BackTransitionSpiralRL = new EntryHolder<DoubleEntry>(backTransition.Entry.ShallowCopy() as DoubleEntry); break;
                }
            }

            if (null != CurrentRule.TruncateOption)
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
        }

        /// <summary>
        /// Maps the spiral choice to its method one to one; any value outside the five gives None.
        /// </summary>
        private TransitionDefinitionMethod GetBackTransitionDefinitionMethod()
        {
            switch (m_backSpiralTransitionDefinition.Entry.Value)
            {
                case SpiralTransitionDefinition.Length: return TransitionDefinitionMethod.SpiralLength;
                case SpiralTransitionDefinition.Parameter: return TransitionDefinitionMethod.SpiralParameter;
                case SpiralTransitionDefinition.DeltaR: return TransitionDefinitionMethod.SpiralDeltaR;
                case SpiralTransitionDefinition.Deflection: return TransitionDefinitionMethod.SpiralDeflection;
                case SpiralTransitionDefinition.RL: return TransitionDefinitionMethod.SpiralRL;
                default: return TransitionDefinitionMethod.None;
            }
        }
        public OptionEntryHolder<OptionEntry<SpiralTransitionDefinition>> BackSpiralTransitionDefinition
        {
            get { return m_backSpiralTransitionDefinition; }
        }

        /// <summary>
        /// Inverse of GetBackTransitionDefinitionMethod, except that every non-spiral method,
        /// including None and the curve methods, becomes Length.
        /// </summary>
        private SpiralTransitionDefinition GetSpiralTransitionGeometry(TransitionDefinitionMethod method)
        {
            SpiralTransitionDefinition geom = SpiralTransitionDefinition.Length;
            switch (method)
            {
                case TransitionDefinitionMethod.SpiralParameter: geom = SpiralTransitionDefinition.Parameter; break;
                case TransitionDefinitionMethod.SpiralDeltaR: geom = SpiralTransitionDefinition.DeltaR; break;
                case TransitionDefinitionMethod.SpiralDeflection: geom = SpiralTransitionDefinition.Deflection; break;
                case TransitionDefinitionMethod.SpiralRL: geom = SpiralTransitionDefinition.RL; break;
            }

            return geom;
        }

        /// <summary>
        /// Creates defaults only for holders that are still null, so values copied by SetEntries
        /// survive. With no rule, radius and back offset start at 0; otherwise they come from the
        /// rule's radius and back offset.
        /// </summary>
        private void InitializeNullEntries()
        {
            this.InitializeBaseEntries();

            if (this.CurrentRule != null)
            {
                TwoDSpace space = this.CurrentRule.TargetTwoDSpace;
            }
            if (m_radius == null)
            {
                m_radius = new EntryHolder<RadiusEntry>(this.CurrentRule == null ? new RadiusEntry(0.0) : new RadiusEntry(this.CurrentRule.GetRadius()));
            }

            if (m_backOffset == null)
            {
                m_backOffset = new EntryHolder<OffsetEntry>(this.CurrentRule == null ? new OffsetEntry(0.0) : new OffsetEntry(this.CurrentRule.BackOffset.Value));
            }

            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);

            if (m_hand == null)
                m_hand = new OptionEntryHolder<OptionEntry<Hand>>(new OptionEntry<Hand>(Hand.Left));

            // These derived values are reset to zero on every call, unlike the holders above; both
            // callers then run SetPassiveEntries, which refills some of them. Arc length, arc
            // sweep angle and end direction are not created here and stay null unless the rule
            // supplied them.
            m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_arcTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            m_arcDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));

            if (m_truncateOption == null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));
        }


        /// <summary>
        /// Clears the holders so a rebuild takes its values from the rule again. Hand is among
        /// them, and SetEntries never reads it, so it falls back to Left.
        /// </summary>
        private void NullEntries()
        {

            m_radius = null;
            m_backOffset = null;
            m_endPoint = null;
            m_startPoint = null;
            m_hand = null;
            m_truncateOption = null;

        }

        /// <summary>
        /// Needs a non-null CurrentRule. Radius and back offset are always editable, while a point
        /// is passive exactly when the rule has no entry for it.
        /// </summary>
        protected override void SetPassiveEntries()
        {
            InitializeEntryState();

            m_radius.IsPassive = false;
            m_backOffset.IsPassive = false;
            m_endPoint.IsPassive = CurrentRule.EndPoint == null;
            m_startPoint.IsPassive = CurrentRule.StartPoint == null;

            UpdatePassiveEntries();
        }

        internal LinearEntity2d TargetLinearEntity2d
        {
            get
            {
                if (this.CurrentRule == null)
                    return null;
                else
                    return this.CurrentRule.TargetLinearEntity;
            }
        }

        /// <summary>
        /// The rule's target geometry, or null before a rule exists or while its target entity is
        /// missing or not Valid.
        /// </summary>
        private LinearElement TargetFillet
        {
            get
            {
                // Has Not Yet Been Defined - Return Null
                if (this.CurrentRule == null || this.CurrentRule.TargetLinearEntity == null || this.CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;

                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        /// <summary>
        /// Picks the entry matching the method and wraps it with the back spiral type. A non-spiral
        /// method, or a null entry for the chosen method, gives an empty TransitionDefinition; for
        /// example, SpiralRL uses RLEntry and ignores the other four.
        /// </summary>
        internal TransitionDefinition GetSpiralTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry)
        {
            Entry transitionEntry = null;
            switch (method)
            {
                case TransitionDefinitionMethod.SpiralParameter: transitionEntry = aEntry; break;
                case TransitionDefinitionMethod.SpiralLength: transitionEntry = lengthEntry; break;
                case TransitionDefinitionMethod.SpiralDeflection: transitionEntry = deflectionEntry; break;
                case TransitionDefinitionMethod.SpiralDeltaR: transitionEntry = deltaREntry; break;
                case TransitionDefinitionMethod.SpiralRL: transitionEntry = RLEntry; break;
            }

            if (null == transitionEntry)
                return new TransitionDefinition();

            return new TransitionDefinition(method, transitionEntry, this.GetBackSpiralType());
        }

        /// <summary>
        /// Same selection for the three curve methods, but the radius entry is attached instead of
        /// a spiral type; spiral methods give an empty definition here.
        /// </summary>
        internal TransitionDefinition GetCurveTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, AngleEntry deflectionEntry, DistanceEntry deltaREntry, RadiusEntry radiusEntry)
        {
            Entry transitionEntry = null;
            switch (method)
            {
                case TransitionDefinitionMethod.CurveLength: transitionEntry = lengthEntry; break;
                case TransitionDefinitionMethod.CurveDeflection: transitionEntry = deflectionEntry; break;
                case TransitionDefinitionMethod.CurveDeltaR: transitionEntry = deltaREntry; break;
            }

            if (null == transitionEntry)
                return new TransitionDefinition();

            return new TransitionDefinition(method, transitionEntry, radiusEntry);
        }
        internal bool IsSpiralBasedTransition(TransitionDefinitionMethod method)
        {
            return (method == TransitionDefinitionMethod.SpiralDeflection
                 || method == TransitionDefinitionMethod.SpiralDeltaR
                 || method == TransitionDefinitionMethod.SpiralLength
                 || method == TransitionDefinitionMethod.SpiralParameter
                 || method == TransitionDefinitionMethod.SpiralRL
                );
        }

        /// <summary>
        /// The finally block refills defaults even if copying from the rule throws, and passive
        /// states are recomputed afterwards.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                NullEntries();
                this.SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
            double kValue = 0.0;
            double minimumTransitionRadius = 0.0;
            double nominalRadius = 0.0;

            // Only with a back transition: the curvature of the back element at the start point's
            // perpendicular projection is taken without sign. Its inverse becomes the transition
            // radius unless it is at most 1e-6, which is treated as straight and leaves 0.
            if (this.CurrentRule.GetBackTransitionDefinition() != null)
            {
                minimumTransitionRadius = 0.0;

                kValue = Math.Abs(this.m_backElement.BaseGeometry.ProjectPointOnPerpendicular(this.m_startPoint.Entry.Value).Curvature);

                if (kValue > 1e-06)
                {
                    minimumTransitionRadius = 1 / kValue;
                }
                nominalRadius = this.m_radius.Entry.Value;

                // Swap Values if Necessary
                if (minimumTransitionRadius > 0.0 && minimumTransitionRadius < nominalRadius)
                {
                    nominalRadius = minimumTransitionRadius;
                    minimumTransitionRadius = this.m_radius.Entry.Value;
                }

                this.UpdatePassiveEntries(minimumTransitionRadius, nominalRadius);

            }
            // Derived values come from the target geometry only while it is Valid; otherwise they
            // keep the zeros from InitializeNullEntries or their previous values.
            LinearElement fillet = this.TargetFillet;
            if (fillet != null)
            {
                // Two long lines stand in for the fillet's entry and exit tangents. For a fillet
                // of length 50, the start line runs 5000 forward from the start point, and the end
                // line of length 50 from the end point has its beginning extended or trimmed by
                // 5000.
                Line prevTangent = Line.Create2(fillet.StartPoint.Coordinates, fillet.StartPoint.TangentDirection, fillet.Length * 100);
                // Extend Fillet Line by a factor
                Line next = Line.Create2(fillet.EndPoint.Coordinates, fillet.EndPoint.TangentDirection, fillet.Length);
                next = (Line)next.ExtendOrTrimBegin(fillet.Length * 100);

                m_totalDeflection = new EntryHolder<AngleEntry>(new AngleEntry(BCMath.AngleBetweenDirections(prevTangent.Direction, next.Direction)));
                m_totalLength = new EntryHolder<DistanceEntry>(new DistanceEntry(fillet.Length));
                m_startDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(fillet.StartPoint.TangentDirection));

                // Total tangent is the distance from the fillet start to the first intersection of
                // the two lines; when they do not meet, it keeps its prior value.
                LinearIntersectionCollection collection = prevTangent.Intersect(next);
                if (collection.Count > 0)
                {
                    Line Temp = new Line(fillet.StartPoint.Coordinates, collection.Item(0).PointOn1.Coordinates);
                    m_totalTangent = new EntryHolder<DistanceEntry>(new DistanceEntry(Temp.Length));
                }

                // A passive hand follows the spiral's sweep: a positive sweep gives Left, and zero
                // or negative gives Right.
                if (fillet is Spiral && m_hand != null && m_hand.IsPassive)
                    m_hand.Entry.Value = (fillet as Spiral).SweepAngle > 0 ? Hand.Left : Hand.Right;
            }
        }
        #endregion // BaseGeometry override

        #region RuleController Override

        /// <summary>
        /// Returns the plan space taken from the rule at construction or from Install, whichever
        /// ran last.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }

        #endregion // RuleController Override

        /// <summary>
        /// Both constraints default to null, which the properties above read as an unconstrained
        /// Point method.
        /// </summary>
        private ConstructionConstraint m_endPointConstraint;
        private ConstructionConstraint m_startPointConstraint;
        private TwoDSpace m_geometricSpace;
        private ILinearEntity2dFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;

        #region Background Transition

        /// <summary>
        /// Delegates to the rule; before any rule exists there is no back transition geometry.
        /// </summary>
        protected override LinearElement GetBackTransitionGeometry()
        {
            if (this.CurrentRule != null)
                return this.CurrentRule.GetBackTransitionGeometry();

            return null;
        }

        #endregion // Background Transition
    }
}
