/*
 * Holds the editable entries for a RuledSurfaceByProjectingLinEnt3dSlopeRule: start and end
 * slopes, a delta Z, and start and end distances along a plan element, each distance with its
 * definition method. The constructor that takes a rule and UpdateEntries fill the holders in the
 * same order: SetEntries copies values from CurrentRule, InitializeNullEntries gives a default to
 * any holder still null, and SetPassiveEntries marks the slopes active. SetEndDistance adjusts an
 * entry in place against m_element's length, so SetLinearEntity or
 * SetReferenceLineartEntity2dInPlan must run first. SetLongSectionSpace supplies the space
 * returned by GeometricSpace and the profile entity factory.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Objects.Data;


namespace Bentley.RalmeNo.GeometryModel
    {
    public class RuledSurfaceByProjectingLinEnt3dSlopeRuleController: GeometricRuleController <RuledSurfaceByProjectingLinEnt3dSlopeRule>
        {
 
        #region Private Members

        /// <summary>
        /// Plan element whose BaseGeometry.Length bounds SetEndDistance; SetLinearEntity and
        /// SetReferenceLineartEntity2dInPlan both write it, so whichever was called last wins.
        /// </summary>
        internal LinearEntity2dInPlan          m_element;
        private LongSectionSpace m_geometricSpace;


        internal EntryHolder<DeltaZEntry> m_deltaz;

        /// <summary>
        /// Start and end distance methods: with EntireElement, SetEntries ignores the rule's stored
        /// distance; with GivenDistance it copies it.
        /// </summary>
        internal OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod = null;
        internal OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod = null;
        internal EntryHolder<DistanceAlongEntry>    m_startDistance       = null;
        internal EntryHolder<DistanceAlongEntry>    m_endDistance;

        private EntryHolder<SlopeEntry>    m_startSlope;
        private EntryHolder<SlopeEntry>    m_endSlope;

        internal  BaseProfileEntityFactory m_factory;

        #endregion

        #region Constructors

        /// <summary>
        /// Without a rule only InitializeNullEntries runs, so each holder gets its default: slopes
        /// from CurrentRule's values if a rule is set, else 0, delta Z 0, both methods
        /// EntireElement and both distances 0.
        /// </summary>
        public RuledSurfaceByProjectingLinEnt3dSlopeRuleController()
             {
             InitializeNullEntries (null, null);
             }

        public RuledSurfaceByProjectingLinEnt3dSlopeRuleController(IObjectTracker objectSpace, RuledSurfaceByProjectingLinEnt3dSlopeRule rule):base (objectSpace, rule)
            {
            // The finally block lets InitializeNullEntries fill any holder SetEntries left null,
            // even when SetEntries throws; in that case the exception still leaves the constructor
            // and SetPassiveEntries does not run.
            try
                {
                SetEntries();
                }
            finally
                {
                InitializeNullEntries (null, null);
                }

            SetPassiveEntries();
            }

        #endregion

        #region public properties
        public EntryHolder<DeltaZEntry> Deltaz
            {
            get { return m_deltaz; }            
            }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod
            {
            get { return m_startDistanceMethod; }
            }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod
            {
            get { return m_endDistanceMethod; }
            }

        public EntryHolder<DistanceAlongEntry> StartDistance
            {
            get { return m_startDistance; }
            }

        public EntryHolder<DistanceAlongEntry>  EndDistance
            {
            get { return m_endDistance; }
            }

        public EntryHolder<SlopeEntry> StartSlope
            {
            get { return m_startSlope; }
            }

        public EntryHolder<SlopeEntry> EndSlope
            {
            get { return m_endSlope; }
            }
        public RuledSurfaceByProjectingLinEnt3dSlopeRuleController CurrentRuleController
            {
            get { return this; }
            }
        #endregion

        #region public methods
        /// <summary>
        /// With a null factory, the factory is taken from
        /// longSectionSpace.GetProfileEntityFactory(), so longSectionSpace must then be non-null.
        /// </summary>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
            {
            m_geometricSpace = longSectionSpace;
            if (factory != null)
                {
                m_factory = factory;
                }
            else
                {
                m_factory = m_geometricSpace.GetProfileEntityFactory();
                }
            }

        public void Install(IObjectTracker objectSpace, CivilModel civilModel)
            {
            InstallInternal (objectSpace, civilModel);
            }


        public void SetLinearEntity(LinearEntity2dInPlan element)
            {
            m_element = element;
            }

        public void SetDeltaZOffset()
            {
            }


        /// <summary>
        /// Changes val in place and stores nothing in m_startDistance. The test groups as
        /// (GivenDistance and value &lt;= 0) or (value near 0), so a value near 0 becomes 0 under
        /// either method, while a negative value becomes 0 only under GivenDistance: -2.5 with
        /// EntireElement stays -2.5.
        /// </summary>
        public void SetStartDistance (DistanceAlongEntry val)
            {
            if ((m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance) && (val.Value <= 0.0)
                ||(ComparisonHelpers.DistancesNearEqual (val.Value, 0.0)))
                {
                val.Value = 0.0;
                }
            }

        /// <summary>
        /// Clamps val in place to m_element.BaseGeometry.Length, so m_element must be set; with
        /// length 120.0, an input of 130.0, or one near-equal to 120.0, becomes exactly 120.0,
        /// while 80.0 is left alone.
        /// </summary>
        public void SetEndDistance(DistanceAlongEntry val)
            {
            if ((val.Value > m_element.BaseGeometry.Length) || (ComparisonHelpers.DistancesNearEqual (val.Value, m_element.BaseGeometry.Length)))
                {
                val.Value = m_element.BaseGeometry.Length;
                }

            if ((m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance) && (val.Value>= m_element.BaseGeometry.Length))
                {
                val.Value = m_element.BaseGeometry.Length;
                }

            }

        /// <summary>
        /// true selects EntireElement and false selects GivenDistance; the start distance entry
        /// keeps its value either way.
        /// </summary>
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
     
        /// <summary>
        /// Built anew on each read from the current distance entries and methods, so edits to the
        /// holders show up on the next read.
        /// </summary>
        public DistanceDefinition CurrentDistanceDefinition
            {
            get
                {
                DistanceDefinition dd = new DistanceDefinition();
                dd.SetDistanceByStartDistance(m_startDistance.Entry, m_startDistanceMethod.Entry.Value);
                dd.SetDistanceByEndDistance(m_endDistance.Entry, this.m_endDistanceMethod.Entry.Value);

                return dd;
                }
            }

        public void SetStartSlope (SlopeEntry val)
            {
            }

        public void SetEndSlope (SlopeEntry val)
            {
      
            }

        public void SetReferenceLineartEntity2dInPlan(LinearEntity2dInPlan element)
            {
            m_element = element;
            }
        #endregion
       
        public override void UpdateRule ()
            {
            }

        #region private methods
        /// <summary>
        /// Both slope copies run only when m_startSlope is already set; when it is not,
        /// InitializeNullEntries later builds both slopes from CurrentRule's StartSlope and
        /// EndSlope values.
        /// </summary>
        private void SetEntries ()
            {

            if (m_startSlope != null)
                {
                m_startSlope = new EntryHolder<SlopeEntry>((SlopeEntry)this.CurrentRule.StartSlope.ShallowCopy());
                }

            if (m_startSlope != null)
                {
                m_endSlope = new EntryHolder<SlopeEntry>((SlopeEntry)this.CurrentRule.EndSlope.ShallowCopy());
                }

            // Wraps the rule's own DeltaZ entry without calling ShallowCopy, unlike the distances
            // below.
            m_deltaz = new EntryHolder<DeltaZEntry>(this.CurrentRule.DeltaZ);

            m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(this.CurrentRule.StartDistanceMethod);
            m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(this.CurrentRule.EndDistanceMethod);

            // An EntireElement start means distance 0, whatever the rule's stored StartDistance
            // holds.
            if (m_startDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.StartDistance.ShallowCopy());
            }
            else
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0.0));
            }
            // An EntireElement end uses the full length of the rule's ReferenceLinearEntity2d,
            // e.g. 250.0 for a plan element 250.0 long.
            if (m_endDistanceMethod.Entry.Value != DistanceDefinitionMethod.EntireElement)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)this.CurrentRule.EndDistance.ShallowCopy()); ;
            }
            else
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(this.CurrentRule.ReferenceLinearEntity2d.BaseGeometry.Length));
            }
            }

        /// <summary>
        /// Fills only holders that are still null, so values loaded by SetEntries survive. Slopes
        /// take CurrentRule's StartSlope and EndSlope values when a rule exists, else 0.
        /// </summary>
        private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
            {

            if (m_startSlope == null)
                {
                m_startSlope = new EntryHolder<SlopeEntry> (CurrentRule != null ? new SlopeEntry (CurrentRule.StartSlope.Value) : new SlopeEntry (0));
                }

            if (m_endSlope == null)
                {
                m_endSlope = new EntryHolder<SlopeEntry> (CurrentRule != null ? new SlopeEntry (CurrentRule.EndSlope.Value) : new SlopeEntry (0));
                }

            if (m_deltaz == null)
                {
                m_deltaz = new EntryHolder<DeltaZEntry>(new DeltaZEntry (0));
                }

            if (m_startDistanceMethod == null)
                {
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
                }

            if (m_endDistanceMethod == null)
                {
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));
                }

            if (m_startDistance == null)
                {
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry (0));
                }

            if (m_endDistance == null)
                {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry (0));
                }
            }

        /// <summary>
        /// Marks both slope holders as active (not passive) before UpdatePassiveEntries runs.
        /// </summary>
        private void SetPassiveEntries()
            {
            m_startSlope.IsPassive = false;
            m_endSlope.IsPassive = false;

            this.UpdatePassiveEntries();
            }

        private void UpdatePassiveEntries()
            {
            }

        /// <summary>
        /// Clears only the two slope holders; SetEntries replaces the delta Z, method and distance
        /// holders outright.
        /// </summary>
        private void NullEntries()
            {
            m_startSlope = null;
            m_endSlope = null;
            }
        #endregion

        #region abstract methods

        /// <summary>
        /// Rebuilds the holders from CurrentRule in the same sequence as the rule constructor:
        /// clear the slopes, copy from the rule, fill defaults in the finally block, then mark the
        /// slopes active.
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

        /// <summary>
        /// Null until SetLongSectionSpace has been called.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }
        #endregion
        }
    }
