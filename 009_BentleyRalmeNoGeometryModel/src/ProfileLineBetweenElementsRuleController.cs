/*
 * Holds the editable entries for a profile line transition that joins a back and an ahead linear
 * element, and moves them between the controller and its rule. Loading from an existing rule
 * copies the rule's offsets and options into holders, fills any holder still missing with
 * defaults, then derives the read-only length and slope from the target profile line. The Set
 * methods either store an element locally or push a held entry into the current rule. UpdateRule
 * builds a new rule from all held values, or refreshes only the two snap points on an existing
 * rule. SetLongSectionSpace must run before UpdateRule creates a rule, because only it assigns the
 * two factories the rule constructor receives.
 */
using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Controller for the profile line rule transition. The controller contains all the entries needed to activate a profile line transition between two linear elements.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true, StripAfterObfuscation = false, ApplyToMembers = true)]
    public class ProfileLineBetweenElementsRuleController : GeometricRuleController<ProfileLineBetweenElementsRule>, IProfileEntityRuleControler
    {
        #region Private Fields

        /// <summary>
        /// Offsets are DeltaZ entries; a nonzero offset on either side makes that side
        /// non-trimmable in SetTruncateOptionValue.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_backOffset;
        private EntryHolder<DeltaZEntry> m_aheadOffset;
        private ValidablePointEntryHolder m_backSnap;
        private ValidablePointEntryHolder m_aheadSnap;
        /// <summary>
        /// Elements are held here until UpdateRule passes them to a new rule; changing them later
        /// does not touch an existing rule.
        /// </summary>
        private LinearEntity2d m_aheadElement;
        private LinearEntity2d m_backElement;
        /// <summary>
        /// Length and slope are derived, not edited: they are rebuilt at zero by
        /// InitializeNullEntries and from the target line by UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<SignedDistanceEntry> m_lineLength;
        private EntryHolder<SlopeEntry> m_lineSlope;
        private OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> m_truncateOption;
        private OptionEntryHolder<OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection>> m_transitionSolution;
        /// <summary>
        /// Geometric space exposed through the GeometricSpace override; set by the rule constructor
        /// or by SetLongSectionSpace.
        /// </summary>
        private SectionSpace m_geometricSpace;
        /// <summary>
        /// Both factories are assigned only in SetLongSectionSpace and are handed to the rule
        /// constructor in UpdateRule.
        /// </summary>
        private BaseProfileEntityFactory m_factory;
        private IConstrainedPointEntity2dFactory m_constrainedPointFactory;
        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new controller with default entries.
        /// </summary>
        public ProfileLineBetweenElementsRuleController()
        {
            // With no rule to read, every holder gets its default: zero offsets, truncation None,
            // solution Two.
            InitializeNullEntries();
        }

        /// <summary>
        /// Creates a controller for an existing rule.
        /// </summary>
        public ProfileLineBetweenElementsRuleController(IObjectTracker objectSpace, ProfileLineBetweenElementsRule rule)
            : base(objectSpace, rule)
        {
            // The finally block makes sure every holder is non-null before an exception leaves the
            // constructor.
            try
            {
                // This value is replaced by the assignment after SetPassiveEntries, so the later
                // one is what the controller keeps.
                m_geometricSpace = rule.TargetTwoDSpace as LongSectionSpace;
                SetEntries();
                m_backElement = rule.BackElement;
                m_aheadElement = rule.AheadElement;
            }
            finally
            {
                // Fills only holders SetEntries left null, such as an offset the rule does not
                // carry.
                InitializeNullEntries();
            }

            // Needs the rule's target profile entity, since UpdatePassiveEntries dereferences it.
            SetPassiveEntries();
            m_geometricSpace = rule.TargetProfileEntity.GeometricSpace as SectionSpace;
        }
        #endregion

        #region Public Methods

        /// <inheritdoc/>
        public EntryHolder<SignedDistanceEntry> LineLength { get { return m_lineLength; } }

        /// <inheritdoc/>
        public EntryHolder<SlopeEntry> LineSlope { get { return m_lineSlope; } }

        /// <inheritdoc/>
        public EntryHolder<DeltaZEntry> AheadOffset { get { return m_aheadOffset; } }

        /// <inheritdoc/>
        public EntryHolder<DeltaZEntry> BackOffset { get { return m_backOffset; } }

        /// <inheritdoc/>
        public OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> TruncateOption { get { return m_truncateOption; } }

        /// <inheritdoc/>
        public OptionEntryHolder<OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection>> TransitionSolution { get { return m_transitionSolution; } }

        /// <inheritdoc/>
        public LinearEntity2d AheadElement { get { return m_aheadElement; } }

        /// <inheritdoc/>
        public LinearEntity2d BackElement { get { return m_backElement; } }
        #endregion

        #region Private Methods

        /// <inheritdoc/>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;
            // A caller-supplied factory takes precedence; otherwise the space provides one, so the
            // space must not be null.
            if (factory == null)
                m_factory = m_geometricSpace.GetProfileEntityFactory();
            else
                m_factory = factory;

            m_constrainedPointFactory = m_geometricSpace.GetConstrainedPointEntity2dFactory();
        }

        /// <inheritdoc/>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }

        /// <inheritdoc/>
        public void SetAheadElement(LinearEntity2d aheadElement)
        {
            m_aheadElement = aheadElement;
        }

        /// <inheritdoc/>
        public void SetBackElement(LinearEntity2d backElement)
        {
            m_backElement = backElement;
        }

        /// <inheritdoc/>
        public void SetAheadOffset(DeltaZEntry val)
        {
            // The argument is not read; the entry already held in AheadOffset is sent, and the
            // rule adds it or replaces its own with a shallow copy.
            CurrentRule.SetAheadOffset(m_aheadOffset.Entry);
        }

        /// <inheritdoc/>
        public void SetBackOffset(DeltaZEntry val)
        {
            // As with the ahead side, the held BackOffset entry is sent rather than the argument.
            CurrentRule.SetBackOffset(m_backOffset.Entry);
        }

        /// <inheritdoc/>
        public void SetTruncateOptionValue(IObjectTracker objectSpace, int val)
        {
            // A side counts as trimmable only when the helper accepts the element and its offset
            // is exactly zero.
            bool isBackElementValid = Helpers.IsElementTrimmable(objectSpace, BackElement) && BackOffset.Entry.Value == 0;
            bool isAheadElementValid = Helpers.IsElementTrimmable(objectSpace, AheadElement) && AheadOffset.Entry.Value == 0;

            // The integer codes are 1 None, 2 Back, 3 Ahead, 4 Both; any other value leaves the
            // option unchanged, though it is still pushed to the rule.
            switch (val)
            {
                case 1: //NONE
                    m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    break;
                // Both is narrowed to the sides that qualify; for example, if the back is
                // trimmable but the ahead offset is 0.5, the result is Back.
                case 4: //Both
                    if (!isBackElementValid && !isAheadElementValid)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    else if (!isBackElementValid)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                    else if (!isAheadElementValid)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Both;
                    break;

                case 2: //Back
                    if (!isBackElementValid)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                    break;

                case 3: //Ahead
                    if (!isAheadElementValid)
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                    else
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                    break;
            }
            // Requires a current rule; the chosen option always reaches the rule, even when it was
            // downgraded to None.
            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
        }


        /// <inheritdoc/>
        public ValidablePointEntryHolder BackSnap { get { ValidablePointEntryHolder.CreateIfUndefined(ref m_backSnap, this); return m_backSnap; } }

        /// <inheritdoc/>
        public ValidablePointEntryHolder AheadSnap { get { ValidablePointEntryHolder.CreateIfUndefined(ref m_aheadSnap, this); return m_aheadSnap; } }

        #endregion

        /// <inheritdoc/>
        public override void UpdateRule()
        {
            // A null rule means nothing has been created yet, so the full constructor is used with
            // all held entries and factories.
            if (this.CurrentRule == null)  //new rule
            {
                this.CurrentRule = new ProfileLineBetweenElementsRule(CivilModel, m_backElement, BackOffset.Entry, m_aheadElement, AheadOffset.Entry, BackSnap.EntryIfValid, AheadSnap.EntryIfValid, this.TransitionSolution.Entry, this.TruncateOption.Entry, this.m_factory, m_constrainedPointFactory);
            }
            else
            {
                //Only these entries are switchable
                ProfileLineBetweenElementsRule rule = this.CurrentRule;
                // Only the snap points are switchable on an existing rule; if the held snap yields
                // null, the rule removes its existing snap entry.
                rule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
                rule.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);
            }
        }

        /// <inheritdoc/>
        public void UpdateSwitchableEntries()
        {
        }

        #region Internal Methods

        /// <inheritdoc/>
        internal void SetEntries()
        {
            // Offsets are wrapped in shallow copies, whereas the truncate and solution option
            // entries are passed to their holders as they are.
            if (this.CurrentRule.AheadOffset != null)
                m_aheadOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)(this.CurrentRule.AheadOffset).ShallowCopy());

            if (this.CurrentRule.BackOffset != null)
                m_backOffset = new EntryHolder<DeltaZEntry>((DeltaZEntry)(this.CurrentRule.BackOffset).ShallowCopy());

            if (this.CurrentRule.TruncateOption != null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(this.CurrentRule.TruncateOption);

            if (this.CurrentRule.SolutionSelect != null)
                m_transitionSolution = new OptionEntryHolder<OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection>>(CurrentRule.SolutionSelect);
        }

        /// <inheritdoc/>
        internal void InitializeNullEntries()
        {
            // Defaults read the current rule's offsets when a rule has them, otherwise zero; the
            // transition solution defaults to Two and truncation to None.
            if (m_aheadOffset == null)
                m_aheadOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.AheadOffset != null ? new DeltaZEntry(CurrentRule.AheadOffset.Value) : new DeltaZEntry(0.0));

            // Each default applies only when its holder is null, so entries already loaded from
            // the rule are kept.
            if (m_backOffset == null)
                m_backOffset = new EntryHolder<DeltaZEntry>(CurrentRule != null && CurrentRule.BackOffset != null ? new DeltaZEntry(CurrentRule.BackOffset.Value) : new DeltaZEntry(0.0));

            if (m_truncateOption == null)
                m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None));

            if (m_transitionSolution == null)
                m_transitionSolution = new OptionEntryHolder<OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection>>(new OptionEntry<ProfileLineBetweenElementsRule.SolutionSelection>(ProfileLineBetweenElementsRule.SolutionSelection.Two));

            // Length and slope are reset on every call, whether or not other holders already
            // existed.
            m_lineLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));
            m_lineSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0.0));
        }

        /// <inheritdoc/>
        internal void SetPassiveEntries()
        {
            // Offsets and solution are editable; the derived length and slope are then refreshed.
            m_aheadOffset.IsPassive = false;
            m_backOffset.IsPassive = false;
            m_transitionSolution.IsPassive = false;

            this.UpdatePassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
            // Only a ProfileLine base geometry yields values; any other geometry leaves the zero
            // length and slope in place.
            var plAC = CurrentRule.TargetProfileEntity.BaseProfileGeometry as ProfileLine;
            if (plAC != null)
            {
                // Length is the horizontal extent regardless of direction; for example, start X
                // 160 and end X 100 give 60.
                this.m_lineLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(Math.Abs(plAC.EndPoint.Coordinates.X - plAC.StartPoint.Coordinates.X)));
                this.m_lineSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(plAC.Slope));
            }
        }

        /// <inheritdoc/>
        internal void NullEntries()
        {
            // The truncate option is not cleared here, so it survives a reload unless the rule
            // supplies its own.
            m_aheadOffset = null;
            m_backOffset = null;
            m_transitionSolution = null;
        }

        private ProfileEntity TargetProfileEntity
        {
            get
            {
                // With no rule yet, there is no target entity to return.
                if (this.CurrentRule == null)
                    return null;

                return this.CurrentRule.TargetProfileEntity;
            }
        }

        protected override void UpdateEntries()
        {
            // Clearing first forces SetEntries to reload offsets and solution from the rule
            // instead of keeping stale holders.
            try
            {
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // Runs only if loading succeeded, recomputing the derived length and slope.
            SetPassiveEntries();
        }

        /// <inheritdoc/>
        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }

        public static LinearElement GetBackGeometryEnd(LinearEntity2d profileEntity)
        {
            // The cast yields null for simple geometry, which falls through to the base geometry.
            var subEntity = profileEntity.BaseGeometry as ProfileComplex;

            // An empty complex is treated like simple geometry and returns the base geometry
            // itself.
            if (subEntity != null && subEntity.GetSubProfileElements().Length > 0)
            {
                // The last sub-element is the piece at the back element's end, where the
                // transition attaches.
                return subEntity.GetSubProfileElements()[subEntity.GetSubProfileElements().Length - 1];
            }

            return profileEntity.BaseGeometry;
        }

        static public LinearElement GetAheadGeometryStart(LinearEntity2d profileEntity)
        {
            var subEntity = profileEntity.BaseGeometry as ProfileComplex;

            if (subEntity != null && subEntity.GetSubProfileElements().Length > 0)
            {
                // The first sub-element is the piece at the ahead element's start, where the
                // transition attaches.
                return subEntity.GetSubProfileElements()[0];
            }

            return profileEntity.BaseGeometry;
        }
        #endregion
    }
}
