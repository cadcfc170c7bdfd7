/*
 * Keeps editable holders for a pond design's parameters and a reference linear entity, and turns
 * them into a DTMPondRule when no rule exists yet. The parameters are design direction, target
 * kind, freeboard, side slope, target elevation and target volume. Holders come either from
 * defaults or from an existing rule's entries, and in both paths any holder still null is filled
 * with a default. When loading from a rule, the target value not chosen by the pond target is also
 * marked passive. The factory and geometric space come from a constructor or from Install, which
 * must follow the object-space constructor.
 */
using System.Linq;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.Structs;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Controller that edits the entries of a <see cref="DTMPondRule"/> and creates the rule.
    /// </summary>
    public class DTMPondRuleController : GeometricRuleController<DTMPondRule>
    {
        #region private data

        /// <summary>
        /// Each holder wraps one rule entry, and every constructor reaches InitializeNullEntries,
        /// so none stays null once construction finishes.
        /// </summary>
        EntryHolder<DistanceEntry> m_freeBoard;
        EntryHolder<DistanceEntry> m_targetElevation;
        EntryHolder<VolumeEntry> m_targetVolume;
        EntryHolder<SlopeEntry> m_sideSlope;
        OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>> m_topOrBottom;
        OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>> m_pondTarget;
        /// <summary>
        /// The pond's reference curve, taken from the edited rule or from SetReferenceEntity and
        /// passed as it is to a new rule.
        /// </summary>
        LinearEntity3d m_referenceEntity;
        IDTMEntityFactory m_factory;
        /// <summary>
        /// Assigned only by Install, so GeometricSpace returns null until Install has run.
        /// </summary>
        ThreeDSpace m_geometricSpace;

        #endregion

        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        public DTMPondRuleController() : base()
        {
            // No rule exists to copy from, so every holder gets its default.
            InitializeNullEntries();    
        }

        /// <summary>
        /// Constructor with factory
        /// </summary>
        public DTMPondRuleController(IDTMEntityFactory factory) : base()
        {
            InitializeNullEntries();
            m_factory = factory;
        }

        /// <summary>
        /// Constructor by object space and rule
        /// When invoking this constructor you must also invoke Install.
        /// </summary>
        public DTMPondRuleController(IObjectTracker objectSpace, DTMPondRule rule) : base(objectSpace, rule)
        {
            // If SetEntries throws, the finally still fills any holder it left null before the
            // exception leaves the constructor. On success it changes nothing, since SetEntries
            // sets all six holders.
            try
            {
                SetEntries();
                m_referenceEntity = rule.ReferenceEntity;                
            }
            finally
            {
                InitializeNullEntries();
            }
            // Marks the unchosen target passive: with VolumeTarget the target elevation holder
            // becomes passive, and with TargetElevation the volume holder does.
            SetPassiveEntries();
            CurrentRule = rule;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Install the controller.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, ThreeDSpace space, IDTMEntityFactory factory)
        {
            // The factory given here replaces any factory set by a constructor, and it is the one
            // UpdateRule passes to a new rule.
            InstallInternal(objectSpace, civilModel);
            m_factory = factory;
            m_geometricSpace = space;
        }

        /// <summary>
        /// Creates the rule if it does not exist yet.
        /// </summary>
        public override void UpdateRule()
        {
            // Builds a rule only when none is current; once one exists, this method changes
            // neither the rule nor the entries.
            if (CurrentRule == null)
            {
                // Hands the holders' current entry objects and the reference entity to the new
                // rule, together with the factory from the constructor or from Install.
                CurrentRule = new DTMPondRule(CivilModel, m_referenceEntity, m_topOrBottom.Entry,
                                m_sideSlope.Entry, m_freeBoard.Entry, m_pondTarget.Entry,
                                m_targetVolume.Entry, m_targetElevation.Entry, m_factory);
            }
        }

        /// <summary>
        /// Free board?
        /// </summary>
        public EntryHolder<DistanceEntry> FreeBoard { get { return m_freeBoard; } }

        /// <summary>
        /// Side slop entry
        /// </summary>
        public EntryHolder<SlopeEntry> SideSlope { get { return m_sideSlope; } }

        /// <summary>
        /// target surface elevation
        /// </summary>
        public EntryHolder<DistanceEntry> TargetElevation { get { return m_targetElevation; } }

        /// <summary>
        /// target surface volume
        /// </summary>
        public EntryHolder<VolumeEntry> TargetVolume { get { return m_targetVolume; } }

        /// <summary>
        /// generate upward or downward pond
        /// </summary>
        public OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>> PondDesignMethod { get { return m_topOrBottom; } }

        /// <summary>
        /// target elevation or target volume?
        /// </summary>
        public OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>> PondTarget { get { return m_pondTarget; } }

        /// <summary>
        /// Setting the free board
        /// </summary>
        public void SetFreeBoard()
        {
            // Like the other value setters, this takes no value: callers edit the holder's entry
            // directly, and this call only makes sure a rule exists.
            this.UpdateRule();            
        }

        /// <summary>
        /// Setting the Side Slope
        /// </summary>
        public void SetSideSlope()
        {
            this.UpdateRule();
        }

        /// <summary>
        /// Setting target elevation
        /// </summary>
        public void SetTargetElevation()
        {
            this.UpdateRule();            
        }

        /// <summary>
        /// Sets the target value
        /// </summary>
        public void SetTargetVolume()
        {
            this.UpdateRule();
        }

        /// <summary>
        /// Sets the pond target
        /// </summary>
        public void SetPondTarget(OptionEntryHandle handle)
        {
            // The handle is wrapped in a typed option entry only to read its enum value. That
            // value is then written into the existing holder's entry rather than replacing the
            // holder.
            OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum> temp = new OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>(handle);
            m_pondTarget.Entry.Value = temp.Value;            
            this.UpdateRule();
        }

        /// <summary>
        /// Gets the reference entity
        /// </summary>
        public LinearEntity3d ReferenceEntity { get { return m_referenceEntity; } }

        /// <summary>
        /// Sets the reference entity.
        /// </summary>
        public void SetReferenceEntity(LinearEntity3d referenceEntity)
        {
            // Only stores the entity and does not touch a current rule; the entity reaches a rule
            // only when UpdateRule creates one.
            m_referenceEntity = referenceEntity;
        }
        #endregion

        #region Private helper methods
        /// <summary>
        /// Assigns a default only to holders that are still null: Downward design, volume target,
        /// freeboard 1.0, side slope 1.0, target elevation 0.0 and target volume 1000.0. Holders
        /// already loaded from a rule keep their values.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_topOrBottom == null)
            {
                m_topOrBottom =  new OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>>(new OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>(DTMPondDesignCriteria.DTMPondDesignMethodEnum.Downward));
            }
            if (m_pondTarget == null)
            {
                m_pondTarget = new OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>>(new OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>(DTMPondDesignCriteria.DTMPondTargetEnum.VolumeTarget));
            }

            if (m_freeBoard == null)
            {
                m_freeBoard = new EntryHolder<DistanceEntry>(new DistanceEntry(1.0));
            }
            if (m_sideSlope == null)
            {
                m_sideSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(1.0));
            }
            if (m_targetElevation == null)
            {
                m_targetElevation = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_targetVolume == null)
            {
                m_targetVolume = new EntryHolder<VolumeEntry>(new VolumeEntry(1000.0));
            }
        }

        private void InitEntries()
        {
            m_sideSlope.IsPassive = false;
            m_freeBoard.IsPassive = false;
            

            if (m_pondTarget.Entry.Value == DTMPondDesignCriteria.DTMPondTargetEnum.VolumeTarget)
                m_targetElevation.IsPassive = true;
            if (m_pondTarget.Entry.Value == DTMPondDesignCriteria.DTMPondTargetEnum.TargetElevation)
                m_targetVolume.IsPassive = true;
        }

        /// <summary>
        /// Reads every value from CurrentRule, so CurrentRule must be non-null. The option holders
        /// wrap the rule's own option entries, while the distance, slope and volume holders wrap
        /// ShallowCopy results.
        /// </summary>
        private void SetEntries()
        {
            m_referenceEntity = CurrentRule.ReferenceEntity;
            m_topOrBottom = new OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>>(CurrentRule.PondDesignMethod);
            m_pondTarget = new OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondTargetEnum>>(CurrentRule.PondTarget);
            m_freeBoard = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.FreeBoard.ShallowCopy());
            m_sideSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.SideSlope.ShallowCopy());
            m_targetElevation = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.TargetElevation.ShallowCopy());
            m_targetVolume = new EntryHolder<VolumeEntry>((VolumeEntry)CurrentRule.TargetVolume.ShallowCopy());
        }

        /// <summary>
        /// Sets IsPassive only to true and never clears it, and it leaves freeboard and side slope
        /// alone.
        /// </summary>
        private void SetPassiveEntries()
        {
            if (m_pondTarget.Entry.Value == DTMPondDesignCriteria.DTMPondTargetEnum.VolumeTarget)
                m_targetElevation.IsPassive = true;
            if (m_pondTarget.Entry.Value == DTMPondDesignCriteria.DTMPondTargetEnum.TargetElevation)
                m_targetVolume.IsPassive = true;
        }

        #endregion

        /// <summary>
        /// Reloads the entries from the current rule.
        /// </summary>
        protected override void UpdateEntries()
        {
            // Follows the same load sequence as the rule constructor: copy from the current rule,
            // fill any holder left null if copying throws, then mark the unchosen target passive.
            // A thrown exception still propagates and skips the passive marking.
            try
            {        
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }

        /// <summary>
        /// Gets the geometric space of the controller.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                // Returns the ThreeDSpace given to Install, typed as its GeometricSpace base.
                return m_geometricSpace;
            }
        }
    }
}
