/*
 * Holds editable copies of a ProfileLineToElementRule's inputs: offset, slope, delta slope,
 * length, end point, through point, truncation and solution selection. It writes them back into
 * the rule. Each holder's IsPassive flag marks whether the value drives the rule or is only shown,
 * and passive values are refreshed from the rule's computed line. On construction and in
 * UpdateEntries, the holders are cleared, copied from the rule, filled with defaults for anything
 * the rule lacks, and then flagged passive or active. UpdateRule either builds a new rule,
 * choosing the constructor by the first active value among slope, length and delta slope, or
 * writes the active values into the existing rule.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel

    {
    public class ProfileLineToElementRuleController : BackElementProfileRuleControler<ProfileLineToElementRule>
        {


        /// <summary>
        /// The values 2 and 1 match the rule's enum numerically, which lets UpdateRule and
        /// SetEntries convert between the two with plain casts.
        /// </summary>
        public enum LineToSolutionSelection { Back = 2, Ahead = 1 }; // Same as ProfileLineToElementRule.SolutionSelection, but without UNINITIALIZED


        EntryHolder<SlopeEntry> m_deltaSlope;
        EntryHolder<SlopeEntry> m_slope;
        EntryHolder<SignedDistanceEntry> m_deltaX;
        PointEntryHolder m_endPoint;
        OptionEntryHolder<OptionEntry<LineToSolutionSelection>> m_solutionSelection;
		/// <summary>
		/// Copied from m_solutionSelection in UpdateRule, then handed to a new rule's constructor
		/// or copied into an existing rule's selection.
		/// </summary>
		OptionEntry<ProfileLineToElementRule.SolutionSelection> m_profileToSolutionSelection; // Same as m_solutionSelection, but for underlaying model

        SectionSpace m_geometricSpace;
        /// <summary>
        /// Set by SetLongSectionSpace and passed, together with the constrained point factory, to a
        /// newly created rule in UpdateRule.
        /// </summary>
        BaseProfileEntityFactory m_factory;
        IConstrainedPointEntity2dFactory m_constrainedPointFactory      ;

        // Only required due to bugged GeometricRuleController users of this Controller.
        PointEntryHolder m_endOffsetPoint;
        PointEntryHolder m_thruPoint;

        /// <summary>
        /// With no rule, InitializeNullEntries gives every holder its zero or default value.
        /// </summary>
        public ProfileLineToElementRuleController()
            {
            InitializeNullEntries();
            }

        public ProfileLineToElementRuleController(IObjectTracker objectSpace, ProfileLineToElementRule rule):
            base(objectSpace, rule)
            {
            // The try/finally makes sure every holder exists even if copying from the rule throws;
            // SetPassiveEntries below dereferences all of them.
            try
                {
                // This value is replaced at the end of the constructor by the space of the rule's
                // target profile entity.
                m_geometricSpace = rule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();
                m_backElement = rule.BackElement as ProfileEntity;
                }
            finally
                {
                InitializeNullEntries();
                }
            SetPassiveEntries();

            // Set the geometric space last
            m_geometricSpace = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
            }

        public EntryHolder<SlopeEntry> DeltaSlope
            {
            get { return m_deltaSlope; }
            }

        public EntryHolder<SlopeEntry> Slope
            {
            get { return m_slope; }
            }

        public EntryHolder<SignedDistanceEntry> Length
            {
            get { return m_deltaX; }
            }

        public OptionEntryHolder<OptionEntry<LineToSolutionSelection>> SolutionSelection
            {
            get { return m_solutionSelection; }
            }

        public PointEntryHolder EndPoint
            {
            get
                {
                // Creates the holder on first access if it is not yet defined, so callers never
                // receive null.
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
                }
            }

        public PointEntryHolder EndOffsetPoint // Only required due to bugged GeometricRuleController users of this Controller
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_endOffsetPoint, this);
                return m_endOffsetPoint;
                }
            }

        public PointEntryHolder ThruPoint // Only required due to bugged GeometricRuleController users of this Controller
            {
            get
                {
                PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
                return m_thruPoint;
                }
            }

        public override void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
            {
            // Without a factory argument, the space's own profile entity factory is used. The
            // constrained point factory always comes from the space.
            m_geometricSpace = longSectionSpace;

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

        public override void Install(IObjectTracker objectSpace, CivilModel civilModel)
            {
            InstallInternal(objectSpace, civilModel);
            }

        // Setters for converting between IsPassive options
        public void SetLength(SignedDistanceEntry val)
            {
            // Only the length flag changes and slope keeps its state. UpdateSwitchableEntries
            // checks slope before length, so length drives the rule only when slope is already
            // passive.
            m_deltaX.IsPassive = false;
            UpdateSwitchableEntries();
            }
        
        public void SetDeltaSlope(SlopeEntry val)
            {
            // Delta slope drives, and slope and length are made passive so that
            // UpdateSwitchableEntries reaches the delta slope branch.
            m_deltaSlope.IsPassive = false;
            m_slope.IsPassive = true;
            m_deltaX.IsPassive = true;
            UpdateSwitchableEntries();
            }

        public void SetSlope(SlopeEntry val)
            {
            m_slope.IsPassive = false;
            m_deltaX.IsPassive = true;
            UpdateSwitchableEntries();
            }

        public void SetEndPoint()
            {
            // Slope and length become passive while the delta slope flag is left as is. If delta
            // slope is still active, its branch runs, which also writes the end point; otherwise
            // the through point and end point branch runs.
            m_slope.IsPassive = true;
            m_deltaX.IsPassive = true;
            UpdateSwitchableEntries();
            }

        public void SetThruPoint()
            {
            // Writes the through point entry straight into the rule without changing any IsPassive
            // flag.
            CurrentRule.SetThruPoint(m_thruPoint.Entry);
            }

        /// <summary>
        /// Maps a numeric choice. 1 turns truncation off. 2 asks for back trimming but falls back
        /// to None unless the back element is trimmable and the offset is exactly 0.0. Any other
        /// value keeps the current option. The option is written to the rule in every case.
        /// </summary>
        public void SetTruncateOptionValue(IObjectTracker objectSpace, int val)
            {
            bool bIsBackElementTrimable = Helpers.IsElementTrimmable(objectSpace, BackElement);
            bool offsetIsOk = Offset.Entry.Value == 0.0;

            switch (val)
                {
                case 1: // Off
                    m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    break;
                case 2: // back
                    if (bIsBackElementTrimable && offsetIsOk)
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.Back;
                    else
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    break;
                default:
                    break;
                }
            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
            }


        public override void UpdateRule()
            {
            // A plain numeric cast, valid because both enums use 1 for Ahead and 2 for Back.
            m_profileToSolutionSelection.Value = (ProfileLineToElementRule.SolutionSelection) m_solutionSelection.Entry.Value;
            // A new rule is built by the first active input in the order slope, length, delta
            // slope; if all three are passive, the end point and through point pair is used.
            if (CurrentRule == null)
                {
                if (!Slope.IsPassive)
                    {
                    // The signed length entry is passed as a DistanceEntry for the slope-based
                    // constructor.
                    CurrentRule = new ProfileLineToElementRule(CivilModel, m_backElement, Offset.Entry, Slope.Entry, (DistanceEntry)Length.Entry, BackSnap.EntryIfValid,
                        m_truncateOption.Entry, m_profileToSolutionSelection, m_factory, m_constrainedPointFactory);
                    }
                else if (!Length.IsPassive)
                    {
                    CurrentRule = new ProfileLineToElementRule(CivilModel, m_backElement, Offset.Entry, EndPoint.Entry, Length.Entry, BackSnap.EntryIfValid,
                        m_truncateOption.Entry, m_profileToSolutionSelection, m_factory, m_constrainedPointFactory);
                    }
                else if (!DeltaSlope.IsPassive)
                    {
                    CurrentRule = new ProfileLineToElementRule(CivilModel, m_backElement, Offset.Entry, EndPoint.Entry, DeltaSlope.Entry, BackSnap.EntryIfValid,
                        m_truncateOption.Entry, m_profileToSolutionSelection, m_factory, m_constrainedPointFactory);
                    }
                else // require 3 
                    {
                    CurrentRule = new ProfileLineToElementRule(CivilModel, m_backElement, Offset.Entry, EndPoint.Entry, ThruPoint.Entry, BackSnap.EntryIfValid,
                        m_truncateOption.Entry, m_profileToSolutionSelection, m_factory, m_constrainedPointFactory);
                    }
                }
            else
                {
                // On an existing rule, only the back snap point and solution selection are written
                // here; the other inputs go through UpdateSwitchableEntries.
                var rule = CurrentRule;

                rule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
                rule.SolutionSelect.Value = m_profileToSolutionSelection.Value;
                UpdateSwitchableEntries();
                }
            }

        /// <summary>
        /// Uses the same priority as UpdateRule. Active slope writes the slope, plus the length
        /// when the rule has none. Active length writes the length and end point. Active delta
        /// slope writes the end point, plus the delta slope when the rule already has a through
        /// point, length or delta slope. Otherwise the through point and end point are written.
        /// </summary>
        public void UpdateSwitchableEntries()
            {
            bool bThru = false;

            bool bSetEndPoint = false;
            bool bSetThruPoint = false;
            bool bSetSlope = false;
            bool bSetLength = false;

            if (!Slope.IsPassive)
                {
                if (CurrentRule.Length == null)
                    bSetLength = true;
                bSetSlope = true;
                }
            else if (!Length.IsPassive)
                {
                bSetLength = true;
                bSetEndPoint = true;
                }
            else if (!DeltaSlope.IsPassive)
                {
                // Delta slope is written only when the rule already uses a through point, a
                // length or a delta slope.
                if (CurrentRule.ThruPoint != null || CurrentRule.Length != null || CurrentRule.DeltaSlope != null)
                    bThru = true;
                bSetEndPoint = true;
                }
            else
                {
                // Through point and end point define the line, so both are written.
                bSetThruPoint = true;
                bSetEndPoint = true;
                }
            
            // The end point alone does not trigger writing. When only bSetEndPoint is set (delta
            // slope active on a rule with no through point, length or delta slope), nothing is
            // written. Writes happen in the order delta slope, length, through point, slope, end
            // point.
            if (bThru || bSetLength || bSetThruPoint || bSetSlope)
                {
                if (bThru)
                    CurrentRule.SetDeltaSlope(DeltaSlope.Entry);
                if (bSetLength)
                    CurrentRule.SetDeltaX(Length.Entry);
                if (bSetThruPoint)
                    CurrentRule.SetThruPoint(ThruPoint.Entry);
                if (bSetSlope)
                    CurrentRule.SetSlope(Slope.Entry);
                if (bSetEndPoint)
                    {
                    CurrentRule.SetEndPoint(EndPoint.Entry);
                    }
                }
            }


        /// <summary>
        /// Puts each entry the rule has into a new holder, mostly as shallow copies. Entries the
        /// rule lacks leave their holder unchanged, which is null after NullEntries. The truncate
        /// holder is given the rule's own option entry, not a copy. Solution selection is rebuilt
        /// by casting to the controller's enum.
        /// </summary>
        private void SetEntries()
            {
            if (CurrentRule.EndPoint != null)
                {
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint, this);
                }
            if (CurrentRule.BackOffset != null)
                {
                m_backOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.BackOffset.ShallowCopy());
                }
            if (CurrentRule.ThruPoint != null)
                {
                m_thruPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.ThruPoint, this);
                }
            if (CurrentRule.Length != null)
                {
                m_deltaX = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.Length.ShallowCopy());
                }
            if (CurrentRule.DeltaSlope != null)
                {
                m_deltaSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.DeltaSlope.ShallowCopy());
                }
            if (CurrentRule.Slope != null)
                {
                m_slope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.Slope.ShallowCopy());
                }
            if (CurrentRule.TruncateOption != null)
                {
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
                }
            if (CurrentRule.SolutionSelect != null)
                {
				m_solutionSelection = new OptionEntryHolder<OptionEntry<LineToSolutionSelection>>(new OptionEntry<LineToSolutionSelection>((LineToSolutionSelection) CurrentRule.SolutionSelect.Value));
                }
            }

        /// <summary>
        /// Fills any holder that is still null. Back offset, length, delta slope and slope take the
        /// rule's current values when a rule exists, and 0.0 otherwise; for example, with no rule
        /// m_deltaX holds 0.0. Truncation defaults to None and both solution selections default to
        /// Ahead.
        /// </summary>
        private void InitializeNullEntries()
            {
            if (m_backOffset == null)
                m_backOffset = new EntryHolder<DeltaZEntry>((CurrentRule != null && CurrentRule.BackOffset != null) ? new DeltaZEntry(CurrentRule.BackOffset.Value) : new DeltaZEntry(0.0));

            if (m_deltaX == null)
                m_deltaX = new EntryHolder<SignedDistanceEntry>((CurrentRule != null) ? new SignedDistanceEntry(CurrentRule.GetLength()) : new SignedDistanceEntry(0.0));

            if (m_deltaSlope == null)
                m_deltaSlope = new EntryHolder<SlopeEntry>((CurrentRule != null) ? new SlopeEntry(CurrentRule.GetDeltaSlope()) : new SlopeEntry(0.0));

            if (m_slope == null)
                m_slope = new EntryHolder<SlopeEntry>((CurrentRule != null) ? new SlopeEntry(CurrentRule.GetSlope()) : new SlopeEntry(0.0));

            if (m_truncateOption == null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>>(
                    new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None));

            if (m_solutionSelection == null)
                m_solutionSelection = new OptionEntryHolder<OptionEntry<LineToSolutionSelection>>(new
                    OptionEntry<LineToSolutionSelection>(LineToSolutionSelection.Ahead));

            if (m_profileToSolutionSelection == null)
                m_profileToSolutionSelection = new
                    OptionEntry<ProfileLineToElementRule.SolutionSelection>(ProfileLineToElementRule.SolutionSelection.Ahead);

            // Only required due to bugged GeometricRuleController users of this Controller.
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endOffsetPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_thruPoint, this);
            }

        /// <summary>
        /// Back offset and solution selection always drive. Length, delta slope, slope and end
        /// point drive only when the rule stores them; all others become passive and are then
        /// filled from the line geometry.
        /// </summary>
        private void SetPassiveEntries()
            {
            // Ensure that the select entries are now concrete.
            m_backOffset.IsPassive = false;
            m_deltaX.IsPassive = CurrentRule.Length == null;
            m_deltaSlope.IsPassive = CurrentRule.DeltaSlope == null;
            m_solutionSelection.IsPassive = false;
            m_slope.IsPassive = CurrentRule.Slope == null;
            EndPoint.IsPassive = CurrentRule.EndPoint == null;

            UpdatePassiveEntries();
             }
        /// <summary>
        /// Overwrites only the passive values; when there is no rule or the rule returns no line,
        /// they keep their current values.
        /// </summary>
        private void UpdatePassiveEntries()
            {
            if (CurrentRule != null)
                {
                ProfileLine lineGeometry = CurrentRule.GetLineGeometry();
                if (lineGeometry != null)
                    {
                    // Slope and length come from the line's Slope and DeltaX. A passive end point
                    // takes the line's start point when the rule solves Back, and its end point
                    // otherwise.
                    if (m_slope.IsPassive)
                        m_slope.Entry.SetParameter(new SlopeParameter(lineGeometry.Slope));
                    if (m_deltaX.IsPassive)
                        m_deltaX.Entry.SetParameter(new SignedDistanceParameter(lineGeometry.DeltaX));
                    // Since we pass forward back to back - forward and back go out of sync
                    // do some fancy logic to avoid trouble while converting direction
                    if (EndPoint.IsPassive)
                        EndPoint.Entry.Value = CurrentRule.SolutionSelect.Value == ProfileLineToElementRule.SolutionSelection.Back ?
                            lineGeometry.StartPoint.Coordinates :
                            lineGeometry.EndPoint.Coordinates;

                    }
                }
            }

        /// <summary>
        /// Clears the holders so that SetEntries starts fresh. m_truncateOption and
        /// m_profileToSolutionSelection are not cleared, so a rule without a truncate option keeps
        /// the previous holder.
        /// </summary>
        private void NullEntries()
            {
            m_backOffset = null;
            m_deltaX = null;
            m_deltaSlope = null;
            m_slope = null;
            m_endPoint = null;
            m_solutionSelection = null;

            // Only required due to bugged GeometricRuleController users of this Controller.
            m_endOffsetPoint = null;
            m_thruPoint = null;
            }

        /// <summary>
        /// Null when there is no rule, no target, or the target's state is not Valid.
        /// </summary>
        private ProfileEntity TargetProfileEntity
            {
            get
                {
                if (CurrentRule == null || CurrentRule.TargetProfileEntity == null || CurrentRule.TargetProfileEntity.State != State.Valid)
                    return null;

                return CurrentRule.TargetProfileEntity;

                }
            }
        /// <summary>
        /// Runs the same clear, copy, default and flag sequence as the constructor, with the
        /// finally block making sure holders exist before SetPassiveEntries.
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
        /// Comes from the constructor or from SetLongSectionSpace; it is null for a
        /// default-constructed controller until SetLongSectionSpace runs.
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
