/*
 * Keeps editable copies of a profile reverse transition rule's entries and keeps them in step with
 * the rule. When built from a rule, or when UpdateEntries runs, it shallow-copies each entry the
 * rule has and fills every gap with a default. It then marks as passive the entries the rule does
 * not drive, and refreshes those from values the rule computes. The setter methods turn UI
 * integers into enum options and hand entries to the rule. UpdateRule either builds a new rule
 * from the entries and the factories stored by SetLongSectionSpace, or updates the existing rule
 * and then settles which of length, linear slope, linear length or end point drives it.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Controller representing profile reverse transition Element
    /// </summary>
    public class ProfileReverseTransitionRuleController : GeometricRuleController<ProfileReverseTransitionRule>, IProfileEntityRuleControler
    {
        #region Private data members
        /// <summary>
        /// Back and ahead vertical curve parameters. SetPassiveEntries makes both passive unless
        /// the rule's type is ArcTangentArc, and SetBack/AheadVCParameterValue mark them
        /// user-driven.
        /// </summary>
        private EntryHolder<VerticalCurveParameterEntry> m_backVCParameter;
        private EntryHolder<VerticalCurveParameterEntry> m_aheadVCParameter;
        /// <summary>
        /// Start and end curve lengths are only defaulted to zero here and exposed through
        /// properties; no method in this class hands them to the rule.
        /// </summary>
        private EntryHolder<DistanceEntry> m_startLength;
        private EntryHolder<DistanceEntry> m_endLength;

        /// <summary>
        /// Vertical offsets of the back and ahead elements. SetTruncateOptionValue treats a side
        /// with a non-zero offset as not trimmable.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_backOffset;
        private EntryHolder<DeltaZEntry> m_aheadOffset;
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;

        /// <summary>
        /// Length, linear transition slope, linear transition length and end point are mutually
        /// exclusive drivers. UpdateSwitchableEntries uses the first non-passive one among the
        /// first three, and otherwise the end point.
        /// </summary>
        private EntryHolder<DistanceEntry> m_length;
        private EntryHolder<SlopeEntry> m_linearTransitionSlope;
        private EntryHolder<SignedDistanceEntry> m_linearTransitionLength;

        /// <summary>
        /// Ratio between the two vertical curve parameters, defaulting to a ratio of 1. SetEntries
        /// passes the rule's own entry to this holder without calling ShallowCopy.
        /// </summary>
        private EntryHolder<NaturalRatioEntry> m_radiusRatio;

        /// <summary>
        /// Snap points on the back and ahead components. They are created on first access, and only
        /// their EntryIfValid values reach the rule.
        /// </summary>
        private ValidablePointEntryHolder m_backSnap;
        private ValidablePointEntryHolder m_aheadSnap;

        /// <summary>
        /// Option holders. SetEntries wraps the rule's own option entries here without ShallowCopy,
        /// unlike the distance and parameter entries.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection>> m_direction;
        private OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType>> m_transitionType;
        private OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> m_truncateOption;
        private OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.SplineParabolae>> m_splineParabolae;

        /// <summary>
        /// Elements the transition joins. UpdateRule does nothing while either one is null.
        /// </summary>
        private LinearEntity2d m_backElement;
        private LinearEntity2d m_aheadElement;

        /// <summary>
        /// Optional constraint for the start point. When it is null, the two properties below
        /// return defaults instead.
        /// </summary>
        private ConstructionConstraint m_startPointConstraint;
        private OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.LoopOption>> m_loopOption;

        /// <summary>
        /// Taken from the rule's TargetTwoDSpace through an "as" cast, so it is null when that
        /// space is not a LongSectionSpace; SetLongSectionSpace can also set it.
        /// </summary>
        private SectionSpace m_geometricSpace;
        /// <summary>
        /// Factories are passed only to the constructor of a new rule in UpdateRule.
        /// SetLongSectionSpace supplies them.
        /// </summary>
        private BaseProfileEntityFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        #endregion Private data members

        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        public ProfileReverseTransitionRuleController()
        {
            // No rule is given here, so only default entries are created. SetPassiveEntries is not
            // called because it dereferences CurrentRule.
            InitializeNullEntries();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="profileReverseTransitionRule"></param>
        public ProfileReverseTransitionRuleController(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, ProfileReverseTransitionRule profileReverseTransitionRule)
            :
            base(objectSpace, profileReverseTransitionRule)
        {
            // The finally block runs InitializeNullEntries even if copying from the rule throws,
            // so no holder field is left null. The exception still propagates, and
            // SetPassiveEntries is then skipped.
            try
            {
                m_geometricSpace = profileReverseTransitionRule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();

                m_backElement = profileReverseTransitionRule.BackElement;
                m_aheadElement = profileReverseTransitionRule.AheadElement;
            }
            finally
            {
                InitializeNullEntries();
            }

            // Passive flags need both the rule and fully filled holders, so this runs only after
            // the finally block.
            SetPassiveEntries();
        }
        #endregion Constructor

        #region Public Methods
        /// <summary>
        /// Delegates to the base class's InstallInternal with the same arguments.
        /// </summary>
        public void Install(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }
        #endregion Public Methods

        #region Public Properties
        public EntryHolder<VerticalCurveParameterEntry> BackVCParameter
        {
            get { return m_backVCParameter; }
        }
        public EntryHolder<DistanceEntry> StartCurveLength
        {
            get { return m_startLength; }
        }
        public EntryHolder<DistanceEntry> EndCurveLength
        {
            get { return m_endLength; }
        }
        public EntryHolder<VerticalCurveParameterEntry> AheadVCParameter
        {
            get { return m_aheadVCParameter; }
        }
        /// <summary>
        /// Gets BackOffset
        /// </summary>
        public EntryHolder<DeltaZEntry> BackOffset
        {
            get { return m_backOffset; }
        }
        /// <summary>
        /// Gets AheadOffset
        /// </summary>
        public EntryHolder<DeltaZEntry> AheadOffset
        {
            get { return m_aheadOffset; }
        }
        /// <summary>
        /// Creates the holder through CreateIfUndefined when the field is still null, passing this
        /// controller. EndPoint below works the same way.
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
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

        /// <summary>
        /// Signed, unlike Length, so the linear transition length can carry a direction.
        /// </summary>
        public EntryHolder<SignedDistanceEntry> LinearTransitionLength
        {
            get { return m_linearTransitionLength; }
        }
        public EntryHolder<SlopeEntry> LinearTransitionSlope
        {
            get { return m_linearTransitionSlope; }
        }
        /// <summary>
        /// Backed by m_radiusRatio, the ratio between the back and ahead vertical curve parameters.
        /// </summary>
        public EntryHolder<NaturalRatioEntry> VCParameterRatio
        {
            get { return m_radiusRatio; }
        }
        public LinearEntity2d BackElement
        {
            get { return m_backElement; }
        }
        public LinearEntity2d AheadElement
        {
            get { return m_aheadElement; }
        }
        public OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType>> TransitionType
        {
            get { return m_transitionType; }
        }
        public OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection>> Direction
        {
            get { return m_direction; }
        }
        public OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.SplineParabolae>> SplineParabolae
        {
            get { return m_splineParabolae; }
        }

        public OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.LoopOption>> LoopOption
        {
            get { return m_loopOption; }
        }

        public OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> TruncateOption
        {
            get { return m_truncateOption; }
        }
        #endregion Public Properties

        #region Public access functions
        /// <summary>
        /// longSectionSpace must be non-null, because both the factory fallback and the constrained
        /// point factory are read from it. A non-null factory argument overrides the space's own
        /// profile entity factory.
        /// </summary>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;

            if (factory == null)
                m_factory = m_geometricSpace.GetProfileEntityFactory();
            else
                m_factory = factory;

            m_constrainedPointFactory = longSectionSpace.GetConstrainedPointEntity2dFactory();
        }
        /// <summary>
        /// Only stores the element. UpdateRule passes the elements to a rule only when it builds a
        /// new one, and never to an existing rule. SetAheadElement works the same way.
        /// </summary>
        public void SetBackElement(ProfileEntity element)
        {
            m_backElement = element;
        }
        public void SetAheadElement(ProfileEntity element)
        {
            m_aheadElement = element;
        }
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_startPointConstraint = pointConstraint;
        }
        /// <summary>
        /// Reports Point when no constraint has been set.
        /// </summary>
        public ConstructionConstraintMethod StartPointConstraintMethod
        {
            get
            {
                if (null == m_startPointConstraint)
                    return ConstructionConstraintMethod.Point;

                return m_startPointConstraint.Method;
            }
        }
        /// <summary>
        /// With no constraint set, each call returns a new default instance, so changes made to the
        /// returned object are not kept.
        /// </summary>
        public ConstructionConstraint StartPointConstraint
        {
            get
            {
                if (null == m_startPointConstraint)
                    return new ConstructionConstraint();

                return m_startPointConstraint;
            }
        }

        /// <summary>
        /// Sets the back vertical curve parameter value.
        /// </summary>
        /// <param name="val"></param>
        public void SetBackVCParameterValue(VerticalCurveParameterEntry val)
        {
            // Marks the back parameter as user-driven and forces the ArcTangentArc type onto the
            // rule. The holder's entry is handed over only if the rule has no back parameter yet,
            // so later calls leave the rule's existing entry in place.
            m_backVCParameter.IsPassive = false;
            m_transitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
            CurrentRule.SetTransitionType(m_transitionType.Entry);

            if (CurrentRule.BackVCParameter == null)
                CurrentRule.SetBackVCParameter(m_backVCParameter.Entry);
        }

        /// <summary>
        /// Sets the ahead vertical curve parameter value.
        /// </summary>
        /// <param name="val"></param>
        public void SetAheadVCParameterValue(VerticalCurveParameterEntry val)
        {
            // Same as the back version, except that the ArcTangentArc type changes only the local
            // entry here. The rule receives it at the next UpdateRule through SetTransitionType.
            m_aheadVCParameter.IsPassive = false;
            m_transitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
            if (CurrentRule.AheadVCParameter == null)
                CurrentRule.SetAheadVCParameter(m_aheadVCParameter.Entry);
        }

        /// <summary>
        /// Sets the back offset value.
        /// </summary>
        /// <param name="val"></param>
        public void SetBackOffsetValue(DeltaZEntry val)
        {
        }

        /// <summary>
        /// Sets the ahead offset value.
        /// </summary>
        /// <param name="val"></param>
        public void SetAheadOffsetValue(DeltaZEntry val)
        {
        }

        /// <summary>
        /// Hands the holder's entry to the rule only when the rule has no start point yet.
        /// SetEndPoint below follows the same rule.
        /// </summary>
        public void SetStartPoint()
        {
            if (CurrentRule.StartPoint == null)
                CurrentRule.SetStartPoint(m_startPoint.Entry);
        }

        public void SetEndPoint()
        {
            if (CurrentRule.EndPoint == null)
                CurrentRule.SetEndPoint(m_endPoint.Entry);
        }

        public void SetDirectionValue(int val)
        {
            // 0 maps to TowardsStartElementBeginPoint and 1 to TowardsStartElementEndPoint. Any
            // other integer keeps the current value, which is still pushed to the rule.
            switch (val)
            {
                case 0:
                    m_direction.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionDirection.TowardsStartElementBeginPoint;
                    break;
                case 1:
                    m_direction.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionDirection.TowardsStartElementEndPoint;
                    break;
                default:
                    break;
            }
            CurrentRule.SetDirection(m_direction.Entry);
        }

        public void SetSplineParabolae(int val)
        {
            // 0 maps to Parabolae and 1 to Spline; other integers leave the entry unchanged. Only
            // the local entry changes here, and no rule setter is called.
            switch (val)
            {
                case 0:
                    m_splineParabolae.Entry.Value = ProfileReverseTransitionRule.SplineParabolae.Parabolae;
                    break;
                case 1:
                    m_splineParabolae.Entry.Value = ProfileReverseTransitionRule.SplineParabolae.Spline;
                    break;
                default:
                    break;
            }
        }

        public void SetLoopOptionValue(int val)
        {
            // 1 maps to None, 2 to Back, 3 to Ahead and 4 to Both. Any other integer keeps the
            // current option, which is still pushed to the rule.
            switch (val)
            {
                case 3:
                    m_loopOption.Entry.Value = ProfileReverseTransitionRule.LoopOption.Ahead;
                    break;
                case 2:
                    m_loopOption.Entry.Value = ProfileReverseTransitionRule.LoopOption.Back;
                    break;
                case 4:
                    m_loopOption.Entry.Value = ProfileReverseTransitionRule.LoopOption.Both;
                    break;
                case 1:
                    m_loopOption.Entry.Value = ProfileReverseTransitionRule.LoopOption.None;
                    break;
            }

            CurrentRule.SetLoopOption(m_loopOption.Entry);
        }
        /// <summary>
        /// Sets the truncate option.
        /// </summary>
        /// <param name="val"></param>
        public void SetTruncateOptionValue(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, int val)
        {
            // A side is trimmable only if the helper allows it and its offset is zero. Example:
            // val 4, back trimmable, ahead offset 0.5 gives Back instead of Both.
            bool isBackElementTrimmable = Helpers.IsElementTrimmable(objectSpace, BackElement) && BackOffset.Entry.Value == 0;
            bool isAheadElementTrimmable = Helpers.IsElementTrimmable(objectSpace, AheadElement) && AheadOffset.Entry.Value == 0;

            // 1 is None, 2 Back, 3 Ahead and 4 Both. Each request is reduced to the sides that are
            // trimmable, and any other integer keeps the current option, which is still pushed to
            // the rule.
            switch (val)
            {
                case 1:
                    m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    break;
                case 4:   // Both 
                    if (isBackElementTrimmable && isAheadElementTrimmable)
                    {
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Both;
                    }
                    else if (isBackElementTrimmable)
                    {
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                    }
                    else if (isAheadElementTrimmable)
                    {
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                    }
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;

                    break;
                case 2:   // Back
                    if (isBackElementTrimmable)
                    {
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                    }
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;

                    break;
                case 3: // Ahead
                    if (isAheadElementTrimmable)
                    {
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                    }
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;

                    break;
            }

            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
        }
        /// <summary>
        /// Sets the transition type value
        /// </summary>
        /// <param name="val"></param>
        public void SetTransitionTypeValue(int val)
        {
            // 4 maps to ArcTangentArc, 6 to SymmetricalReverseCurve and 7 to
            // AsymmetricalReverseCurve. Other integers keep the current type. UpdateRule later
            // overwrites this value with one of two types.
            switch (val)
            {
                case 4:
                    m_transitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc;
                    break;
                case 7:
                    m_transitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.AsymmetricalReverseCurve;
                    break;
                case 6:
                    m_transitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.SymmetricalReverseCurve;
                    break;
            }
            CurrentRule.SetTransitionType(m_transitionType.Entry);
        }
        public void SetLinearTransitionSlopeValue(SlopeEntry val)
        {
            // Like the setters below, this hands the holder's entry to the rule only when the rule
            // lacks that entry. An entry the rule already holds is left as it is.
            if (CurrentRule.LinearTransitionSlope == null)
                CurrentRule.SetLinearTransitionSlope(m_linearTransitionSlope.Entry);
        }
        public void SetLinearTransitionLengthValue(SignedDistanceEntry val)
        {
            if (CurrentRule.LinearTransitionLength == null)
                CurrentRule.SetLinearTransitionLength(m_linearTransitionLength.Entry);
        }

        public void SetLengthValue(DistanceEntry val)
        {
            if (CurrentRule.Length == null)
                CurrentRule.SetLength(m_length.Entry);
        }
        /// <summary>
        /// Attaches the ratio holder's entry, which SetEntries may already have taken directly from
        /// the rule.
        /// </summary>
        public void SetVCParameterRatioValue(NaturalRatioEntry val)
        {
            if (CurrentRule.VCParameterRatio == null)
                CurrentRule.SetVCParameterRatio(m_radiusRatio.Entry);
        }

        public ValidablePointEntryHolder BackSnap
        {
            get
            {
                // Created on first access. UpdateRule passes only EntryIfValid to the rule.
                // AheadSnap below works the same way.
                ValidablePointEntryHolder.CreateIfUndefined(ref m_backSnap, this);
                return m_backSnap;
            }
        }
        public ValidablePointEntryHolder AheadSnap
        {
            get
            {
                ValidablePointEntryHolder.CreateIfUndefined(ref m_aheadSnap, this);
                return m_aheadSnap;
            }
        }
        #endregion Public access functions

        #region Class/UI data Syncronization
        public override void UpdateRule()
        {
            // Nothing can be built or updated until both joined elements are set.
            if (BackElement == null || AheadElement == null)
                return;

            // The type is recomputed on every call, replacing any value chosen through
            // SetTransitionTypeValue. It is AsymmetricalReverseCurve only when all four of back
            // VC, ahead VC, linear length and linear slope are passive. Example: a user-set back
            // VC parameter gives ArcTangentArc.
            TransitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc;

            if (BackVCParameter.IsPassive && AheadVCParameter.IsPassive && LinearTransitionLength.IsPassive &&
               LinearTransitionSlope.IsPassive)
                TransitionType.Entry.Value = ProfileReverseTransitionRule.ReverseTransitionType.AsymmetricalReverseCurve;

            if (CurrentRule == null)
            {
                // A first call builds the rule from the current entries, the elements and the
                // stored factories. Length, linear transition length, linear slope and end point
                // are not passed here, and the method returns without settling the switchable
                // entries.
                CurrentRule =
                    new ProfileReverseTransitionRule(CivilModel,
                        BackElement,
                        AheadElement,
                        BackOffset.Entry,
                        AheadOffset.Entry,
                        BackVCParameter.Entry,
                        AheadVCParameter.Entry,
                        StartPoint.Entry,
                        EndPoint.Entry,
                        SplineParabolae.Entry,
                        Direction.Entry,
                        TransitionType.Entry,
                        VCParameterRatio.Entry,
                        LoopOption.Entry,
                        BackSnap.EntryIfValid,
                        AheadSnap.EntryIfValid,
                        TruncateOption.Entry,
                        m_factory,
                        m_constrainedPointFactory);

                return;
            }

            ProfileReverseTransitionRule r = CurrentRule;

            // For an existing rule, snap points, start point, direction and type are pushed on
            // every call. The mutually exclusive drivers are then settled by
            // UpdateSwitchableEntries.
            r.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
            r.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);

            r.SetStartPoint(StartPoint.Entry);

            r.SetDirection(Direction.Entry);
            r.SetTransitionType(TransitionType.Entry);

            UpdateSwitchableEntries();
        }

        /// <summary>
        /// Update any entries that are switchable as part of mutually exclusive entries.
        /// </summary>
        public void UpdateSwitchableEntries()
        {
            // Needs a non-null CurrentRule, because every branch reads its entries.
            bool lengthDependantEntriesChanged = false;
            bool linearTransitionSlopeDependantEntriesChanged = false;
            bool endPointDependantEntriesChanged = false;
            bool linearTransitionLengthDependantEntriesChanged = false;

            // Handle switching of mutually exclusive entries.

            if (!Length.IsPassive)
            {
                if (CurrentRule.LinearTransitionSlope != null ||
                    CurrentRule.LinearTransitionLength != null ||
                    CurrentRule.EndPoint != null)
                    lengthDependantEntriesChanged = true;
            }
            else if (!LinearTransitionSlope.IsPassive)
            {
                if (CurrentRule.EndPoint != null ||
                    CurrentRule.LinearTransitionLength != null ||
                    CurrentRule.Length != null)
                    linearTransitionSlopeDependantEntriesChanged = true;
            }
            else if (!LinearTransitionLength.IsPassive)
            {
                if (CurrentRule.Length != null ||
                    CurrentRule.LinearTransitionSlope != null ||
                    CurrentRule.EndPoint != null)
                    linearTransitionLengthDependantEntriesChanged = true;
            }
            else
            {
                if (CurrentRule.LinearTransitionLength != null ||
                    CurrentRule.Length != null ||
                    CurrentRule.LinearTransitionSlope != null)
                    endPointDependantEntriesChanged = true;
            }

            if (lengthDependantEntriesChanged || linearTransitionSlopeDependantEntriesChanged || linearTransitionLengthDependantEntriesChanged || endPointDependantEntriesChanged)
            {
                // On a switch, the three distance and slope holders get new entry objects carrying
                // their current values. This detaches them from objects the rule may already hold.
                // The end point holder keeps its entry.
                m_length.Entry = new DistanceEntry(m_length.Entry.Value);
                m_linearTransitionLength.Entry = new SignedDistanceEntry(m_linearTransitionLength.Entry.Value);
                m_linearTransitionSlope.Entry = new SlopeEntry(m_linearTransitionSlope.Entry.Value);

                if (CurrentRule != null)
                {
                    ProfileEntity olTransition = TargetProfileEntity;
                }

                if (lengthDependantEntriesChanged)
                {
                    CurrentRule.SetLength(Length.Entry);
                }

                if (linearTransitionSlopeDependantEntriesChanged)
                {
                    CurrentRule.SetLinearTransitionSlope(LinearTransitionSlope.Entry);
                }

                if (linearTransitionLengthDependantEntriesChanged)
                {
                    CurrentRule.SetLinearTransitionLength(LinearTransitionLength.Entry);
                }

                if (endPointDependantEntriesChanged)
                {
                    CurrentRule.SetEndPoint(EndPoint.Entry);	// setting end point sets mutually exclusive entries
                }
            }

        }

        /// <summary>
        /// Sets entries
        /// </summary>
        private void SetEntries()
        {
            if (CurrentRule.BackVCParameter != null)
                m_backVCParameter = new EntryHolder<VerticalCurveParameterEntry>((VerticalCurveParameterEntry)CurrentRule.BackVCParameter.ShallowCopy());

            if (CurrentRule.AheadVCParameter != null)
                m_aheadVCParameter = new EntryHolder<VerticalCurveParameterEntry>((VerticalCurveParameterEntry)CurrentRule.AheadVCParameter.ShallowCopy());

            if (CurrentRule.BackOffset != null)
                m_backOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.BackOffset.ShallowCopy());

            if (CurrentRule.AheadOffset != null)
                m_aheadOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.AheadOffset.ShallowCopy());

            if (CurrentRule.StartPoint != null)
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.StartPoint, this);

            if (CurrentRule.EndPoint != null)
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint, this);

            if (CurrentRule.Length != null)
                m_length = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.Length.ShallowCopy());

            if (CurrentRule.LinearTransitionLength != null)
                m_linearTransitionLength = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.LinearTransitionLength.ShallowCopy());

            if (CurrentRule.LinearTransitionSlope != null)
                m_linearTransitionSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.LinearTransitionSlope.ShallowCopy());

            if (CurrentRule.TransitionType != null)
                m_transitionType = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType>>(CurrentRule.TransitionType);

            if (CurrentRule.Direction != null)
                m_direction = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection>>(CurrentRule.Direction);

            if (CurrentRule.SplineParabolas != null)
                m_splineParabolae = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.SplineParabolae>>(CurrentRule.SplineParabolas);

            if (CurrentRule.LoopOpton != null)
                m_loopOption = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.LoopOption>>(CurrentRule.LoopOpton);

            if (CurrentRule.VCParameterRatio != null)
                m_radiusRatio = new EntryHolder<NaturalRatioEntry>(CurrentRule.VCParameterRatio);

            if (CurrentRule.TruncateOption != null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
        }
        /// <summary>
        /// Assigns only fields that are still null, so repeated calls are harmless. Defaults are
        /// zero for distances, offsets and VC parameters, ratio 1, TowardsStartElementEndPoint,
        /// Parabolae, loop None, truncate None and ArcTangentArc.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (CurrentRule != null)
            {
                ProfileEntity banana = TargetProfileEntity;
            }

            if (m_backOffset == null)
                m_backOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0));

            if (m_aheadOffset == null)
                m_aheadOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0));

            if (m_backVCParameter == null)
                m_backVCParameter = new EntryHolder<VerticalCurveParameterEntry>(new VerticalCurveParameterEntry(0));

            if (m_aheadVCParameter == null)
                m_aheadVCParameter = new EntryHolder<VerticalCurveParameterEntry>(new VerticalCurveParameterEntry(0));

            if (m_startLength == null)
                m_startLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0));

            if (m_endLength == null)
                m_endLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0));

            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);

            if (m_length == null)
                m_length = new EntryHolder<DistanceEntry>(new DistanceEntry(0));

            if (m_linearTransitionLength == null)
                m_linearTransitionLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0));

            if (m_linearTransitionSlope == null)
                m_linearTransitionSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0));

            if (m_radiusRatio == null)
                m_radiusRatio = new EntryHolder<NaturalRatioEntry>(new NaturalRatioEntry(new Bentley.RalmeNo.Objects.Ratio(1)));

            if (m_direction == null)
                m_direction = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection>>
                    (new OptionEntry<ProfileReverseTransitionRule.ReverseTransitionDirection>(ProfileReverseTransitionRule.ReverseTransitionDirection.TowardsStartElementEndPoint));

            if (m_splineParabolae == null)
                m_splineParabolae = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.SplineParabolae>>
                    (new OptionEntry<ProfileReverseTransitionRule.SplineParabolae>(ProfileReverseTransitionRule.SplineParabolae.Parabolae));

            if (m_loopOption == null)
                m_loopOption = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.LoopOption>>
                    (new OptionEntry<ProfileReverseTransitionRule.LoopOption>(ProfileReverseTransitionRule.LoopOption.None));

            if (m_truncateOption == null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>
                    (new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None));

            if (m_transitionType == null)
                m_transitionType = new OptionEntryHolder<OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType>>
                    (new OptionEntry<ProfileReverseTransitionRule.ReverseTransitionType>(ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc));
        }

        /// <summary>
        /// Null entries
        /// </summary>
        private void NullEntries()
        {
            m_backOffset = null;

            m_aheadOffset = null;

            m_backVCParameter = null;

            m_aheadVCParameter = null;

            m_startLength = null;

            m_endLength = null;

            m_endPoint = null;

            m_startPoint = null;

            m_length = null;

            m_linearTransitionLength = null;

            m_linearTransitionSlope = null;

            m_radiusRatio = null;

            m_direction = null;

            m_splineParabolae = null;

            m_loopOption = null;

            m_truncateOption = null;

            m_transitionType = null;
        }

        /// <summary>
        /// Set passive entries
        /// </summary>
        private void SetPassiveEntries()
        {
            m_backVCParameter.IsPassive = !(CurrentRule.TransitionType.Value == ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc);
            m_aheadVCParameter.IsPassive = !(CurrentRule.TransitionType.Value == ProfileReverseTransitionRule.ReverseTransitionType.ArcTangentArc);

            m_endPoint.IsPassive = CurrentRule.EndPoint == null;
            m_startPoint.IsPassive = CurrentRule.StartPoint == null;

            m_length.IsPassive = CurrentRule.Length == null;
            m_linearTransitionLength.IsPassive = CurrentRule.LinearTransitionLength == null;
            m_linearTransitionSlope.IsPassive = CurrentRule.LinearTransitionSlope == null;

            UpdatePassiveEntries();
        }
        /// <summary>
        /// Returns null when there is no rule, instead of throwing.
        /// </summary>
        internal ProfileEntity TargetProfileEntity
        {
            get
            {
                if (CurrentRule == null)
                    return null;

                return CurrentRule.TargetProfileEntity;
            }
        }

        /// <summary>
        /// Rebuilds all holders from the current rule. The finally block guarantees defaults even
        /// if copying throws, and passive flags are set only on a normal exit.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }
        /// <summary>
        /// Passive entries show values the rule computes, through the rule's Get methods. For the
        /// VC parameters, only the passive side is refreshed. Example: back user-set and ahead
        /// passive means only ahead gets GetEndVCParameter.
        /// </summary>
        private void UpdatePassiveEntries()
        {
            if (m_linearTransitionSlope != null && m_linearTransitionSlope.IsPassive)
                m_linearTransitionSlope.Entry.SetParameter(new SlopeParameter(CurrentRule.GetLinearTransitionSlope()));

            if (m_linearTransitionLength != null && m_linearTransitionLength.IsPassive)
                m_linearTransitionLength.Entry.SetParameter(new SignedDistanceParameter(CurrentRule.GetLinearTransitionLength()));

            if (m_length != null && m_length.IsPassive)
                m_length.Entry.SetParameter(new DistanceParameter(CurrentRule.GetLength()));

            if (m_backVCParameter != null)
            {
                // Reads m_aheadVCParameter without a null check, which relies on
                // InitializeNullEntries filling both VC holders together.
                if (m_backVCParameter.IsPassive && m_aheadVCParameter.IsPassive)
                {
                    m_backVCParameter.Entry.SetParameter(new VerticalCurveParameter(CurrentRule.GetStartVCParameter()));
                    m_aheadVCParameter.Entry.SetParameter(new VerticalCurveParameter(CurrentRule.GetEndVCParameter()));
                }
                else if (m_backVCParameter.IsPassive && !m_aheadVCParameter.IsPassive)
                    m_backVCParameter.Entry.SetParameter(new VerticalCurveParameter(CurrentRule.GetStartVCParameter()));

                else if (!m_backVCParameter.IsPassive && m_aheadVCParameter.IsPassive)
                    m_aheadVCParameter.Entry.SetParameter(new VerticalCurveParameter(CurrentRule.GetEndVCParameter()));

            }

        }
        #endregion Class/UI data Syncronization

        /// <summary>
        /// Null when the rule's target space was not a LongSectionSpace and SetLongSectionSpace has
        /// not been called.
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
