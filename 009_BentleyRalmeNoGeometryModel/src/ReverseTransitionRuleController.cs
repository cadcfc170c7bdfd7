/*
 * Keeps a set of editable entry holders for a ReverseTransitionRule and moves values between them
 * and CurrentRule. When built from a rule, and again in UpdateEntries, it copies the rule's
 * entries into holders and gives any still-null holder a default. It then marks as passive each
 * holder the rule does not define and loads the passive holders with values the rule computes. The
 * Set...Value methods and UpdateRule push holder entries back into the rule, and UpdateRule
 * creates the rule when there is none. Length, linear transition angle, linear transition length
 * and end point are handled as alternatives: UpdateRule sends only the first one that is not
 * passive, and UpdateSwitchableEntries re-sends the active one when the rule holds another.
 */
using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// ReverseTransitionRuleController controls the ReverseTransitionRule
    /// </summary>
    public class ReverseTransitionRuleController : BackAndAheadElementsRuleController <ReverseTransitionRule>
    {
        #region Private Entries

        /// <summary>
        /// These holders mirror the rule's entries. After either constructor, InitializeNullEntries
        /// has given each holder field other than m_startPointConstraint a default, or a point
        /// holder through CreateIfUndefined.
        /// </summary>
        private EntryHolder<RadiusEntry> m_backRadius;
        private EntryHolder<RadiusEntry> m_aheadRadius;
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;
        private EntryHolder<DistanceEntry> m_length;
        private EntryHolder<AngleEntry> m_linearTransitionAngle;
        private EntryHolder<SignedDistanceEntry> m_linearTransitionLength;
        private EntryHolder<NaturalRatioEntry> m_radiusRatio;
        private OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionDirection>> m_direction;
        private OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionType>> m_transitionType;
        /// <summary>
        /// Set only through SetStartPointConstraint and never read from the rule. NullEntries
        /// leaves it alone, so it survives UpdateEntries.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint;
        private OptionEntryHolder<OptionEntry<ReverseTransitionRule.LoopOption>> m_loopOption;
        private EntryHolder<DistanceAlongEntry> m_startDistance;
        private EntryHolder<DistanceAlongEntry> m_endDistance;

        #endregion Private Entries

        #region Constructor and end date methods

        /// <summary>
        /// Constructor
        /// </summary>
        public ReverseTransitionRuleController()
            : base()
        {
            // With no rule entries copied first, every holder takes its default. No passive flags
            // are set here, unlike in the rule constructor.
            InitializeNullEntries();
        }

        /// <summary>
        /// Constructor for initializing the entries from given rule
        /// </summary>
        public ReverseTransitionRuleController(IObjectTracker objectSpace, ReverseTransitionRule reverseTransitionRule, SpiralType defaultSpiralType)
            : base(objectSpace, reverseTransitionRule, defaultSpiralType)
        {
            // The finally block means the holders still get defaults if SetEntries throws partway.
            // The exception still propagates, so SetPassiveEntries is then skipped.
            try
            {
                // Copies whichever entries the rule defines; holders for values the rule lacks
                // stay null until the finally block fills them.
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            // Runs only after every holder exists, because it writes IsPassive on the holders and
            // dereferences CurrentRule.TransitionType.
            SetPassiveEntries();
        }

        #endregion Constructor and end date methods

        #region Public Methods and Properties

        /// <summary>
        /// Get the BackRadius entry
        /// </summary>
        public EntryHolder<RadiusEntry> BackRadius
        {
            get { return this.m_backRadius; }
        }

        /// <summary>
        /// Get AheadRadius entry
        /// </summary>
        public EntryHolder<RadiusEntry> AheadRadius
        {
            get { return this.m_aheadRadius; }
        }

        /// <summary>
        /// StartPoint entry
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
                // Creates the holder through CreateIfUndefined before returning it, unlike the
                // plain field getters around it.
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        /// <summary>
        /// Get StartDistance entry
        /// </summary>
        public EntryHolder<DistanceAlongEntry> StartDistance
        {
            get { return this.m_startDistance; }
        }
        
        /// <summary>
        /// Plain getter. InitializeNullEntries gives this holder a zero Tentative distance when the
        /// rule supplies none.
        /// </summary>
        public EntryHolder<DistanceAlongEntry> EndDistance
        {
            get { return this.m_endDistance; }
        }
        
        /// <summary>
        /// EndPoint entry
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                // Same lazy creation as StartPoint.
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }

        /// <summary>
        /// Get Length entry
        /// </summary>
        public EntryHolder<DistanceEntry> Length
        {
            get { return this.m_length; }
        }

        /// <summary>
        /// Get LinearTranistionLength entry
        /// </summary>
        public EntryHolder<SignedDistanceEntry> LinearTransitionLength
        {
            get { return this.m_linearTransitionLength; }
        }

        /// <summary>
        /// Get LinearTranistionAngle entry
        /// </summary>
        public EntryHolder<AngleEntry> LinearTransitionAngle
        {
            get { return this.m_linearTransitionAngle; }
        }

        /// <summary>
        /// Get RadiusRatio entry between back and ahead
        /// </summary>
        public EntryHolder<NaturalRatioEntry> RadiusRatio
        {
            get { return this.m_radiusRatio; }
        }

        /// <summary>
        /// Get TranstionType entry
        /// </summary>
        public OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionType>> TransitionType
        {
            get { return this.m_transitionType; }
        }

        /// <summary>
        /// Get Direction entry
        /// </summary>
        public OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionDirection>> Direction
        {
            get { return this.m_direction; }
        }

        /// <summary>
        /// Get LoopOption entry
        /// </summary>
        public OptionEntryHolder<OptionEntry<ReverseTransitionRule.LoopOption>> LoopOption
        {
            get { return this.m_loopOption; }
        }

        /// <summary>
        /// Set StartPointConstraint
        /// </summary>
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            // Stored as given, including null; null makes the two properties below fall back to
            // their defaults.
            m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        /// Get StartPointConstraintMethod
        /// </summary>
        public ConstructionConstraintMethod StartPointConstraintMethod
        {
            get
            {
                // With no constraint set, the method reported is Point.
                if (m_startPointConstraint == null)
                {
                    return ConstructionConstraintMethod.Point;
                }

                return m_startPointConstraint.Method;
            }
        }

        /// <summary>
        /// Get StartPointConstraint
        /// </summary>
        public ConstructionConstraint StartPointConstraint
        {
            get
            {
                if (m_startPointConstraint == null)
                {
                    // The fallback constraint is a new object on each call and is not stored, so
                    // changes made to it are lost. SetStartPointConstraint is the way to keep one.
                    return new ConstructionConstraint();
                }

                return m_startPointConstraint;
            }
        }

        /// <summary>
        /// Add BackRadius entry to the rule  
        /// </summary>
        public void SetBackRadiusValue(RadiusEntry val)
        {
            // Marking the back radius active also forces the ArcTangentArc type, which is the only
            // type for which SetPassiveEntries leaves the radii active.
            m_backRadius.IsPassive = false;
            m_transitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
            CurrentRule.SetTransitionType(m_transitionType.Entry);
            // The rule's back radius is attached only when it has none; an existing rule entry is
            // left as it is.
            if (CurrentRule.BackRadius == null)
            {
                CurrentRule.SetBackRadius(m_backRadius.Entry);
            }
            // Both radii are truncated to int before the ratio is built. For example, back 250.7
            // and ahead 100.4 become Ratio(250, 100), which is then sent to the rule.
            m_radiusRatio.Entry.Value = new Bentley.RalmeNo.Objects.Ratio((int)m_backRadius.Entry.Value, (int)m_aheadRadius.Entry.Value);
            CurrentRule.SetRadiusRatio(m_radiusRatio.Entry);
        }

        /// <summary>
        /// Add AheadRadius entry to the rule
        /// </summary>
        public void SetAheadRadiusValue(RadiusEntry val)
        {
            // Unlike SetBackRadiusValue, the ArcTangentArc type is set on the holder here but is
            // not sent to the rule with SetTransitionType.
            m_aheadRadius.IsPassive = false;
            m_transitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
            if (CurrentRule.AheadRadius == null)
            {
                CurrentRule.SetAheadRadius(m_aheadRadius.Entry);
            }
            m_radiusRatio.Entry.Value = new Bentley.RalmeNo.Objects.Ratio((int)m_backRadius.Entry.Value, (int)m_aheadRadius.Entry.Value);
            CurrentRule.SetRadiusRatio(m_radiusRatio.Entry);
        }

        /// <summary>
        /// Add StartPoint entry to the rule
        /// </summary>
        public void SetStartPoint()
        {
            // Sends the holder's start point only when the rule has none, so an existing start
            // point on the rule is kept.
            if (CurrentRule.StartPoint == null)
            {
                CurrentRule.SetStartPoint(m_startPoint.Entry);
            }
        }

        public void SetStartDistance(DistanceAlongEntry val)
        {
        }

        /// <summary>
        /// Add EndPoint entry to the rule
        /// </summary>
        public void SetEndPoint()
        {
            if (CurrentRule.EndPoint == null)
            {
                CurrentRule.SetEndPoint(m_endPoint.Entry);
            }
        }

        /// <summary>
        /// Add Direction entry to the rule
        /// </summary>
        public void SetDirectionValue(int val)
        {
            // Maps 0 and 1 to the two directions. Any other value leaves the held direction
            // unchanged, but that entry is still sent to the rule below.
            switch (val)
            {
            case 0:
                m_direction.Entry.Value = ReverseTransitionRule.ReverseTransitionDirection.TowardsStartElementBeginPoint;
                break;
            case 1:
                m_direction.Entry.Value = ReverseTransitionRule.ReverseTransitionDirection.TowardsStartElementEndPoint;
                break;
            default:
                break;
            }
            CurrentRule.SetDirection(m_direction.Entry);
        }

        /// <summary>
        /// Add LoopOption entry to the rule
        /// </summary>
        public void SetLoopOptionValue(int val)
        {
            // Maps 1 to None, 2 to Back, 3 to Ahead and 4 to Both. Any other value keeps the
            // current option, which is still sent to the rule.
            switch (val)
            {
            case 3:
                m_loopOption.Entry.Value = ReverseTransitionRule.LoopOption.Ahead;
                break;
            case 2:
                m_loopOption.Entry.Value = ReverseTransitionRule.LoopOption.Back;
                break;
            case 4:
                m_loopOption.Entry.Value = ReverseTransitionRule.LoopOption.Both;
                break;
            case 1:
                m_loopOption.Entry.Value = ReverseTransitionRule.LoopOption.None;
                break;
            default:
                break;
            }

            CurrentRule.SetLoopOption(m_loopOption.Entry);
        }

        /// <summary>
        /// Add TransitionType entry to the rule
        /// </summary>
        public void SetTransitionTypeValue(int val)
        {
            // Only 4, 6 and 7 are mapped, to ArcTangentArc, SymmetricalReverseCurve and
            // AsymmetricalReverseCurve. Any other value re-sends the current type unchanged.
            switch (val)
            {
            case 4:
                m_transitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
                break;
            case 7:
                m_transitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.AsymmetricalReverseCurve;
                break;
            case 6:
                m_transitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.SymmetricalReverseCurve;
                break;
            default:
                break;
            }

            CurrentRule.SetTransitionType(m_transitionType.Entry);
        }

        /// <summary>
        /// Add LinearTransitionAngle
        /// </summary>
        public void SetLinearTransitionAngleValue(AngleEntry val)
        {
            // As in the two methods below, the rule receives the holder's own entry, and only if
            // the rule has none yet.
            if (CurrentRule.LinearTransitionAngle == null)
            {
                CurrentRule.SetLinearTransitionAngle(m_linearTransitionAngle.Entry);
            }
        }

        /// <summary>
        /// Add LinearTransitionLength
        /// </summary>
        public void SetLinearTransitionLengthValue(SignedDistanceEntry val)
        {
            if (CurrentRule.LinearTransitionLength == null)
            {
                CurrentRule.SetLinearTransitionLength(m_linearTransitionLength.Entry);
            }
        }

        /// <summary>
        /// Add Length
        /// </summary>
        public void SetLengthValue(DistanceEntry val)
        {
            // The holder's length entry goes to the rule only when the rule has no length; an
            // existing one is not replaced.
            if (CurrentRule.Length == null)
            {
                CurrentRule.SetLength(m_length.Entry);
            }
        }

        /// <summary>
        /// Add RadiusRatio
        /// </summary>
        public void SetRadiusRatioValue(NaturalRatioEntry val)
        {
            // The ratio entry is attached only if the rule lacks one, but the ahead radius below
            // is recomputed either way.
            if (CurrentRule.RadiusRatio == null)
            {
                CurrentRule.SetRadiusRatio(m_radiusRatio.Entry);
            }
            // The ahead radius is recomputed as back divided by DecimalRatio and sent to the rule.
            // For example, back 300 with a DecimalRatio of 1.5 gives 200. A new RadiusEntry
            // replaces the holder's entry object.
            m_aheadRadius.Entry = new RadiusEntry(m_backRadius.Entry.Value/m_radiusRatio.Entry.Value.DecimalRatio);
            CurrentRule.SetAheadRadius(m_aheadRadius.Entry);
        }
        
        public override void UpdateRule()
        {
            // The type defaults to ArcTangentArc. It switches to AsymmetricalReverseCurve only
            // when the back radius, ahead radius, linear transition length and linear transition
            // angle holders are all passive.
            TransitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
            if( BackRadius.IsPassive && AheadRadius.IsPassive && LinearTransitionLength.IsPassive && LinearTransitionAngle.IsPassive)
            {
                TransitionType.Entry.Value = ReverseTransitionRule.ReverseTransitionType.AsymmetricalReverseCurve;
            }
            // Without a rule, a new one is built from every holder entry plus the base class's
            // offsets, truncate option and factories. The StartPoint and EndPoint getters used
            // here create their holders if needed.
            if (CurrentRule == null)
            {
                CurrentRule = new ReverseTransitionRule(CivilModel, BackElement, AheadElement, BackOffset.Entry, AheadOffset.Entry,
                    BackRadius.Entry, AheadRadius.Entry, StartPoint.Entry, StartDistance.Entry, EndPoint.Entry, EndDistance.Entry, Direction.Entry, TransitionType.Entry, RadiusRatio.Entry,
                    LoopOption.Entry, TruncateOption.Entry, m_factory, m_constrainedPointFactory);
            }
            else
            {
                // For an existing rule, start point and type are always re-sent. Then at most one
                // of length, linear transition angle, linear transition length and end point is
                // applied, picked in that order among the non-passive holders.
                ReverseTransitionRule reverseTransitionRule = CurrentRule;
                reverseTransitionRule.SetStartPoint(StartPoint.Entry);
                reverseTransitionRule.SetTransitionType(TransitionType.Entry);
                // Each branch sends its entry only when the rule has none, so a value already on
                // the rule is not overwritten here.
                if (!Length.IsPassive)
                {
                    if (reverseTransitionRule.Length == null)
                    {
                        reverseTransitionRule.SetLength(Length.Entry);
                    }
                }
                else if (!LinearTransitionAngle.IsPassive)
                {
                    if (reverseTransitionRule.LinearTransitionAngle == null)
                    {
                        reverseTransitionRule.SetLinearTransitionAngle(LinearTransitionAngle.Entry);
                    }
                }
                else if (!LinearTransitionLength.IsPassive)
                {
                    if (reverseTransitionRule.LinearTransitionLength == null)
                    {
                        reverseTransitionRule.SetLinearTransitionLength(LinearTransitionLength.Entry);
                    }
                }
                else if (reverseTransitionRule.EndPoint == null)
                {
                    reverseTransitionRule.SetEndPoint(EndPoint.Entry);
                }
            }
        }
        
        public void UpdateSwitchableEntries()
        {
            // Finds the first active holder in the order length, angle, end point, linear length,
            // which differs from the order UpdateRule uses. That holder is flagged when the rule
            // currently holds any of the other three values.
            bool changeLength = false;
            bool changeAngle = false;
            bool changeEndPoint = false;
            bool changeLinearLength = false;
            
            if (!this.Length.IsPassive)
            {
                if (CurrentRule.LinearTransitionAngle != null || CurrentRule.LinearTransitionLength != null || CurrentRule.EndPoint != null)
                {
                    changeLength = true;
                }
            }
            else if (!this.LinearTransitionAngle.IsPassive)
            {
                if (CurrentRule.EndPoint != null || CurrentRule.LinearTransitionLength != null || CurrentRule.Length != null)
                {
                    changeAngle = true;
                }
            }
            else if (!this.EndPoint.IsPassive)
            {
                if (CurrentRule.LinearTransitionLength != null || CurrentRule.Length != null || CurrentRule.LinearTransitionAngle != null)
                {
                    changeEndPoint = true;
                }
            }
            else if (!this.LinearTransitionLength.IsPassive)
            {
                if (CurrentRule.Length != null || CurrentRule.LinearTransitionAngle != null || CurrentRule.EndPoint != null)
                {
                    changeLinearLength = true;
                }
            }
            
            // Nothing happens unless a flag was raised, so a rule already holding only the active
            // value is left alone.
            if (changeLength || changeAngle || changeLinearLength || changeEndPoint)
            {
                // The length, linear length and angle holders get new entry objects carrying their
                // current values before the active one is sent. The end point holder keeps its
                // entry.
                m_length.Entry = new DistanceEntry(m_length.Entry.Value);
                m_linearTransitionLength.Entry = new SignedDistanceEntry(m_linearTransitionLength.Entry.Value);
                m_linearTransitionAngle.Entry = new AngleEntry(m_linearTransitionAngle.Entry.Value);
                // For example, an active Length while the rule holds an EndPoint sets
                // changeLength, so the rule receives the fresh Length entry.
                if (changeLength)
                {
                    CurrentRule.SetLength(this.Length.Entry);
                }
                if (changeAngle)
                {
                    CurrentRule.SetLinearTransitionAngle(this.LinearTransitionAngle.Entry);
                }
                if (changeLinearLength)
                {
                    CurrentRule.SetLinearTransitionLength(this.LinearTransitionLength.Entry);
                }
                if (changeEndPoint)
                {
                    CurrentRule.SetEndPoint(this.EndPoint.Entry);
                }
            }
        }

        #endregion Public Methods and Properties

        #region private methods

        /// <summary>
        /// Copies each value the rule defines into a new holder. A value the rule lacks leaves its
        /// field as it was, which is why UpdateEntries nulls the fields first.
        /// </summary>
        private void SetEntries()
        {
            if (CurrentRule.BackRadius != null)
            {
                m_backRadius = new EntryHolder<RadiusEntry>((RadiusEntry)CurrentRule.BackRadius.ShallowCopy());
            }

            if (CurrentRule.AheadRadius != null)
            {
                m_aheadRadius = new EntryHolder<RadiusEntry>((RadiusEntry)CurrentRule.AheadRadius.ShallowCopy());
            }

            if (CurrentRule.StartPoint != null)
            {
                // Point holders are built through CreateFromShallowCopy and bound to this
                // controller.
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.StartPoint, this);
            }

            if (CurrentRule.StartDistance != null)
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.StartDistance.ShallowCopy());
            }
            else if (m_startPoint != null)
            {
                // With no stored start distance but a start point, the distance comes from
                // projecting the point perpendicularly onto the back element's base geometry. The
                // result is written to the rule as Tentative and then copied, so reading the rule
                // also changes it.
                double startDistanceValue = CurrentRule.BackElement.BaseGeometry.ProjectPointOnPerpendicular(m_startPoint.Value).DistanceAlong;
                CurrentRule.SetStartDistance(new DistanceAlongEntry(startDistanceValue, Entry.DistanceMeasureOption.Tentative));
                m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.StartDistance.ShallowCopy());
            }

            if (CurrentRule.EndPoint != null)
            {
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint, this);
            }

            if (CurrentRule.EndDistance != null)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.EndDistance.ShallowCopy());
            }
            else if (m_endPoint != null)
            {
                // Same derivation for the end, projected onto the ahead element's base geometry.
                double endDistanceValue = CurrentRule.AheadElement.BaseGeometry.ProjectPointOnPerpendicular(m_endPoint.Value).DistanceAlong;
                CurrentRule.SetEndDistance(new DistanceAlongEntry(endDistanceValue, Entry.DistanceMeasureOption.Tentative));
                m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.EndDistance.ShallowCopy());
            }

            if (CurrentRule.Length != null)
            {
                m_length = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.Length.ShallowCopy());
            }

            if (CurrentRule.LinearTransitionLength != null)
            {
                m_linearTransitionLength = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.LinearTransitionLength.ShallowCopy());
            }

            if (CurrentRule.LinearTransitionAngle != null)
            {
                m_linearTransitionAngle = new EntryHolder<AngleEntry>((AngleEntry)CurrentRule.LinearTransitionAngle.ShallowCopy());
            }

            if (CurrentRule.TransitionType != null)
            {
                // The option entries and the radius ratio are handed to their holders directly,
                // rather than through ShallowCopy as the entries above are.
                m_transitionType = new OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionType>>(CurrentRule.TransitionType);
            }

            if (CurrentRule.Direction != null)
            {
                m_direction = new OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionDirection>>(CurrentRule.Direction);
            }

            if (CurrentRule.LoopOpton != null)
            {
                m_loopOption = new OptionEntryHolder<OptionEntry<ReverseTransitionRule.LoopOption>>(CurrentRule.LoopOpton);
            }
            
            if (CurrentRule.RadiusRatio != null)
            {
                m_radiusRatio = new EntryHolder<NaturalRatioEntry>(CurrentRule.RadiusRatio);
            }
        }

        /// <summary>
        /// Gives every still-null holder a default: zero radii, length, linear length and Tentative
        /// distances, a π/2 angle, a 1.0 ratio, TowardsStartElementEndPoint, LoopOption.None and
        /// ArcTangentArc. Holders already set are kept.
        /// </summary>
        private void InitializeNullEntries()
        {
            IConstraintHolder twoDimensionalSpaceRule = CurrentRule as IConstraintHolder;
            if (twoDimensionalSpaceRule != null)
            {
                ConstructionConstraint constraint = twoDimensionalSpaceRule.TargetTwoDSpace;
            }

            if (m_backRadius == null)
            {
                m_backRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0));
            }

            if (m_aheadRadius == null)
            {
                m_aheadRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0));
            }

            // Point holders are created through the same helper the StartPoint and EndPoint
            // properties use.
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);

            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);

            if (m_length == null)
            {
                m_length = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            }

            if (m_linearTransitionLength == null)
            {
                m_linearTransitionLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0));
            }

            if (m_linearTransitionAngle == null)
            {
                m_linearTransitionAngle = new EntryHolder<AngleEntry>(new AngleEntry(Math.PI / 2));
            }

            if (m_radiusRatio == null)
            {
                m_radiusRatio = new EntryHolder<NaturalRatioEntry>(new NaturalRatioEntry(new Bentley.RalmeNo.Objects.Ratio(1.0)));
            }
            
            if (m_direction == null)
            {
                m_direction = new OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionDirection>>(new OptionEntry<ReverseTransitionRule.ReverseTransitionDirection>(ReverseTransitionRule.ReverseTransitionDirection.TowardsStartElementEndPoint));
            }

            if (m_loopOption == null)
            {
                m_loopOption = new OptionEntryHolder<OptionEntry<ReverseTransitionRule.LoopOption>>(new OptionEntry<ReverseTransitionRule.LoopOption>(ReverseTransitionRule.LoopOption.None));
            }
            
            if (m_transitionType == null)
            {
                m_transitionType = new OptionEntryHolder<OptionEntry<ReverseTransitionRule.ReverseTransitionType>>(new OptionEntry<ReverseTransitionRule.ReverseTransitionType>(ReverseTransitionRule.ReverseTransitionType.ArcTangentArc));
            }

            if (m_startDistance == null)
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, Entry.DistanceMeasureOption.Tentative));
            }

            if (m_endDistance == null)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, Entry.DistanceMeasureOption.Tentative));
            }
        }

        /// <summary>
        /// Clears every entry holder but leaves m_startPointConstraint, so the next SetEntries
        /// rebuilds only from what the rule holds.
        /// </summary>
        private void NullEntries()
        {
            m_backRadius = null;
            m_aheadRadius = null;
            m_endPoint = null;
            m_startPoint = null;
            m_length = null;
            m_linearTransitionLength = null;
            m_linearTransitionAngle = null;
            m_radiusRatio = null;
            m_direction = null;
            m_loopOption = null;
            m_transitionType = null;
            m_startDistance = null;
            m_endDistance = null;
        }

        /// <summary>
        /// Sets each holder's passive flag from the rule's current state, then refreshes the
        /// passive values. Radius ratio, direction, loop option and type get no flag here.
        /// </summary>
        private void SetPassiveEntries()
        {
            // Radii are active only for ArcTangentArc, so both are passive for any other type.
            // Each holder below is passive exactly when the rule has no value for it.
            this.m_backRadius.IsPassive = !(this.CurrentRule.TransitionType.Value == ReverseTransitionRule.ReverseTransitionType.ArcTangentArc);
            this.m_aheadRadius.IsPassive = !(this.CurrentRule.TransitionType.Value == ReverseTransitionRule.ReverseTransitionType.ArcTangentArc);
            this.m_endPoint.IsPassive = (this.CurrentRule.EndPoint == null);
            this.m_startPoint.IsPassive = (this.CurrentRule.StartPoint == null);
            this.m_length.IsPassive = (this.CurrentRule.Length == null);
            this.m_linearTransitionLength.IsPassive = (this.CurrentRule.LinearTransitionLength == null);
            this.m_linearTransitionAngle.IsPassive = (this.CurrentRule.LinearTransitionAngle == null);
            this.m_startDistance.IsPassive = (this.CurrentRule.StartDistance == null);
            this.m_endDistance.IsPassive = (this.CurrentRule.EndDistance == null);

            // Must run after the flags are set, because it refreshes only passive holders.
            this.UpdatePassiveEntries();
        }

        /// <summary>
        /// Rebuilds all holders from the rule in the same order as the rule constructor, after
        /// first discarding the old ones.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                this.NullEntries();
                this.SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }
            this.SetPassiveEntries();
        }

        /// <summary>
        /// Overwrites passive holders with values computed by the rule and leaves active ones as
        /// entered.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            if (m_linearTransitionAngle != null && m_linearTransitionAngle.IsPassive)
            {
                // The angle, linear length and length values come from the rule's Get... methods
                // rather than from stored entries, so they reflect the current geometry.
                this.m_linearTransitionAngle.Entry.SetParameter(new AngleParameter(CurrentRule.GetLinearTransitionAngle()));
            }

            if (this.m_linearTransitionLength != null && this.m_linearTransitionLength.IsPassive)
            {
                this.m_linearTransitionLength.Entry.SetParameter(new SignedDistanceParameter(CurrentRule.GetLinearTransitionLength()));
            }

            if (this.m_length != null && this.m_length.IsPassive)
            {
                this.m_length.Entry.SetParameter(new DistanceParameter(CurrentRule.GetLength()));
            }

            // Radii are tied by back = ahead × DecimalRatio. With both passive, back comes from
            // the rule's start radius and ahead follows; for example, start radius 400 and ratio 2
            // give ahead 200. With one passive it is derived from the other, and with neither
            // passive nothing changes.
            if (this.m_backRadius != null)
            {
                if (this.m_backRadius.IsPassive && this.m_aheadRadius.IsPassive)
                {
                    this.m_backRadius.Entry.SetParameter(new RadiusParameter(this.CurrentRule.GetStartRadius()));
                    this.m_aheadRadius.Entry.SetParameter(new RadiusParameter(this.m_backRadius.Entry.Value / this.m_radiusRatio.Entry.Value.DecimalRatio));
                }
                else if (this.m_backRadius.IsPassive && !this.m_aheadRadius.IsPassive)
                {
                    this.m_backRadius.Entry.SetParameter(new RadiusParameter(this.m_aheadRadius.Entry.Value * this.m_radiusRatio.Entry.Value.DecimalRatio));
                }
                else if (!this.m_backRadius.IsPassive && this.m_aheadRadius.IsPassive)
                {
                    this.m_aheadRadius.Entry.SetParameter(new RadiusParameter(this.m_backRadius.Entry.Value / this.m_radiusRatio.Entry.Value.DecimalRatio));
                }
            }

            if (this.m_startDistance != null && this.m_startDistance.IsPassive)
            {
                // Passive distances project the target entity's own start point onto the back
                // element and use DistanceAlong plus DistanceOnExtension, whereas SetEntries
                // stores DistanceAlong alone.
                LinearPoint startPoint = this.TargetLinearEntity2d.BaseGeometry.StartPoint;
                LinearPoint pointLocation = this.CurrentRule.BackElement.BaseGeometry.ProjectPointOnPerpendicular(startPoint.Coordinates);
                this.m_startDistance.Entry.SetParameter(new DistanceAlongParameter(pointLocation.DistanceAlong + pointLocation.DistanceOnExtension));
            }

            if (this.m_endDistance != null && this.m_endDistance.IsPassive)
            {
                // Same for the end, using the target entity's end point and the ahead element.
                LinearPoint endPoint = this.TargetLinearEntity2d.BaseGeometry.EndPoint;
                LinearPoint pointLocation = this.CurrentRule.AheadElement.BaseGeometry.ProjectPointOnPerpendicular(endPoint.Coordinates);
                this.m_endDistance.Entry.SetParameter(new DistanceAlongParameter(pointLocation.DistanceAlong + pointLocation.DistanceOnExtension));
            }
        }
        #endregion private methods
    }		// End of ReverseTransitionRuleController
}       // End of Bentley.RalmeNo.GeometryModel namespace
