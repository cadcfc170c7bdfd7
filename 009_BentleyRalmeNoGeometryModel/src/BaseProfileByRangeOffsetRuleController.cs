namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.DgnPlatformNET;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Objects;

    /// <summary>
    /// Base editor for range-offset profile rules. It holds the delta Z and the start and end
    /// distance entries, together with how each distance is defined.
    /// </summary>
    public abstract class BaseProfileByRangeOffsetRuleController<TRule> : GeometricRuleController<TRule> where TRule : BaseProfileByRangeOffsetRule
    {
        #region private members

        private LongSectionSpace m_geometricSpace;

        // an EntryHolder is an important mechanism.
        // It is indeed a clever and reliable way to group entries and make change in a group.
        // It is not complicated. You can simply work on the underlying entry in EntryHolder.Entry

        // the entries below are equivalent to the properties of the rule.
        internal EntryHolder<DeltaZEntry> m_deltaz;
        // start distance
        internal OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod;
        internal OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod;
        internal EntryHolder<DistanceAlongEntry> m_startDistance;
        internal EntryHolder<DistanceAlongEntry> m_endDistance;


        protected LinearEntity2dInPlan m_element;
        protected BaseProfileEntityFactory m_factory;
        #endregion


        #region Constructor

        /// <summary>
        /// for internal use only
        /// </summary>
        public BaseProfileByRangeOffsetRuleController()
        {
            // initialize entries in case that it will be persisted as a new rule
            InitializeNullEntries(null, null);
        }

        /// <summary>
        /// for internal use only
        /// </summary>
        /// <param name="objectSpace">ObjectSpace</param>
        /// <param name="rule">rule</param>
        public BaseProfileByRangeOffsetRuleController(IObjectTracker objectSpace, TRule rule)
            : base(objectSpace, rule)
        {
            // live entry holders to be synchronized to rule
            try
            {
                // Is null if the rule's space is not a long section space. InitializeNullEntries
                // in the finally block still leaves every holder non-null even when SetEntries
                // throws.
                m_geometricSpace = (rule.TargetTwoDSpace as LongSectionSpace);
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

        /// <summary>
        /// for internal use only
        /// </summary>
        /// <param name="objectSpace">ObjectSpace</param>
        /// <param name="civilModel">CivilModel</param>
        public void Install(IObjectTracker objectSpace, Bentley.RalmeNo.Model.CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// An explicitly passed factory wins. Otherwise the factory comes from the long section
        /// space, which must then be non-null.
        /// </summary>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            m_geometricSpace = longSectionSpace;
            if (factory != default)
            {
                m_factory = factory;
                return;
            }
            m_factory = m_geometricSpace.GetProfileEntityFactory();
        }
        /// <summary>
        /// for internal use only
        /// </summary>
        /// <param name="element">LinearEntity2dInPlan</param>
        public void SetLinearEntity(LinearEntity2dInPlan element)
        {
            m_element = element;
        }

        public void SetDeltaZOffset()
        {
        }

        public void RenewDeltaZOffsetParameter(double offset)
        {
            m_deltaz.Entry.RenewParameter(offset);
        }
        /// <summary>
        /// Set Start Distance
        /// </summary>
        /// <param name="val">Start Distance</param>
        public virtual void SetStartDistance(DistanceAlongEntry val)
        {
            // Negative values, and values within distance tolerance of zero, are clamped to 0.
            if (val.Value <= 0 || ComparisonHelpers.DistancesNearEqual(val.Value, 0))
            {
                val.Value = 0.0;
            }

            // The rule is only rewritten when the method is not already GivenDistance. In that
            // case the clamped value is pushed into the rule and the entries are rebuilt from it.
            if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.GivenDistance)
            {
                DistanceDefinition distanceDef = CurrentRule.GetDistanceDefinition();
                distanceDef.SetDistanceByStartDistance(val, DistanceDefinitionMethod.GivenDistance);
                CurrentRule.SetDistanceDefinition(distanceDef);
                SetEntries();
            }
        }
      
        /// <summary>
        /// Set End Distance
        /// </summary>
        /// <param name="val">End Distance</param>
        public virtual void SetEndDistance(DistanceAlongEntry val)
        {
            // Values beyond the reference element's length, or near it, are clamped to that
            // length. For example, a length of 120 and an input of 125 gives 120.
            double maxEnd = CurrentRule.ReferenceLinearEntity2d.BaseGeometry.Length;
            if ((val.Value > maxEnd) || ComparisonHelpers.DistancesNearEqual(val.Value, maxEnd))
            {
                val.Value = maxEnd;
            }

            if (m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.GivenDistance)
            {
                DistanceDefinition distanceDef = CurrentRule.GetDistanceDefinition();
                distanceDef.SetDistanceByEndDistance(val, DistanceDefinitionMethod.GivenDistance);
                CurrentRule.SetDistanceDefinition(distanceDef);
                SetEntries();
            }
        }
        /// <summary>
        /// Set start Distance Method By Entire Element Toggle
        /// </summary>
        /// <param name="value"> Flag </param>
        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
            {
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            }
            else
            {
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
            }
        }

        
        /// <summary>
        /// Set End Distance Method By Entire Element Toggle
        /// </summary>
        /// <param name="value"> Flag </param>
        public void SetEndDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
            {
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            }
            else
            {
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
            }
        }

        #region public properties

        // to get the Distance definition
        public DistanceDefinition CurrentDistanceDefinition
        {
            // Builds a fresh definition from the current entry values on every get. It is never
            // cached.
            get
            {
                DistanceDefinition distanceDef = new DistanceDefinition();
                distanceDef.SetDistanceByStartDistance(m_startDistance.Entry, m_startDistanceMethod.Entry.Value);
                distanceDef.SetDistanceByEndDistance(m_endDistance.Entry, m_endDistanceMethod.Entry.Value);

                return distanceDef;
            }
        }

        /// <summary>
        /// Accessor to Deltaz Entry Holder
        /// </summary>
        /// <returns>EntryHolder<DeltaZEntry></returns>
        public EntryHolder<DeltaZEntry> Deltaz
        {
            get { return m_deltaz; }
        }

        /// <summary>
        /// Accessor to of Start Distance Method
        /// </summary>
        /// <returns>OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>></returns>
        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
        }

        /// <summary>
        /// Accessor to of EndDistance Method
        /// </summary>
        /// <returns>OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>></returns>
        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod
        {

            get { return m_endDistanceMethod; }
        }
        /// <summary>
        /// Accessor to StartDistance
        /// </summary>
        /// <returns>EntryHolder<DistanceAlongEntry></returns>
        public EntryHolder<DistanceAlongEntry> StartDistance
        {
            get { return m_startDistance; }
        }
        /// <summary>
        /// Accessor to EndDistance
        /// </summary>
        /// <returns>EntryHolder<DistanceAlongEntry></returns>
        public EntryHolder<DistanceAlongEntry> EndDistance
        {
            get { return m_endDistance; }
        }

        #endregion

        #region private methods

        /// <summary>
        /// intialize the null entries
        /// </summary>
        /// <param name="distance">Initial value of distance while creation</param>
        /// <param name="direction">Initial value of distance while creation</param>
        internal void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
        {
            if (m_deltaz == null)
                m_deltaz = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            if (m_startDistanceMethod == null)
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            if (m_endDistanceMethod == null)
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
            if (m_startDistance == null)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0, 4));
            if (m_endDistance == null)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0, 4));
        }


        /// <summary>
        /// null the entries
        /// </summary>
        protected void NullEntries()
        {
            // nulling the entries may trigger preview/commit in some entry holders
            m_deltaz = null;
        }

        /// <summary>
        /// set the entries for use
        /// </summary>
        protected void SetEntries()
        {
            m_deltaz = new EntryHolder<DeltaZEntry>(CurrentRule.DeltaZ);
            m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.StartDistanceMethod);
            m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.EndDistanceMethod);

            LinearEntity2d refLinearEntity2d = CurrentRule.ReferenceLinearEntity2d;
            // For EntireElement, the distance holders show the reference element's full extent
            // mapped to base distances. Otherwise they hold shallow copies of the rule's stored
            // distances.
            if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.StartDistance.ShallowCopy() as DistanceAlongEntry);
            else if (refLinearEntity2d != null)
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(refLinearEntity2d.AdjustDistanceAlongThisToDistanceAlongBase(0.0), 4));
            else
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0, 4));
            if (m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(CurrentRule.EndDistance.ShallowCopy() as DistanceAlongEntry);
            else if (refLinearEntity2d != null)
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(refLinearEntity2d.AdjustDistanceAlongThisToDistanceAlongBase(refLinearEntity2d.BaseIntervalExtendedGeometry.Length), 4));
            else
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0, 4));
        }

        /// <summary>
        /// set other passive entries
        /// </summary>
        protected void SetPassiveEntries()
        {
            UpdatePassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
        }

        #endregion

        #region protected/internal properties for the derived classes

        internal ProfileEntity TargetProfileEntity { get { return CurrentRule == null ? null : CurrentRule.TargetProfileEntity; } }

        #endregion

        #region protected/internal methods for the derived classes

        /// <summary>
        /// Rebuilds the entries from the rule. If a rebuild fails, the finally block refills any
        /// holder left null.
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

        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
