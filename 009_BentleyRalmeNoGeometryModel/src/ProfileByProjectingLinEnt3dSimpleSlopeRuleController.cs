using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ProfileByProjectingLinEnt3dSimpleSlopeRuleController : BaseProfileByPointsRangeOffsetRuleController<ProfileByProjectingLinEnt3dSimpleSlopeRule>
        {
        /// <summary>
        /// The holder wraps a copy of the rule's slope, so edits go back to the rule only through
        /// SetSlope.
        /// </summary>
        private EntryHolder<SlopeEntry> m_slope;

        private LinearEntity2dInPlan m_element2d;

        private LinearEntity3d m_element3d;

        /// <summary>
        /// this bool is used when the user wants to totally reset the rule and start editing a new one using the same method
        /// </summary>
        private bool m_forceNewRuleOnUpdate = false;

        #region Constructors

        /// <summary>
        /// Constructor without any parameters
        /// </summary>
        public ProfileByProjectingLinEnt3dSimpleSlopeRuleController() : base()
            {
            // With no rule, the slope starts at 0.0.
            InitializeNullEntries(null, null);
            }

        /// <summary>
        /// Constructor need a <see cref="ProfileByProjectingLinEnt3dSimpleSlopeRule"/> to edit
        /// </summary>
        /// <param name="objectSpace"> The object space the data will lie in.</param>
        /// <param name="rule"> The rule to edit.</param>
        public ProfileByProjectingLinEnt3dSimpleSlopeRuleController(IObjectTracker objectSpace, ProfileByProjectingLinEnt3dSimpleSlopeRule rule) : base(objectSpace, rule)
            {
            try
                {
                SetEntries();
                }
            finally
                {
                // After a failed or skipped SetEntries, this creates the slope from the rule's
                // current value.
                InitializeNullEntries(null, null);
                }

            SetPassiveEntries();
            }

        #endregion

        #region Public Accesors

        /// <summary>
        /// Returns SlopeEntry of te current rule.
        /// </summary>
        public EntryHolder<SlopeEntry> Slope { get { return m_slope; } }

        /// <summary>
        /// Returns the current rule controller (this)
        /// </summary>
        /// <remarks>This member is only used in a GUI environment.</remarks>
        public ProfileByProjectingLinEnt3dSimpleSlopeRuleController CurrentRuleController { get { return this; } }

        /// <summary>
        /// This method is called when the user wants to edit a completely new rule but use the same controller.
        /// </summary>
        /// <remarks>Make sure to call <see cref="UpdateRule"/> after calling this method.</remarks>
        public bool ForceNewRuleOnUpdate { set { m_forceNewRuleOnUpdate = value; } }

        #endregion

        #region Initialization, Nulling, Setting up Entries

        /// <summary>
        /// Initialize all null <see cref="EntryHolder<TEntry">EntryHolders</see> for this
        /// <see cref="ProfileByProjectingLinEnt3dSimpleSlopeRuleController"/> and all of its ancestors.  This method is called by
        /// several other methods in the remainder of this region.
        /// </summary>
        /// <param name="distance">Only used in an ancestor method, pass null.</param>
        /// <param name="direction">Only used in an ancestor method, pass null.</param>
        private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
            {
            if (m_slope == null)
                m_slope = new EntryHolder<SlopeEntry>((CurrentRule != null) ? new SlopeEntry(CurrentRule.Slope.Value) : new SlopeEntry(0.0));

            base.InitializeNullEntries(distance, direction);
            }

        /// <summary>
        /// Makes the <see cref="EntryHolder<TEntry">EntryHolders</see> of
        /// <see cref="ProfileByProjectingLinEnt3dSimpleSlopeRuleController"/> null.  Does the same for its ancestors.
        /// </summary>
        private void NullEntries()
            {
            m_slope = null;
            base.NullEntries();
            }

        /// <summary>
        /// Sets the <see cref="EntryHolder<TEntry">EntryHolders</see> for this
        /// <see cref="ProfileByProjectingLinEnt3dSimpleSlopeRuleController"/> and for its ancestor
        /// <see cref="BaseProfileByRangeOffsetRuleController"/>.
        /// </summary>
        /// <remarks>Use <see cref="InitializeNullEntries"/> to initialize the entries that
        /// make up this class.</remarks>
        private void SetEntries()
            {
            // The slope holder is built from a copy of the rule's slope when a rule exists;
            // otherwise InitializeNullEntries creates it.
            if (CurrentRule != null)
                m_slope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.Slope.ShallowCopy());

            base.SetEntries();
            }

        /// <summary>
        /// Sets certain entries passive.  Does the same for certain entries in ancestor classes.
        /// </summary>
        private void SetPassiveEntries()
            {
            // The slope is always left editable.
            m_slope.IsPassive = false;
            base.SetPassiveEntries();

            UpdatePassiveEntries();
            }
        #endregion

        #region Updaters

        /// <summary>
        /// Updates the passiveness of certain entries depending on the values of others.
        /// </summary>
        private void UpdatePassiveEntries()
            {
            }

        /// <inheritdoc/>
        protected override void UpdateEntries()
            {
            try
                {
                // NullEntries clears m_slope, and SetEntries rebuilds it from a copy of the rule's
                // slope; InitializeNullEntries covers any holder still left null.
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

        #region Setters

        /// <summary>
        /// Sets the slope of the profile.
        /// </summary>
        /// <param name="val">A <see cref="SlopeEntry"/> containing the slope.</param>
        public void SetSlope(SlopeEntry val)
            {
            m_slope.Entry = val;
            // The value is also written straight into the rule when a rule exists.
            if (CurrentRule != null)
                CurrentRule.Slope.Value = val.Value;
            }
        #endregion

        #region SetReferences
        /// <summary>
        /// Sets the <see cref="LinearEntity3d"/> which will be used together with <see cref="LinearEntity2d"/>
        /// to construct the current rule.
        /// </summary>
        /// <param name="element"> Reference to the rule's <see cref="LinearEntity3d"/></param>
        public void SetReferenceLinearEntity3d (LinearEntity3d element)
            {
            m_element3d = element;
            }

        /// <summary>
        /// Sets the <see cref="LinearEntity2dInPlan"/> which will be used together with <see cref="LinearEntity2d"/>
        /// to construct the current rule.
        /// </summary>
        /// <param name="element"> Reference to the rule's <see cref="LinearEntity2dInPlan"/></param>
        public void SetReferenceLinearEntity2dInPlan(LinearEntity2dInPlan element)
            {
            m_element2d = element;
            }

        /// <summary>
        /// This method is called when the user wants to edit a completely new rule but use the same controller and
        /// when the reference element in the rule is a LinearEntity3d.
        /// </summary>
        public override void UpdateRule()
            {
            //if currentrule is null or ForceNewRule is set then create new rule
            if ((null == CurrentRule) || m_forceNewRuleOnUpdate)
                {
                // The 3D element takes precedence; the plan element is used only when no 3D
                // element is set.
                if (m_element3d !=null)
                    CurrentRule = new ProfileByProjectingLinEnt3dSimpleSlopeRule(CivilModel, m_element3d, m_element, Slope.Entry.DeepCopy() as SlopeEntry,
                        Deltaz.Entry.DeepCopy() as DeltaZEntry, ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry, null, m_factory);
             
                else
                    CurrentRule = new ProfileByProjectingLinEnt3dSimpleSlopeRule(CivilModel, m_element2d, m_element, Slope.Entry.DeepCopy() as SlopeEntry,
                        Deltaz.Entry.DeepCopy() as DeltaZEntry, ElementPointSelectionOption.Entry, ProfileAdjustmentOption.Entry, null, m_factory);
                m_forceNewRuleOnUpdate = false;
                }
            }
        #endregion
        }
    }
