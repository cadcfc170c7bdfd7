namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using System;
    using System.Collections.Generic;
    using Bentley.ECObjects.Utils;

    /// <summary>
    /// Object controller class for DTM Entities made By Delta from an other DTM using Plane:
    /// </summary>
    public class DTMEntityByDeltaDTMEntityRuleController : GeometricRuleController<BaseDTMEntityDeltaRule>
    {
        /// <summary>
        /// Direction.
        /// </summary>
        private OptionEntryHolder<OptionEntry<BaseDTMEntityDeltaRule.DeltaOption>> m_deltaOption;

        /// <summary>
        /// Plane.
        /// </summary>
        private EntryHolder<SignedDistanceEntry> m_plane;

        /// <summary>
        /// Offset1.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_offset1;

        /// <summary>
        /// Ref DTMModel1.
        /// </summary>
        private DTMEntity m_refDTM1;

        /// <summary>
        /// Offset2.
        /// </summary>
        private EntryHolder<DeltaZEntry> m_offset2;

        /// <summary>
        /// Ref DTMModel2.
        /// </summary>
        private DTMEntity m_refDTM2;

        /// <summary>
        /// Dtm entity factory.
        /// </summary>
        private IDTMEntityFactory m_factory;

        /// <summary>
        /// Geometric space.
        /// </summary>
        private ThreeDSpace m_geometricSpace;

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityByDeltaDTMEntityRuleController"/> class.
        /// </summary>
        public DTMEntityByDeltaDTMEntityRuleController()
        {
            // Every holder starts from a default: the DTMToDTM option, a zero plane, and zero
            // offsets. The property getters and SetPassiveEntries dereference these holders
            // without null checks.
            InitializeNullEntries();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityByDeltaDTMEntityRuleController"/> class.
        /// </summary>
        /// <param name="factory">DTM factory.</param>
        public DTMEntityByDeltaDTMEntityRuleController(IDTMEntityFactory factory)
        {
            InitializeNullEntries();
            m_factory = factory;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityByDeltaDTMEntityRuleController"/> class.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="rule">The rule.</param>
        public DTMEntityByDeltaDTMEntityRuleController(IObjectTracker objectSpace, DTMEntityByDeltaDTMRule rule)
            : base(objectSpace, rule)
        {
            // The finally block runs InitializeNullEntries even if SetEntries throws. That way
            // every holder exists before SetPassiveEntries dereferences it. The exception itself
            // still propagates out of the constructor.
            try
            {
                SetEntries();
                m_refDTM1 = rule.ReferenceDTMEntity;
                m_refDTM2 = rule.ReferenceDTMEntity2;
            }
            finally
            {
                InitializeNullEntries();
            }

            // Entries are made passive before the rule is assigned, so they start read-only.
            SetPassiveEntries();
            // CurrentRule is assigned last, after the reference fields have been copied from the
            // rule.
            CurrentRule = rule;
        }

        /// <summary>
        /// Gets the Delta method.
        /// </summary>
        public OptionEntryHolder<OptionEntry<BaseDTMEntityDeltaRule.DeltaOption>> DeltaMethod
        {
            get { return m_deltaOption; }
        }

        /// <summary>
        /// Gets the Vertical Offset1.
        /// </summary>
        public EntryHolder<DeltaZEntry> VerticalOffset1
        {
            get { return m_offset1; }
        }

        /// <summary>
        /// Gets the Vertical Offset2.
        /// </summary>
        public EntryHolder<DeltaZEntry> VerticalOffset2
        {
            get { return m_offset2; }
        }

        /// <summary>
        /// Gets the Plane.
        /// </summary>
        public EntryHolder<SignedDistanceEntry> Plane
        {
            get { return m_plane; }
        }

        /// <summary>
        /// Install controller.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="civilModel">The civil model.</param>
        /// <param name="factory">The factory.</param>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, IDTMEntityFactory factory)
        {
            // Install sets only the object space, the model and the factory. It does not touch the
            // geometric space.
            InstallInternal(objectSpace, civilModel);
            m_factory = factory;
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="val">The value.</param>
        public void SetOffset1(DeltaZEntry val)
        {
            UpdateRule();
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="val">The value.</param>
        public void SetOffset2(DeltaZEntry val)
        {
            UpdateRule();
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="val">The value.</param>
        public void SetPlane(SignedDistanceEntry val)
        {
            UpdateRule();
        }

        /// <summary>
        /// Sets the reference DTMEntity.
        /// </summary>
        /// <param name="element">
        /// Value: The RefDTMEntity.
        /// </param>
        public void SetReferenceDTMEntity1(DTMEntity element)
        {
            m_refDTM1 = element;
        }

        /// <summary>
        /// Sets the reference DTMEntity.
        /// </summary>
        /// <param name="element">
        /// Value: The RefDTMEntity.
        /// </param>
        public void SetReferenceDTMEntity2(DTMEntity element)
        {
            m_refDTM2 = element;
        }

        /// <summary>
        /// Gets the Source DTM entity.
        /// </summary>
        public DTMEntity ReferenceDTMEntity1
        {
            get { return m_refDTM1; }
        }

        /// <summary>
        /// Gets the Source DTM entity.
        /// </summary>
        public DTMEntity ReferenceDTMEntity2
        {
            get { return m_refDTM2; }
        }

        /// <summary>
        /// Updates the underlying rule to reflect entries or relevent entities.
        /// </summary>
        public override void UpdateRule()
        {
            // In DTMToDTM mode a rule is created only once, and only when both reference surfaces
            // are set. Once CurrentRule exists, later calls leave it unchanged. If either
            // reference is null, CurrentRule stays null.
            if (m_deltaOption.Entry.Value == BaseDTMEntityDeltaRule.DeltaOption.DTMToDTM)
            {
                if (null == CurrentRule)
                {
                    if (null != m_refDTM1 && null != m_refDTM2)
                    {
                        CurrentRule = new DTMEntityByDeltaDTMRule(CivilModel, m_refDTM1, m_refDTM2, m_offset1.Entry, m_offset2.Entry, m_deltaOption.Entry, m_factory);
                    }
                }
            }
            else
            {
                // Every option other than DTMToDTM replaces CurrentRule with a new plane rule on
                // every call, even when m_refDTM1 is null.
                CurrentRule = new DTMEntityByDeltaPlaneRule(CivilModel, m_refDTM1, m_deltaOption.Entry, m_plane.Entry, m_factory);
            }
        }

        /// <summary>
        /// Initializes the nulls.
        /// </summary>
        private void InitializeNullEntries()
        {
            // Only fields that are still null are filled, so values already copied from a rule are
            // kept.
            if (m_deltaOption == null)
            {
                m_deltaOption = new OptionEntryHolder<OptionEntry<BaseDTMEntityDeltaRule.DeltaOption>>(new OptionEntry<BaseDTMEntityDeltaRule.DeltaOption>(BaseDTMEntityDeltaRule.DeltaOption.DTMToDTM));
            }

            if (m_plane == null)
            {
                m_plane = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0));
            }

            if (m_offset1 == null)
            {
                m_offset1 = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0));
            }

            if (m_offset2 == null)
            {
                m_offset2 = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0));
            }
        }

        /// <summary>
        /// Initialize all entries.
        /// </summary>
        private void InitEntries()
        {
            m_deltaOption.IsPassive = false;
            m_plane.IsPassive = false;
            m_offset1.IsPassive = false;
            m_offset2.IsPassive = false;
        }

        /// <summary>
        /// Sets the entries for property browser.
        /// </summary>
        private void SetEntries()
        {
            // At most one of these casts succeeds. Fields that belong only to the other rule kind
            // keep their previous or default values.
            DTMEntityByDeltaDTMRule rule1 = CurrentRule as DTMEntityByDeltaDTMRule;
            DTMEntityByDeltaPlaneRule rule2 = CurrentRule as DTMEntityByDeltaPlaneRule;
            // The delta option holder wraps the rule's own DeltaMethod entry. The offsets and the
            // plane below wrap a ShallowCopy instead.
            m_refDTM1 = CurrentRule.ReferenceDTMEntity;
            m_deltaOption = new OptionEntryHolder<OptionEntry<BaseDTMEntityDeltaRule.DeltaOption>>(CurrentRule.DeltaMethod);

            if (rule1 != null)
            {
                m_refDTM2 = rule1.ReferenceDTMEntity2;
                // The offsets are read only from a surface-to-surface rule. A plane rule leaves
                // m_offset1 and m_offset2 as they were.
                m_offset1 = new EntryHolder<DeltaZEntry>((DeltaZEntry)rule1.VerticalOffset1.ShallowCopy());
                m_offset2 = new EntryHolder<DeltaZEntry>((DeltaZEntry)rule1.VerticalOffset2.ShallowCopy());
            }

            if (rule2 != null)
            {
                // The plane is read only from a plane rule.
                m_plane = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)rule2.Plane.ShallowCopy());
            }
        }

        /// <summary>
        /// Makes passive all controller's entries.
        /// </summary>
        private void SetPassiveEntries()
        {
            m_deltaOption.IsPassive = true;
            m_plane.IsPassive = true;
            m_offset1.IsPassive = true;
            m_offset2.IsPassive = true;
        }

        /// <summary>
        /// Fired by CurrentRuleChanged to update the controller entries.
        /// </summary>
        protected override void UpdateEntries()
        {
            // Same pattern as the constructor: whatever SetEntries fails to assign falls back to
            // defaults before the entries are made passive.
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
        /// Gets the GeometricSpace of the controler.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }
    }

    /// <summary>
    /// Object controller class for DTM Entities made By Delta from an other DTM using Clip attributes:
    /// </summary>
    public class DTMEntityByClippedDTMEntityRuleController : GeometricRuleController<DTMEntityByClippedDTMEntityRule>
    {
        /// <summary>
        /// Value of a Z offset to calculate the value of the Z elevation of the new generated DTM entity from the values
        /// of the ReferenceDTM
        /// </summary>
        private EntryHolder<DeltaZEntry> m_deltaZ;

        /// <summary>
        /// The horizontal offset to clip the reference DTM.
        /// </summary>
        private EntryHolder<DistanceEntry> m_offset;

        /// <summary>
        /// Clip method.
        /// </summary>
        private OptionEntryHolder<OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod>> m_clipMethod;

        /// <summary>
        /// Ref DTMModel1.
        /// </summary>
        private DTMEntity m_refDTM;

        /// <summary>
        /// Ref boundary elements.
        /// </summary>
        private List<LinearEntity> m_refElements = new List<LinearEntity>();

        /// <summary>
        /// Dtm entity factory.
        /// </summary>
        private IDTMEntityFactory m_factory;

        /// <summary>
        /// Geometric space.
        /// </summary>
        private ThreeDSpace m_geometricSpace;

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityByClippedDTMEntityRuleController"/> class.
        /// </summary>
        public DTMEntityByClippedDTMEntityRuleController()
        {
            // Defaults are the Sparse clipping method, a zero vertical offset and a zero
            // horizontal offset.
            InitializeNullEntries();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityByClippedDTMEntityRuleController"/> class.
        /// </summary>
        /// <param name="factory">DTM factory.</param>
        public DTMEntityByClippedDTMEntityRuleController(IDTMEntityFactory factory)
        {
            InitializeNullEntries();
            m_factory = factory;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityByClippedDTMEntityRuleController"/> class.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="rule">The rule.</param>
        public DTMEntityByClippedDTMEntityRuleController(IObjectTracker objectSpace, DTMEntityByClippedDTMEntityRule rule)
            : base(objectSpace, rule)
        {
            try
            {
                SetEntries();
                m_refDTM = rule.ReferenceDTMEntity;
                // The boundary list is taken by reference. The rule, the controller and the
                // ReferenceElements getter therefore share one List instance, and edits to it are
                // visible to all three.
                m_refElements = rule.ReferenceBoundaryLinearElements;
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
            // The rule is assigned only after the entries are filled and made passive.
            CurrentRule = rule;
        }

        /// <summary>
        /// Install controller.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="civilModel">The civil model.</param>
        /// <param name="space">The geometric space.</param>
        /// <param name="factory">The factory.</param>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, ThreeDSpace space, IDTMEntityFactory factory)
        {
            InstallInternal(objectSpace, civilModel);
            m_factory = factory;
            m_geometricSpace = space;
        }

        /// <summary>
        /// Updates the underling rule to reflect changes in entries.
        /// </summary>
        public override void UpdateRule()
        {
            // A clipped rule is created only once. Later calls do nothing while CurrentRule is
            // set. Any null reference passed here goes straight into the rule constructor.
            if (CurrentRule == null)
            {
                CurrentRule = new DTMEntityByClippedDTMEntityRule(CivilModel, m_refDTM, m_refElements, m_offset.Entry, m_deltaZ.Entry, m_clipMethod.Entry, m_factory);
            }
        }

        /// <summary>
        /// Gets the vertical offset.
        /// </summary>
        public EntryHolder<DeltaZEntry> VerticalOffset
        {
            get { return m_deltaZ; }
        }

        /// <summary>
        /// Gets the horizontal offset.
        /// </summary>
        public EntryHolder<DistanceEntry> HorizontalOffset
        {
            get { return m_offset; }
        }

        /// <summary>
        /// Gets the clipping method.
        /// </summary>
        public OptionEntryHolder<OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod>> ClippingMethod
        {
            get { return m_clipMethod; }
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="val">The value.</param>
        public void SetVerticalOffset(DeltaZEntry val)
        {
            UpdateRule();
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        public void SetHorizontalOffset()
        {
            UpdateRule();
        }

        /// <summary>
        /// Sets the reference LinearEntities.
        /// </summary>
        /// <param name="elements">
        /// Value: The RefElements.
        /// </param>
        public void SetReferenceLinearEntities(List<LinearEntity> elements)
        {
            // The caller's list is stored as is, not copied.
            m_refElements = elements;
        }

        /// <summary>
        /// Sets the reference DTMEntity.
        /// </summary>
        /// <param name="element">
        /// Value: The RefDTM.
        /// </param>
        public void SetReferenceDTMEntity(DTMEntity element)
        {
            m_refDTM = element;
        }

        /// <summary>
        /// Gets the Source DTM entity.
        /// </summary>
        public DTMEntity ReferenceDTMEntity
        {
            get { return m_refDTM; }
        }

        /// <summary>
        /// Gets the Source reference elements by which to clip.
        /// </summary>
        public List<LinearEntity> ReferenceElements
        {
            get { return m_refElements; }
        }

        /// <summary>
        /// Initializes the nulls properties.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_clipMethod == null)
            {
                // Sparse is the default clipping method when no rule supplied one.
                m_clipMethod = new OptionEntryHolder<OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod>>(new OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod>(Bentley.TerrainModelNET.DTMClippingMethod.Sparse));
            }

            if (m_deltaZ == null)
            {
                m_deltaZ = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0));
            }

            if (m_offset == null)
            {
                m_offset = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            }
        }

        /// <summary>
        /// Initialize all entries.
        /// </summary>
        private void InitEntries()
        {
            m_clipMethod.IsPassive = false;
            m_deltaZ.IsPassive = false;
        }

        /// <summary>
        /// Sets the entries for property browser.
        /// </summary>
        private void SetEntries()
        {
            // The clip method holder wraps the rule's own entry, while the offsets wrap a
            // ShallowCopy.
            m_clipMethod = new OptionEntryHolder<OptionEntry<Bentley.TerrainModelNET.DTMClippingMethod>>(CurrentRule.ClippingMethod);
            m_refElements = CurrentRule.ReferenceBoundaryLinearElements;
            m_deltaZ = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.VerticalOffset.ShallowCopy());
            m_offset = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.HorizontalOffset.ShallowCopy());
            m_refDTM = CurrentRule.ReferenceDTMEntity;
        }

        /// <summary>
        /// Makes passive all controller's entries.
        /// </summary>
        private void SetPassiveEntries()
        {
            // Only the vertical offset and the clipping method are made passive. The horizontal
            // offset holder keeps whatever IsPassive state it already had.
            m_deltaZ.IsPassive = true;
            m_clipMethod.IsPassive = true;
        }

        /// <summary>
        /// Fired by CurrentRuleChanged to update the controller entries.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                SetEntries();
            }
            finally
            {
                // A failure in SetEntries still leaves all three holders non-null.
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }

        /// <summary>
        /// Gets the GeometricSpace of the controler.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }
    }
}
