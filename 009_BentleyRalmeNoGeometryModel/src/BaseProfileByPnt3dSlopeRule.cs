using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Defines profile element from a point and a slope. This is a base class for 3 concrete rule classes with different combination of entries (slope, DeltaZ and PIVIndex). The rule has 2 references
    /// </summary>
    public abstract class BaseProfileByPnt3dSlopeRule : BaseProfileEntityRule
    {
        /// <summary> 
        /// Tags uniquely identifying entries of a BaseProfileByPnt3dSlopeRule geometric rule.
        /// </summary>
        public enum EntryTag
        {
            /// <see cref="BaseProfileByPnt3dSlopeRule.ReferencePoint"/>
            ReferencePoint,
            /// <see cref="BaseProfileByPnt3dSlopeRule.Slope"/>
            Slope,
            /// <see cref="BaseProfileByPnt3dSlopeRule.DeltaZ"/>
            DeltaZ
        }

        /// <summary>
        /// Reference tags are a separate numbering from EntryTag. References and entries are stored
        /// and looked up through different calls, so equal numeric values do not clash.
        /// </summary>
        private enum ReferenceTag
        {
            ReferenceElement,
            ReferencePoint,
        }

        internal BaseProfileByPnt3dSlopeRule() : base() { }

        /// <summary>
        /// Creates <see cref="Bentley.RalmeNo.GeometryModel.BaseProfileByPnt3dSlopeRule"/> object.
        /// </summary>
        public BaseProfileByPnt3dSlopeRule(CivilModel civilModel, PointEntity3d referencePoint, LinearEntity2d referenceLinearEntity, SlopeEntry slope, DeltaZEntry deltaZ)
        : base(civilModel)
        {
            // Both references are mandatory. CheckIntegrity reports an error for each one that
            // later reads back as null.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencePoint, referencePoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceElement, referenceLinearEntity);
            // Slope and DeltaZ are optional here. A shallow copy is stored instead of the caller's
            // entry object.
            if (slope != null)
                AddEntry((uint)EntryTag.Slope, slope.ShallowCopy());
            if (deltaZ != null)
                AddEntry((uint)EntryTag.DeltaZ, deltaZ.ShallowCopy());
        }

        /// <summary>
        /// Geometric point that defines profile by a point and a slope
        /// </summary>
        public PointEntity3d ReferencePoint { get { return GetReferenceEntity<PointEntity3d>((uint)ReferenceTag.ReferencePoint); } }

        /// <summary>
        /// Reference profile that "owns" the other profile entity
        /// </summary>
        public LinearEntity2d ReferenceElement { get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferenceElement); } }

        /// <summary>
        /// Profile slope
        /// </summary>
        public SlopeEntry Slope { get { return (SlopeEntry)GetEntry((uint)EntryTag.Slope); } }

        /// <summary>
        /// Profile DeltaZ value
        /// </summary>
        public DeltaZEntry DeltaZ { get { return (DeltaZEntry)GetEntry((uint)EntryTag.DeltaZ); } }

        /// <summary>
        /// Sets slope of the produced profile.
        /// </summary>
        public void SetSlope(SlopeEntry slope)
        {
            // Adds the entry if none exists yet. Otherwise it replaces the entry only when a
            // different object is passed, so passing the instance already held does nothing.
            if (GetEntry((uint)EntryTag.Slope) == null)
                AddEntry((uint)EntryTag.Slope, slope.ShallowCopy());
            else if (Slope != slope)
                ReplaceEntry((uint)EntryTag.Slope, Slope, slope.ShallowCopy());
        }

        /// <summary>
        /// Sets DeltaZ entry.
        /// </summary>
        public void SetDeltaZ(DeltaZEntry deltaZ)
        {
            // Same add-or-replace rule as SetSlope: passing the DeltaZ instance already held
            // leaves the rule unchanged.
            if (GetEntry((uint)EntryTag.DeltaZ) == null)
                AddEntry((uint)EntryTag.DeltaZ, deltaZ.ShallowCopy());
            else if (DeltaZ != deltaZ)
                ReplaceEntry((uint)EntryTag.DeltaZ, DeltaZ, deltaZ.ShallowCopy());
        }

        /// <inheritdoc /> 
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The two checks are independent, so a rule missing both references logs two errors.
            if (ReferenceElement == null)
                report.AddLog(true, this, " : Missing ReferenceElement.");

            if (ReferencePoint == null)
                report.AddLog(true, this, " : Missing ReferencePoint.");
        }
    }

    /// <summary>
    /// Controller object holding intermediate values of entries with temporary rule state between user interface tools calls.
    /// </summary>
    public class ProfileByPnt3dSlopeRuleController : GeometricRuleController<ProfileByPnt3dSlopeRule>
    {
        /// <summary>
        /// Only UpdateRule reads this flag. UpdateRule clears it after building a new rule, so
        /// only the next UpdateRule call builds a new rule.
        /// </summary>
        private bool m_forceNewRuleOnUpdate;
        private PointEntity3d m_refPoint;
        private LinearEntity2d m_refElement;
        private EntryHolder<DeltaZEntry> m_deltaz;
        private EntryHolder<SlopeEntry> m_slope;
        private OptionEntryHolder<OptionEntry<PointSelectionOption>> m_pointSelection;
        private OptionEntryHolder<OptionEntry<PointProjectionOption>> m_pointProjection;
        private OptionEntryHolder<OptionEntry<ProfileAdjustment>> m_profileAdjustment;
        private SectionSpace m_geometricSpace;
        private BaseProfileEntityFactory m_factory;

        /// <summary>
        /// Constructs controller object.
        /// </summary>
        public ProfileByPnt3dSlopeRuleController() { InitializeNullEntries(); }

        /// <summary>
        /// Constucts controller object that wraps input rule and reference entries intermediate values maintaining complicant with the tool states definition.
        /// </summary>
        public ProfileByPnt3dSlopeRuleController(IObjectTracker objectSpace, ProfileByPnt3dSlopeRule rule)
            : base(objectSpace, rule)
        {
            // The finally block runs InitializeNullEntries even when reading entries from the rule
            // throws. Every holder is then non-null, but the exception still propagates and
            // SetPassiveEntries is skipped.
            try
            {
                // When extending GeometricRuleController add copy of the section "initialization of the entries ".
                m_geometricSpace = rule.TargetTwoDSpace as LongSectionSpace;

                SetEntries();
            }
            finally
            {
                // restores default values of the entries that are still null
                InitializeNullEntries();
            }

            // This runs after InitializeNullEntries, which is what lets SetPassiveEntries
            // dereference every holder without null checks.
            SetPassiveEntries();
        }

        /// <summary> 
        /// Gets <see cref="Bentley.RalmeNo.GeometryModel.PointEntity3d"/> object holding reference point entity of the current (under construction) rule.
        /// <remarks>
        /// Note that point entity object returned from this property is one internal to the controller and <see cref="CurrentRule"/>. It shams memory (heap) objects 
        /// with advantage of having in place definition of entity patterns for the available housed operations.
        /// </remarks>
        /// </summary>
        public PointEntity3d ReferencePoint { get { return m_refPoint; } }

        /// <summary> 
        /// Gets <see cref="Bentley.RalmeNo.GeometryModel.LinearEntity2d"/> object holding referenced profile entity of the current (under construction) rule.
        /// <remarks>
        /// Note that linear entity object returned from this property is one internal to the controller and <see cref="CurrentRule"/>. It shams memory (heap) objects 
        /// with advantage of having in place definition of entity patterns for collection of elements functionality and implementations of the
        /// available housed operations.
        /// </remarks>
        /// </summary>
        public LinearEntity2d ReferenceElement { get { return m_refElement; } }

        /// <summary> 
        /// Gets <see cref="Bentley.RalmeNo.GeometryModel.EntryHolder{DeltaZEntry}"/> object holding DeltaZ entry value of the current (under construction) rule.
        /// </summary>
        public EntryHolder<DeltaZEntry> DeltaZ { get { return m_deltaz; } }

        /// <summary>
        /// Gets <see cref="Bentley.RalmeNo.GeometryModel.EntryHolder{SlopeEntry}"/> object holding Slope entry value of the current (under construction) rule.
        /// </summary>
        public EntryHolder<SlopeEntry> Slope { get { return m_slope; } }

        /// <summary>
        /// Gets holder of <see cref="Bentley.RalmeNo.LinearGeometry.PointSelectionOption"/> object holding option entry value of the current (under construction) rule.
        /// </summary>
        public OptionEntryHolder<OptionEntry<PointSelectionOption>> ElementPointSelectionOption { get { return m_pointSelection; } }

        /// <summary>
        /// Gets holder of <see cref="Bentley.RalmeNo.GeometryModel.PointProjectionOption"/> object holding option entry value of the current (under construction) rule.
        /// </summary>
        public OptionEntryHolder<OptionEntry<PointProjectionOption>> PointProjection { get { return m_pointProjection; } }

        /// <summary>
        /// Gets holder of <see cref="Bentley.RalmeNo.GeometryModel.ProfileAdjustment"/> object holding option entry value of the current (under construction) rule.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ProfileAdjustment>> ProfileAdjustmentOption { get { return m_profileAdjustment; } }

        /// <summary>
        /// Sets <see cref="Bentley.RalmeNo.GeometryModel.LinearEntity2dInPlan"/> object as a valid entity for the ProfileReference entry.
        /// </summary>
        public void SetLinearEntity(LinearEntity2dInPlan element)
        {
            // The element is only stored here. It reaches a rule only when UpdateRule constructs a
            // new one.
            m_refElement = element;
        }

        /// <summary>
        /// Sets <see cref="Bentley.RalmeNo.GeometryModel.PointEntity3d"/> object as a valid entity for the ReferencePoint entry.
        /// </summary>
        public void SetPointEntity(PointEntity3d point)
        {
            // Stored only, like the reference element. An existing rule keeps its own reference
            // point until a new rule is created.
            m_refPoint = point;
        }

        /// <summary>
        /// The <see cref="ProfileByPnt3dSlopeRuleController"/> controller will recreate rule object <see cref="ProfileByPnt3dSlopeRule"/> upfate with new entry values.
        /// <remarks>
        /// Use this (bool) property to force creation of new rule object upon the next invocation of <see cref="UpdateRule">UpdateRule()</see>. This option is required when
        ///  element selection (updater) tool is reselected and new set of entries is required rather than reusing the existing rule object with new entries same as current state (just modified).
        ///  This controversial postion taken by entries that have dynamic cardinality for <see cref="GeometricRule.AddMandatoryReferenceEntity(uint, Entity)">geometric rule</see> (as example PI profile rule with geoemtric point as its
        /// reference and its cardinality of several profile elements is related to the location of the point) or for overloads of the component maintaining invarient
        /// nondynamic numbers of the entries.
        /// </remarks>
        /// </summary>
        public bool ForceNewRuleOnUpdate { set { m_forceNewRuleOnUpdate = value; } }

        /// <summary>
        /// Sets temporal geometric space as a source of geometric elements for the composition of the reference linear entity objects used in the construction of the <see cref="ProfileByPnt3dSlopeRule"/> rule object.
        /// </summary>
        public void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory)
        {
            // The factory set here is passed to every rule that UpdateRule creates afterwards.
            m_geometricSpace = longSectionSpace;
            m_factory = factory;
        }

        /// <summary>
        /// Installs the controller into the given object tracker and civil model.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);
        }

        /// <summary>
        /// Sets the given DeltaZ value on the current rule.
        /// </summary>
        public void SetDeltaZ(DeltaZEntry val)
        {
            // Requires CurrentRule to be non-null. The holder in DeltaZ is not updated by this
            // call.
            CurrentRule.SetDeltaZ(val);
        }

        /// <summary>
        /// Sets the given Slope value on the current rule.
        /// </summary>
        public void SetSlope(SlopeEntry val)
        {
            // Requires CurrentRule to be non-null. The holder in Slope is not updated by this
            // call.
            CurrentRule.SetSlope(val);
        }

        /// <summary>
        /// Sets all the currently computed PointSelectionOption value (entry holder) on the rule's property on the rule's.
        /// </summary>
        public void SetPointSelection(int val)
        {
            // Maps tool codes to options: 1 First, 2 Last, 3 All, 4 NoProfile. Any other code
            // leaves the holder's value unchanged, but the entry is still pushed to the rule.
            switch (val)
            {
                case 1:
                    m_pointSelection.Entry.Value = PointSelectionOption.First;
                    break;
                case 3:
                    m_pointSelection.Entry.Value = PointSelectionOption.All;
                    break;
                case 2:
                    m_pointSelection.Entry.Value = PointSelectionOption.Last;
                    break;
                case 4:
                    m_pointSelection.Entry.Value = PointSelectionOption.NoProfile;
                    break;
            }
            // Requires CurrentRule to be non-null. The holder's entry object itself is handed to
            // the rule.
            CurrentRule.SetPointSelection(m_pointSelection.Entry);
        }

        /// <summary>
        /// Sets all the currently computed PointProjection value (entry holder) on the rule's property on the rule's.
        /// </summary>
        public void SetPointProjection(int val)
        {
            // Maps tool codes to options: 1 Radial, 2 Through. Any other code keeps the current
            // value, and the entry is still pushed to the rule.
            switch (val)
            {
                case 1:
                    m_pointProjection.Entry.Value = PointProjectionOption.Radial;
                    break;
                case 2:
                    m_pointProjection.Entry.Value = PointProjectionOption.Through;
                    break;
            }
            CurrentRule.SetPointProjection(m_pointProjection.Entry);
        }

        /// <summary>
        /// Sets the ProfileAdjustmentOption value of the entry holder.
        /// </summary>
        public void SetProfileAdjustmentOption(int val)
        {
            // Maps tool codes to options: 1 None, 2 Minimum, 3 Maximum. Only the holder changes;
            // the value reaches a rule when UpdateRule next creates one.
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

        /// <summary>
        /// Prepares the <see cref="ProfileByPnt3dSlopeRule">rule</see> to produce output when the rule's result is requested. <see cref="GetRuleResult()"/> method
        /// is responsible for invocation of the UpdateRule() before constructing a rule result.
        /// </summary>
        public override void UpdateRule()
        {
            // An existing rule is reused unless the force flag is set. In that case a new rule is
            // built from the current holders and references, replacing the old rule object.
            if (CurrentRule == null || m_forceNewRuleOnUpdate)
            {
                CurrentRule = new ProfileByPnt3dSlopeRule(CivilModel, m_refPoint, m_refElement, m_pointSelection.Entry, m_pointProjection.Entry, m_profileAdjustment.Entry, Slope.Entry, DeltaZ.Entry, m_factory);
                m_forceNewRuleOnUpdate = false;
            }
        }

        /// <summary>
        /// The option holders wrap the rule's own entry objects, while DeltaZ and Slope get shallow
        /// copies. Requires CurrentRule to be set.
        /// </summary>
        private void SetEntries()
        {
            if (m_deltaz != null)
                m_deltaz = new EntryHolder<DeltaZEntry>((DeltaZEntry)CurrentRule.DeltaZ.ShallowCopy());
            if (m_slope != null)
                m_slope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.Slope.ShallowCopy());
            m_pointSelection = new OptionEntryHolder<OptionEntry<PointSelectionOption>>(CurrentRule.PointSelection);
            m_pointProjection = new OptionEntryHolder<OptionEntry<PointProjectionOption>>(CurrentRule.PointProjection);
            m_profileAdjustment = new OptionEntryHolder<OptionEntry<ProfileAdjustment>>(CurrentRule.ProfileAdjustmentOption);
        }

        /// <summary>
        /// Defaults are DeltaZ 0.0, Slope 0.0, First, Radial and None. When a rule exists, DeltaZ
        /// and Slope take their values from it, so the rule's DeltaZ and Slope entries must then be
        /// non-null.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_deltaz == null)
                m_deltaz = new EntryHolder<DeltaZEntry>(CurrentRule != null ? new DeltaZEntry(CurrentRule.DeltaZ.Value) : new DeltaZEntry(0.0));
            if (m_slope == null)
                m_slope = new EntryHolder<SlopeEntry>(CurrentRule != null ? new SlopeEntry(CurrentRule.Slope.Value) : new SlopeEntry(0.0));
            if (m_pointSelection == null)
                m_pointSelection = new OptionEntryHolder<OptionEntry<PointSelectionOption>>(new OptionEntry<PointSelectionOption>(PointSelectionOption.First));
            if (m_pointProjection == null)
                m_pointProjection = new OptionEntryHolder<OptionEntry<PointProjectionOption>>(new OptionEntry<PointProjectionOption>(PointProjectionOption.Radial));
            if (m_profileAdjustment == null)
                m_profileAdjustment = new OptionEntryHolder<OptionEntry<ProfileAdjustment>>(new OptionEntry<ProfileAdjustment>(ProfileAdjustment.None));
        }

        /// <summary>
        /// Marks every holder active. Nothing is passive in this controller, because
        /// UpdatePassiveEntries does nothing.
        /// </summary>
        private void SetPassiveEntries()
        {
            m_deltaz.IsPassive = false;
            m_slope.IsPassive = false;
            m_pointSelection.IsPassive = false;
            m_pointProjection.IsPassive = false;
            m_profileAdjustment.IsPassive = false;

            UpdatePassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
        }

        /// <summary>
        /// The reference element is not cleared here, so it survives an entry refresh while the
        /// reference point does not.
        /// </summary>
        private void NullEntries()
        {
            m_refPoint = null;
            m_deltaz = null;
            m_slope = null;
            m_pointSelection = null;
            m_pointProjection = null;
            m_profileAdjustment = null;
        }

        /// <summary>
        /// Returns null when no rule exists yet, so callers never have to touch CurrentRule
        /// themselves.
        /// </summary>
        private ProfileEntity TargetProfileEntity
        {
            get
            {
                if (CurrentRule == null)
                    return null;
                return CurrentRule.TargetProfileEntity;
            }
        }
        /// <summary>
        /// Order matters here: entries are cleared, re-read from the current rule, and then any
        /// that are still null get defaults. After that, passive flags are set on holders that are
        /// all non-null.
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
                // restores default values of the entries nulled in NullEntries()
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        /// <inheritdoc /> 
        public override GeometricSpace GeometricSpace { get { return m_geometricSpace; } }
    }
}
