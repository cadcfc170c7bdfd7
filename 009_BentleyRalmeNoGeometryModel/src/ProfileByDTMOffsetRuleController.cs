/*
 * Holds the inputs for a profile made by offsetting from a surface: horizontal offset, drape
 * option and interval distance. It keeps them in entry holders next to those of the base
 * controller, and turns them into a ProfileByDTMOffsetRule. When built around an existing rule,
 * the holders are first filled from that rule, and any still unset get defaults; UpdateEntries
 * repeats this after the rule changes. Setters change the holders, and UpdateRule builds a new
 * rule from them only when none exists or a rebuild is forced. UpdateDistanceDefinition clamps the
 * start and end distances to the element before storing them.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    [CifObjectController (typeof (ProfileByDTMOffsetRule))]
    public class ProfileByDTMOffsetRuleController : BaseProfileByPointsRangeOffsetRuleController<ProfileByDTMOffsetRule>
        {
        private EntryHolder<SignedDistanceEntry> m_horizontalOffset;
        private SurfaceEntity m_surfaceEntity;
        /// <summary>
        /// Set only through ForceNewRuleOnUpdate; while true, every UpdateRule call replaces
        /// CurrentRule even when one already exists.
        /// </summary>
        bool m_forceNewRuleOnUpdate;
        private OptionEntryHolder<OptionEntry<DTMDrapeOption>> m_drapeOption;
        private EntryHolder<DistanceEntry> m_intervalDistance;

        public ProfileByDTMOffsetRuleController ()
            {
            // With no rule to read from, the holders start at zero offset, Triangles drape and
            // zero interval.
            InitializeNullEntries (null, null);
            }

        public ProfileByDTMOffsetRuleController (IObjectTracker objectSpace, ProfileByDTMOffsetRule rule) 
                : base (objectSpace, rule)
            {
            // If SetEntries throws, the finally block still fills each null holder with a default
            // before the exception leaves the constructor, and SetPassiveEntries then does not
            // run.
            try
                {
                    SetEntries ();
                }
            finally
                {
                    InitializeNullEntries(null, null);
                }
            
            SetPassiveEntries();
            }

        /// <inheritdoc/>
        public void SetSurfaceEntity (SurfaceEntity dtm)
            {
            // Stored only; the surface reaches a rule through UpdateRule's constructor call, so an
            // existing rule keeps its surface unless a rebuild is forced.
            m_surfaceEntity = dtm;
            }

        public void SetHorizontalOffset (SignedDistanceEntry val)
            {
            // Replaces the entry inside the holder, not the holder, so anyone holding
            // HorizontalOffset sees the new value.
            m_horizontalOffset.Entry = val;
            }

        public void SetIntervalDistance (DistanceEntry val)
            {
            m_intervalDistance.Entry = val;
            }

        public void SetDrapeOption (int val)
            {
            // Maps 1, 2 and 3 to Triangles, Breakline and Interval, writing into the existing
            // option entry; any other value leaves the option unchanged.
            switch (val)
                {
                case 1:     m_drapeOption.Entry.Value = DTMDrapeOption.Triangles;
                            break;
                            
                case 2:     m_drapeOption.Entry.Value = DTMDrapeOption.Breakline;
                            break;
                            
                case 3:     m_drapeOption.Entry.Value = DTMDrapeOption.Interval;
                            break;
                }
            }

        /// <inheritdoc/>
        public bool ForceNewRuleOnUpdate
            {
            set{m_forceNewRuleOnUpdate = value;}
            }

        /// <inheritdoc/>
        public override void UpdateRule ()
            {
            // Without a missing rule or a forced rebuild this call does nothing.
            if (null == CurrentRule || m_forceNewRuleOnUpdate)
                {
                    // The interval, delta-z and horizontal offset entries are passed through
                    // DeepCopy, while the point-selection, adjustment and drape option entries are
                    // passed as they are.
                    CurrentRule = new ProfileByDTMOffsetRule (CivilModel, m_surfaceEntity, m_element, this.ElementPointSelectionOption.Entry, this.ProfileAdjustmentOption.Entry, this.DrapeOption.Entry, IntervalDistance.Entry.DeepCopy() as DistanceEntry, Deltaz.Entry.DeepCopy() as DeltaZEntry, HorizontalOffset.Entry.DeepCopy() as SignedDistanceEntry, this.CurrentDistanceDefinition, m_factory);
                }
            }

        public SurfaceEntity ReferenceSurface
            {
            get  { return m_surfaceEntity; }
            }

        public EntryHolder<SignedDistanceEntry> HorizontalOffset
            {
            get { return m_horizontalOffset; }
            }

        public OptionEntryHolder<OptionEntry<DTMDrapeOption>> DrapeOption
            {
            get { return m_drapeOption; }
            }

        public EntryHolder<DistanceEntry> IntervalDistance
            {
            get {return m_intervalDistance;}
            }

        /// <summary>
        /// Fills only holders that are still null, then lets the base class do the same; both
        /// parameters go to the base untouched.
        /// </summary>
        private void InitializeNullEntries (SignedDistanceEntry distance, DirectionEntry direction)
            {
            if (null == m_horizontalOffset)
                m_horizontalOffset  = new EntryHolder<SignedDistanceEntry> (new SignedDistanceEntry (0.0));

            if (null == m_drapeOption)
                m_drapeOption       = new OptionEntryHolder<OptionEntry<DTMDrapeOption>> (new OptionEntry<DTMDrapeOption>(DTMDrapeOption.Triangles));

            if (null == m_intervalDistance)
                m_intervalDistance  = new EntryHolder<DistanceEntry> (new DistanceEntry (0.0));

            base.InitializeNullEntries (distance, direction);
            }

        private void NullEntries ()
            {
            // Only the drape holder is cleared here; in UpdateEntries, SetEntries replaces all
            // three holders right after.
            m_drapeOption = null;
            base.NullEntries ();
            }

        private void SetEntries ()
            {
            m_horizontalOffset = new EntryHolder<SignedDistanceEntry> (CurrentRule.HorizontalOffset);
            m_drapeOption      = new OptionEntryHolder<OptionEntry<DTMDrapeOption>> (CurrentRule.DrapeOption);
            m_intervalDistance = new EntryHolder<DistanceEntry> (CurrentRule.IntervalDistance);

            base.SetEntries ();
            }

        private void SetPassiveEntries ()
            {
            // The drape option is always left editable before the base sets its own holders;
            // UpdatePassiveEntries is empty.
            m_drapeOption.IsPassive           = false;
            base.SetPassiveEntries ();
            UpdatePassiveEntries ();
            }

        /// <inheritdoc/>
        public void UpdateDistanceDefinition (LinearEntity2d element, DistanceDefinitionMethod startDefMethod, DistanceDefinitionMethod endDefMethod)
            {
            // The bounds are the element's own start and end, 0 and its extended length, mapped to
            // distances along the base.
            double startDistanceAlongBase = element.AdjustDistanceAlongThisToDistanceAlongBase (0.0);
            double endDistanceAlongBase = element.AdjustDistanceAlongThisToDistanceAlongBase (element.BaseIntervalExtendedGeometry.Length);

            DistanceDefinition dd = new DistanceDefinition ();

            // A method other than the two handled adds nothing to dd for that end and is stored
            // unchanged.
            switch (startDefMethod)
                {
                case DistanceDefinitionMethod.EntireElement:
                        {
                            m_startDistance.Entry.Value = startDistanceAlongBase;
                            dd.SetDistanceByStartDistance (m_startDistance.Entry, startDefMethod);
                            break;
                        }
                // With bounds 100 and 500, a given start of 50, of 100 within tolerance, or of 600
                // is reset to 100 under EntireElement; 250 is kept.
                case DistanceDefinitionMethod.GivenDistance:
                        {
                            if (m_startDistance.Entry.Value < startDistanceAlongBase ||
                                ComparisonHelpers.DistancesNearEqual (m_startDistance.Entry.Value, startDistanceAlongBase) ||
                                m_startDistance.Entry.Value > endDistanceAlongBase)
                                {
                                m_startDistance.Entry.Value = startDistanceAlongBase;
                                startDefMethod = DistanceDefinitionMethod.EntireElement;
                                }
                            dd.SetDistanceByStartDistance (m_startDistance.Entry, startDefMethod);
                            break;
                        }
                }

            switch (endDefMethod)
                {
                case DistanceDefinitionMethod.EntireElement:
                        {
                            m_endDistance.Entry.Value = endDistanceAlongBase;
                            dd.SetDistanceByEndDistance (m_endDistance.Entry, endDefMethod);
                            break;
                        }
                case DistanceDefinitionMethod.GivenDistance:
                        {
                            // Only the upper bound is checked for the end: with an end bound of
                            // 500, a given 520 or near 500 becomes 500 under EntireElement, while
                            // 300 stays.
                            if (m_endDistance.Entry.Value > endDistanceAlongBase ||
                                ComparisonHelpers.DistancesNearEqual (m_endDistance.Entry.Value, endDistanceAlongBase))
                                {
                                endDefMethod = DistanceDefinitionMethod.EntireElement;
                                m_endDistance.Entry.Value = endDistanceAlongBase;
                                }
                            dd.SetDistanceByEndDistance (m_endDistance.Entry, endDefMethod);
                            break;
                        }
                }

            // The methods are stored as switched above. An existing rule takes the new definition;
            // with no rule yet, UpdateRule builds it from the entries.
            StartDistanceMethod.Entry.Value = startDefMethod;
            EndDistanceMethod.Entry.Value = endDefMethod;
            if (CurrentRule != null)
                CurrentRule.SetDistanceDefinition (dd);
            }

        /// <inheritdoc/>
        protected override void UpdateEntries ()
            {
            // Old holders are dropped and rebuilt from CurrentRule; the finally block fills any
            // left null with defaults.
            try
                {
                NullEntries ();
                SetEntries ();

                }
            finally
                {
                InitializeNullEntries(null, null);
                }
            SetPassiveEntries ();
            }

        private void UpdatePassiveEntries ()
            {
            }

        } // ProfileByDTMOffsetRuleController class
    } // Bentley.RalmeNo.GeometryModel namespace
