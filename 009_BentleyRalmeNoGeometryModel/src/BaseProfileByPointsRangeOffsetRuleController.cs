namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.DgnPlatformNET;
    using Bentley.RalmeNo.Objects;

    /// <summary>
    /// Adds a profile adjustment option and an element point selection option on top of the
    /// range-offset entries.
    /// </summary>
    public abstract class BaseProfileByPointsRangeOffsetRuleController<TRule> : BaseProfileByRangeOffsetRuleController<TRule> where TRule: BaseProfileByPointsRangeOffsetRule
    {
        #region private members

        // an EntryHolder is an important mechanism.
        // It is indeed a clever and reliable way to group entries and make change in a group.
        // It is not complicated. You can simply work on the underlying entry in EntryHolder.Entry

        // the entries below are equivalent to the properties of the rule.
        OptionEntryHolder<OptionEntry<ProfileAdjustment>> m_profileAdjustment;  // profile adjustment
        OptionEntryHolder<OptionEntry<PointSelectionOption>> m_pointSelection;

        #endregion

        #region Constructor

        /// <summary>
        /// for internal use only
        /// </summary>
        public BaseProfileByPointsRangeOffsetRuleController()
        {
            // initialize entries in case that it will be persisted as a new rule
            InitializeNullEntries(null, null);
        }

        /// <summary>
        /// for internal use only
        /// </summary>
        /// <param name="objectSpace">ObjectSpace</param>
        /// <param name="rule">rule</param>
        public BaseProfileByPointsRangeOffsetRuleController(IObjectTracker objectSpace, TRule rule)
            : base(objectSpace, rule)
        {
            // live entry holders to be synchronized to rule
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries(null, null);
            }

            // passive entry holders which perform additional tasks such as synching model graphics
            SetPassiveEntries();
        }
        #endregion

        #region public members

        //Profile Adjustment Option
        public void SetProfileAdjustmentOption(int val)
        {
            // Maps 1 to None, 2 to Minimum and 3 to Maximum. Any other value leaves the option
            // unchanged.
            switch (val)
            {
                case 1:
                    m_profileAdjustment.Entry.Value = ProfileAdjustment.None;
                    break;
                case 3:
                    m_profileAdjustment.Entry.Value = ProfileAdjustment.Maximum;
                    break;
                case 2:
                    m_profileAdjustment.Entry.Value = ProfileAdjustment.Minimum;
                    break;
            }
        }

        //Element Point Selection Option
        public void SetElementPointSelection(int val)
        {
            // Maps 1 to Bottom, 2 to Beginning, 3 to Top and 4 to End. Any other value leaves the
            // option unchanged.
            switch (val)
            {
                case 1:
                    m_pointSelection.Entry.Value = PointSelectionOption.Bottom;
                    break;
                case 3:
                    m_pointSelection.Entry.Value = PointSelectionOption.Top;
                    break;
                case 2:
                    m_pointSelection.Entry.Value = PointSelectionOption.Beginning;
                    break;
                case 4:
                    m_pointSelection.Entry.Value = PointSelectionOption.End;
                    break;
            }
        }

        public OptionEntryHolder<OptionEntry<PointSelectionOption>> ElementPointSelectionOption
        {
            get { return m_pointSelection; }
        }

        public OptionEntryHolder<OptionEntry<ProfileAdjustment>> ProfileAdjustmentOption
        {
            get { return m_profileAdjustment; }
        }

        #endregion

        #region private methods
        /// <summary>
        /// These private methods hide the base ones rather than override them. Base constructors
        /// and base UpdateEntries therefore call only the base versions, and this class has to call
        /// its own explicitly.
        /// </summary>
        private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
        {
            // Defaults are None for profile adjustment and Bottom for point selection.
            if (m_profileAdjustment == null)
                m_profileAdjustment = new OptionEntryHolder<OptionEntry<ProfileAdjustment>>(new OptionEntry<ProfileAdjustment>(ProfileAdjustment.None));

            if (m_pointSelection == null)
                m_pointSelection = new OptionEntryHolder<OptionEntry<PointSelectionOption>>(new OptionEntry<PointSelectionOption>(PointSelectionOption.Bottom));

            base.InitializeNullEntries(distance, direction);
        }

        private void NullEntries()
        {
            // nulling the entries may trigger preview/commit in some entry holders
            m_profileAdjustment = null;
            m_pointSelection = null;
            base.NullEntries();
        }

        private void SetEntries()
        {

            m_profileAdjustment = new OptionEntryHolder<OptionEntry<ProfileAdjustment>>(CurrentRule.ProfileAdjustmentOption);
            m_pointSelection = new OptionEntryHolder<OptionEntry<PointSelectionOption>>(CurrentRule.ElementPointSelectionOption);
            // Derived holders are set first, then the base holders.
            base.SetEntries();
        }

        /// <summary>
        /// sets the passive entries
        /// </summary>
        private void SetPassiveEntries()
        {
            // Both options are made active so that changes reach the rule.
            m_profileAdjustment.IsPassive = false;
            m_pointSelection.IsPassive = false;

            base.SetPassiveEntries();

            UpdatePassiveEntries();
        }

        #endregion

        #region protected members

        /// <summary>
        /// Runs the derived versions of null, set and initialize, each of which chains to its base,
        /// so all holders are rebuilt.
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
                InitializeNullEntries(null, null);
            }
            SetPassiveEntries();
        }

        #endregion

        private void UpdatePassiveEntries()
        {
        }

    }
}
