using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Windows.Forms;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// ProfileRuleController for BestFitProfileRule
    /// </summary>
    public class BestFitProfileRuleController : BaseProfileByRangeOffsetRuleController<BestFitProfileRule>
        {
        /// <summary>
        /// This bool is used when the user wants to totally reset the rule and start editing a new one using the same method
        /// </summary>
        private bool m_forceNewRuleOnUpdate = false;

        private ProfileEntity m_profileCenter;
        private OptionEntryHolder<OptionEntry<BestFitProfileOption>> m_bestFit;
        private EntryHolder<DeltaZEntry> m_upperEnvelope;
        private EntryHolder<DeltaZEntry> m_lowerEnvelope;
        private EntryHolder<DistanceEntry> m_desirableCrestLength;
        private EntryHolder<DistanceEntry> m_desirableSagLength;
        private EntryHolder<DistanceEntry> m_minimumLength;

        #region Constructors

        /// <summary>
        /// Constructor without any parameters
        /// </summary>
        public BestFitProfileRuleController() : base()
            {
            // With no rule to read from, every entry starts from its default: multi-element best
            // fit and zero for each envelope and length.
            InitializeNullEntries(null, null);
            }

        /// <summary>
        /// Constructor need a <see cref="BestFitProfileRule"/> to edit
        /// </summary>
        /// <param name="objectSpace"> The object space the data will lie in.</param>
        /// <param name="rule"> The rule to edit.</param>
        public BestFitProfileRuleController(IObjectTracker objectSpace, BestFitProfileRule rule) : base(objectSpace, rule)
            {
            // If SetEntries throws partway, the finally block still fills every holder left null,
            // so the controller never holds null entries.
            try
                {
                SetEntries();
                }
            finally
                {
                InitializeNullEntries(null, null);
                }

            // Runs after the try block so that every holder it touches is already non-null.
            SetPassiveEntries();
            }

        #endregion

        /// <summary>
        /// Set the <see cref="ProfileEntity"/> which is the center of the BestFit Rule
        /// </summary>
        /// <param name="profile"> <see cref="ProfileEntity"/> which is the center of the BestFit Rule.</param>
        public void SetProfileCenter(ProfileEntity profile)
            {
            m_profileCenter = profile;
            }

        /// <summary>
        /// Set the best fit option (single or multi-element) .
        /// </summary>
        /// <param name="val">3 = multi-element, 4 = single element.</param>
        public void SetBestFitOption (int val)
            {
            // Only 3 and 4 are mapped; any other value leaves the current option unchanged.
            if (val == 3)
                m_bestFit.Entry.Value = BestFitProfileOption.MultiElementBestFit;
            if (val == 4)
                m_bestFit.Entry.Value = BestFitProfileOption.SingleElementBestFit;
            }

        /// <summary>
        /// Set the upper envelope value
        /// </summary>
        /// <param name="val">Value for the DeltaZEntry.</param>
        public void SetUpperEnvelope(DeltaZEntry val)
            {
            // This replaces the entry inside the holder instead of the holder, so anything bound
            // to UpperEnvelope keeps its reference.
            m_upperEnvelope.Entry = val;
            }

        /// <summary>
        /// Set the lower envelope value
        /// </summary>
        /// <param name="val">Value for the DeltaZEntry.</param>
        public void SetLowerEnvelope(DeltaZEntry val)
            {
            m_lowerEnvelope.Entry = val;
            }

        /// <summary>
        /// Set the Desirable Crest Length
        /// </summary>
        /// <param name="val">Value for the Desirable Crest Length.</param>
        public void SetDesirableCrestLength(DistanceEntry val)
            {
            m_desirableCrestLength.Entry = val;
            }

        /// <summary>
        /// Set the Desirable Sag Length
        /// </summary>
        /// <param name="val">Value for the Desirable Sag Length.</param>
        public void SetDesirableSagLength(DistanceEntry val)
            {
            m_desirableSagLength.Entry = val;
            }

        /// <summary>
        /// Set the Minimum Length Entry
        /// </summary>
        /// <param name="val">Value for the Min Curve Length.</param>
        public void SetMinimumLength(DistanceEntry val)
            {
            m_minimumLength.Entry = val;
            }

        /// <summary>
        /// this method is called when the user wants to edit a completely new rule but use the same controller
        /// </summary>
        /// <remarks> Make sure to call updateRule() after this method </remarks>
        public bool ForceNewRuleOnUpdate { set { m_forceNewRuleOnUpdate = value; } }

        /// <inheritdoc/>
        public override void UpdateRule()
            {
            //if currentrule is null or ForceNewRule is set then create new rule
            if ((null == CurrentRule) || m_forceNewRuleOnUpdate)
                {
                //single element best fit
                if (BestFit.Entry.Value == BestFitProfileOption.SingleElementBestFit)
                    {
                    // The single-element constructor takes none of the envelope or length entries,
                    // so their values are ignored for this option.
                    CurrentRule = new BestFitProfileRule(CivilModel, m_element, ProfileCenter, CurrentDistanceDefinition, m_factory);
                    }
                //multi element best fit
                else if (BestFit.Entry.Value == BestFitProfileOption.MultiElementBestFit)
                    {
                    // The entries are passed as they stand rather than copied, so later edits
                    // through the holders may reach the new rule.
                    CurrentRule = new BestFitProfileRule(CivilModel, m_element, ProfileCenter, CurrentDistanceDefinition, DesirableCrestLength.Entry, DesirableSagLength.Entry, MinimumLength.Entry, UpperEnvelope.Entry, LowerEnvelope.Entry, m_factory); 
                    }
                m_forceNewRuleOnUpdate = false;
                }  
            }

        // All the Entries must be public
        #region Public Accesors

        /// <summary>
        /// The <see cref="ProfileEntity"/> which is the center of the rule
        /// </summary>
        public ProfileEntity ProfileCenter { get { return m_profileCenter; } }

        /// <summary>
        /// Best fit option (single or multi-element) .
        /// </summary>
        public OptionEntryHolder<OptionEntry<BestFitProfileOption>> BestFit { get { return m_bestFit; } }

        /// <summary>
        /// The allowable upper edge of the envelope around the best fit profile.
        /// </summary>
        public EntryHolder<DeltaZEntry>  UpperEnvelope { get { return m_upperEnvelope; } }

        /// <summary>
        /// The allowable lower edge of the envelope around the best fit profile.
        /// </summary>
        public EntryHolder<DeltaZEntry> LowerEnvelope { get { return m_lowerEnvelope; } }

        /// <summary>
        /// Desirable minimum length of a crest curve.
        /// </summary>
        public EntryHolder<DistanceEntry> DesirableCrestLength { get { return m_desirableCrestLength; } }

        /// <summary>
        /// Desirable minimum length of a sag curve
        /// </summary>
        public EntryHolder<DistanceEntry> DesirableSagLength { get { return m_desirableSagLength; } }

        /// <summary>
        /// Minimum length for a curve of any type.
        /// </summary>
        public EntryHolder<DistanceEntry> MinimumLength { get { return m_minimumLength; } }

        #endregion

        #region Initialization, Nulling, Setting up Entries
        /// <summary>
        /// Initialize all null <see cref="EntryHolder<TEntry">EntryHolders</see> for this
        /// <see cref="BestFitProfileRuleController"/> and all of its ancestors.  This method is called by
        /// several other methods in the remainder of this region.
        /// </summary>
        /// <param name="distance">Only used in an ancestor method, pass null.</param>
        /// <param name="direction">Only used in an ancestor method, pass null.</param>
        private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
            {
            // Each check fills only a holder that is still null, so holders already set from the
            // rule keep their values.
            if (m_bestFit == null)
                m_bestFit = new OptionEntryHolder<OptionEntry<BestFitProfileOption>>(new OptionEntry<BestFitProfileOption>(BestFitProfileOption.MultiElementBestFit));

            if (m_upperEnvelope == null)
                m_upperEnvelope = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));

            if (m_lowerEnvelope == null)
                m_lowerEnvelope = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));

            if (m_desirableCrestLength == null)
                m_desirableCrestLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));

            if (m_desirableSagLength == null)
                m_desirableSagLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));

            if (m_minimumLength == null)
                m_minimumLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));

            // The ancestor is initialized last, after this class's holders.
            base.InitializeNullEntries(distance, direction);
            }

        /// <summary>
        /// Makes the <see cref="EntryHolder<TEntry">EntryHolders</see> of
        /// <see cref="BestFitProfileRuleController"/> null.  Does the same for its ancestors.
        /// </summary>
        private void NullEntries()
            {
            // Every holder is cleared before SetEntries rebuilds it from the current rule, so no
            // stale holder survives an update.
            m_bestFit = null;
            m_upperEnvelope = null;
            m_lowerEnvelope = null;
            m_desirableCrestLength = null;
            m_desirableSagLength = null;
            m_minimumLength = null;

            base.NullEntries();
            }

        /// <summary>
        /// Sets the <see cref="EntryHolder<TEntry">EntryHolders</see> for this
        /// <see cref="BestFitProfileRuleController"/> and for its ancestor
        /// <see cref="BaseProfileByRangeOffsetRuleController"/>.
        /// </summary>
        /// <remarks>Use <see cref="InitializeNullEntries"/> to initialize the entries that
        /// make up this class.</remarks>
        private void SetEntries()
            {
            // This dereferences CurrentRule without a check and is only reached when a rule
            // exists; a throw here is absorbed by the caller's finally block.
            m_bestFit = new OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<BestFitProfileOption>>(CurrentRule.BestFit);
            m_upperEnvelope = CurrentRule.UpperEnvelope != null ? new EntryHolder<DeltaZEntry>(CurrentRule.UpperEnvelope) : null;
            m_lowerEnvelope = CurrentRule.LowerEnvelope != null ? new EntryHolder<DeltaZEntry>(CurrentRule.LowerEnvelope) : null;
            m_desirableCrestLength = CurrentRule.DesirableCrestLength != null ? new EntryHolder<DistanceEntry>(CurrentRule.DesirableCrestLength) : null;
            m_desirableSagLength = CurrentRule.DesirableSagLength != null ? new EntryHolder<DistanceEntry>(CurrentRule.DesirableSagLength) : null;
            m_minimumLength = CurrentRule.MinimumLength != null ? new EntryHolder<DistanceEntry>(CurrentRule.MinimumLength) : null;

            base.SetEntries();
            }

        /// <summary>
        /// Sets certain entries passive.  Does the same for certain entries in ancestor classes.
        /// </summary>
        private void SetPassiveEntries()
            {
            // The best fit option is always left active so the user can switch between single and
            // multi-element.
            m_bestFit.IsPassive = false;
            base.SetPassiveEntries();

            UpdatePassiveEntries();
            }
        #endregion

        /// <summary>
        /// This method updates the selected element and the distance entries when the elements change in the profile setup dialog
        /// This method is called when str8 radio buttons are swapped out for element radio buttons etc
        /// </summary>
        /// <param name="element">the new element selected by the user</param>
        /// <param name="startDefMethod">the new start distance method</param>
        /// <param name="endDefMethod">the new end distance method</param>
        public void UpdateDistanceDefinition(LinearEntity2d element, DistanceDefinitionMethod startDefMethod
            , DistanceDefinitionMethod endDefMethod)
            {
            DistanceDefinition def = new DistanceDefinition();
            switch (startDefMethod)
                {
                case DistanceDefinitionMethod.EntireElement:
                    m_startDistance.Entry.Value = 0.0;
                    def.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    // A given start at or below zero, or past the element's length, is reset to
                    // zero and treated as the whole element. For example, on a 100 m element, a
                    // start of -5 or 120 becomes 0 with EntireElement.
                    if ((m_startDistance.Entry.Value < 0.0) || ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, 0.0)
                        || (m_startDistance.Entry.Value > element.BaseGeometry.Length))
                        {
                        m_startDistance.Entry.Value = 0.0;
                        startDefMethod = DistanceDefinitionMethod.EntireElement;    //force whole element if outside of element domain
                        }
                    def.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    break;
                }

            switch (endDefMethod)
                {
                case DistanceDefinitionMethod.EntireElement:
                    // EntireElement pins the end to the full length of the element, whatever value
                    // it held before.
                    m_endDistance.Entry.Value = element.BaseGeometry.Length;
                    def.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    // An end at or past the element length, for example 100.0 or 130 on a 100 m
                    // element, is clamped to the length and treated as EntireElement. An end below
                    // the start is not checked here.
                    if (m_endDistance.Entry.Value > element.BaseGeometry.Length
                        || ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, element.BaseGeometry.Length))
                        {
                        endDefMethod = DistanceDefinitionMethod.EntireElement;
                        m_endDistance.Entry.Value = element.BaseGeometry.Length;
                        }
                    def.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    break;
                }

            // Both methods are stored as switched above (a GivenDistance outside the element becomes
            // EntireElement). An existing rule takes the new definition; with no rule yet, UpdateRule
            // builds it from the entries.
            StartDistanceMethod.Entry.Value = startDefMethod;
            EndDistanceMethod.Entry.Value = endDefMethod;
            if (CurrentRule != null)
                CurrentRule.SetDistanceDefinition(def);
            }

        /// <inheritdoc/>
        protected override void UpdateEntries()
            {
            try
                {
                // The holders are cleared and rebuilt so that they track the rule's current
                // entries rather than those of an earlier rule.
                NullEntries();
                SetEntries();
                }
            finally
                {
                // Even if the rebuild fails, every holder is non-null once this finishes.
                InitializeNullEntries(null, null);
                }

            SetPassiveEntries();
            }

        /// <summary>
        /// Updates the passiveness of certain entries depending on the values of others.
        /// </summary>
        private void UpdatePassiveEntries()
            {
            }
        }
    }
