/*
 * Presents a volume rule's settings and results as editable or read-only entry holders, and turns
 * the chosen volume method into a new rule when needed. With a rule given, the constructor reads
 * its factors, results and, for a plane rule, its plane level. It then fills any holder left null
 * with a default and marks which holders may be edited. UpdateEntries repeats that sequence on
 * refresh. UpdateRule maps the selected method to a rule type and creates a rule of that type only
 * when the current rule is missing or of another type. The reference terrains and boundary come
 * only from their setters and are used only when such a rule is created.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.ECSystem;
using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Serves volume rules that compare two terrains or compare one terrain against a horizontal
    /// plane.
    /// </summary>
    public class DTMEntityVolumeRuleController : GeometricRuleController<BaseDTMEntityVolumeRule>
    {
        /// <summary>
        /// User choice of method. GetVolumeRuleType maps DTMToDTM to the two-terrain rule and Plane
        /// to the plane rule.
        /// </summary>
        public enum VolumeOption
        {
            DTMToDTM,
            Plane
        }

        private enum VolumeRuleType
        {
            UnknownType,
            DTMEntityVolumeByDTMEntitiesRule,
            DTMEntityVolumeByPlaneRule
        }

        public DTMEntityVolumeRuleController()
        {
            // With no rule to read, every entry starts from its default: Plane method, zero plane,
            // unit factors, zero volumes.
            InitializeNullEntries();
        }

        public DTMEntityVolumeRuleController(IObjectTracker objectSpace, BaseDTMEntityVolumeRule rule)
            : base(objectSpace, rule)
        {
            try
            {
                // If SetEntries throws partway, the finally block still fills every null holder
                // before the exception leaves the constructor. SetPassiveEntries is then skipped.
                SetEntries();
            }
            finally
            {
                InitializeNullEntries(); // Methods are not always exclusive in what Entries are not NULL...
            }
            SetPassiveEntries();
        }

        public void Install(IObjectTracker objectSpace, CivilModel civmodel)
        {
            InstallInternal(objectSpace, civmodel);
        }

        /// <summary>
        /// Not set from the rule in SetEntries, so it takes InitializeNullEntries' Plane default.
        /// </summary>
        private OptionEntryHolder<OptionEntry<VolumeOption>> m_volumeOption;

        /// <summary>
        /// The reference terrains and boundary are only held here until UpdateRule passes them to a
        /// new rule.
        /// </summary>
        private DTMEntity m_refDTM;
        private DTMEntity m_secondRefDTM;
        private LinearEntity2d m_referenceBoundaryElement;

        private EntryHolder<SignedDistanceEntry> m_plane;
        private EntryHolder<DoubleEntry> m_cutFactor;
        private EntryHolder<DoubleEntry> m_fillFactor;

        private EntryHolder<VolumeEntry> m_fill;
        private EntryHolder<VolumeEntry> m_cut;
        private EntryHolder<VolumeEntry> m_balance;

        /// <summary>
        /// Starts false and is reset to false on every SetEntries.
        /// </summary>
        private BoolEntryHolder m_persist = new BoolEntryHolder(new BoolEntry(false));

        private ThreeDSpace m_geometricSpace;

        public void SetReferenceDTM(DTMEntity refDTM)
        {
            m_refDTM = refDTM;
        }

        public void SetSecondReferenceDTM(DTMEntity secondRefDTM)
        {
            m_secondRefDTM = secondRefDTM;
        }

        public void SetReferenceBoundary(LinearEntity2d boundary)
        {
            m_referenceBoundaryElement = boundary;
        }

        public void SetPlane(DistanceEntry val)
        {
        }

        public void SetCutFactor(DoubleEntry val)
        {
        }

        public void SetFillFactor(DoubleEntry val)
        {
        }

        /// <summary>
        ///  Update the rule according to current entries.
        ///  Used by Action rule to implement a single UpdateElement to support Many Action constructors
        /// </summary>
        public override void UpdateRule()
        {
            // An existing rule of the matching type is left untouched, so changed entries are not
            // written into it here.
            BaseDTMEntityVolumeRule rule = CurrentRule != null ? CurrentRule : null;

            switch( GetVolumeRuleType() )
            {
                case VolumeRuleType.UnknownType:
                    return;
                case VolumeRuleType.DTMEntityVolumeByDTMEntitiesRule:
                    if( rule != null )
                    {
                        // A rule of the other type becomes null here, which leads to a new rule of
                        // the selected type.
                        rule = rule as DTMEntityVolumeByDTMEntitiesRule;
                    }

                    if( rule == null )
                    {
                        // The new rule gets this controller's references and the entries held in
                        // the factor holders.
                        CurrentRule = new DTMEntityVolumeByDTMEntitiesRule(CivilModel, ReferenceDTM, SecondRefDTM,
                                                                       ReferenceBoundary, CutFactor.Entry, FillFactor.Entry);
                    }

                    break;
                case VolumeRuleType.DTMEntityVolumeByPlaneRule:
                    if( rule != null )
                    {
                        rule = rule as DTMEntityVolumeByPlaneRule;
                    }

                    if( rule == null )
                    {
                        CurrentRule = new DTMEntityVolumeByPlaneRule(CivilModel, ReferenceDTM, ReferenceBoundary,
                                                                     Plane.Entry, CutFactor.Entry, FillFactor.Entry);
                    }

                    break;
            }
        }

        public OptionEntryHolder<OptionEntry<VolumeOption>> VolumeMethod
        {
            get { return m_volumeOption; }
        }

        public EntryHolder<SignedDistanceEntry> Plane
        {
            get { return m_plane; }
        }

        public EntryHolder<DoubleEntry> CutFactor
        {
            get { return m_cutFactor; }
        }

        public EntryHolder<DoubleEntry> FillFactor
        {
            get { return m_fillFactor; }
        }

        public EntryHolder<VolumeEntry> Fill
        {
            get { return m_fill; }
        }

        public EntryHolder<VolumeEntry> Cut
        {
            get { return m_cut; }
        }

        public EntryHolder<VolumeEntry> Balance
        {
            get { return m_balance; }
        }

        public BoolEntryHolder Persist
        {
            get { return m_persist; }
        }

        public DTMEntity ReferenceDTM
        {
            get { return m_refDTM; }
        }

        public DTMEntity SecondRefDTM
        {
            get { return m_secondRefDTM; }
        }

        public LinearEntity2d ReferenceBoundary
        {
            get { return m_referenceBoundaryElement; }
        }

        // Set all sub-controllers from Current Rule
        private void SetEntries()
        {
            // The factors are taken from the rule through ShallowCopy, not by reference to the
            // rule's own entry objects.
            m_cutFactor = new EntryHolder<DoubleEntry>((DoubleEntry)CurrentRule.CutFactor.ShallowCopy());
            m_fillFactor = new EntryHolder<DoubleEntry>((DoubleEntry)CurrentRule.FillFactor.ShallowCopy());

            BaseDTMEntityVolumeRule rule = CurrentRule;

            m_cut = new EntryHolder<VolumeEntry>(new VolumeEntry(rule.Cut));
            m_fill = new EntryHolder<VolumeEntry>(new VolumeEntry(rule.Fill));
            // Balance is cut minus fill: cut 120 and fill 80 give 40, and a negative value means
            // more fill than cut.
            m_balance = new EntryHolder<VolumeEntry>(new VolumeEntry(rule.Cut - rule.Fill));
            m_persist = new BoolEntryHolder(new BoolEntry(false));

            var rulePlane = CurrentRule as DTMEntityVolumeByPlaneRule;
            // Only a plane rule has a plane level. For a two-terrain rule m_plane stays as it was,
            // and if null it becomes 0 later.
            if( rulePlane != null )
            {
                m_plane = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)rulePlane.Plane.ShallowCopy());
            }
        }

        private void SetPassiveEntries()
        {
            // The method and factors are always editable, and results are always read-only. The
            // plane is locked first, then unlocked only when the current rule is a plane rule.
            m_volumeOption.IsPassive = false;
            m_cutFactor.IsPassive = false;
            m_fillFactor.IsPassive = false;

            m_plane.IsPassive = true;
            m_cut.IsPassive = true;
            m_fill.IsPassive = true;
            m_balance.IsPassive = true;

            if( (CurrentRule as DTMEntityVolumeByPlaneRule) != null )
                m_plane.IsPassive = false;
        }

        /// <summary>
        /// Gives each still-null holder a default: Plane method, plane 0, factors 1, volumes 0,
        /// persist false. Holders already filled are kept.
        /// </summary>
        private void InitializeNullEntries()
        {
            if( m_volumeOption == null )
                m_volumeOption = new OptionEntryHolder<OptionEntry<VolumeOption>>(new OptionEntry<VolumeOption>(VolumeOption.Plane));

            if( m_plane == null )
                m_plane = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));

            if( m_cutFactor == null )
                m_cutFactor = new EntryHolder<DoubleEntry>(new DoubleEntry(1.0));

            if( m_fillFactor == null )
                m_fillFactor = new EntryHolder<DoubleEntry>(new DoubleEntry(1.0));

            if( m_cut == null )
                m_cut = new EntryHolder<VolumeEntry>(new VolumeEntry(0.0));

            if( m_balance == null )
                m_balance = new EntryHolder<VolumeEntry>(new VolumeEntry(0.0));

            if( m_fill == null )
                m_fill = new EntryHolder<VolumeEntry>(new VolumeEntry(0.0));

            if( m_plane == null )
                m_plane = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));

            if( m_persist == null )
                m_persist = new BoolEntryHolder(new BoolEntry(false));
        }

        private VolumeRuleType GetVolumeRuleType()
        {
            // Starts as the two-terrain type, which is also the result for any value not listed
            // below. In the shown code UnknownType is never returned here.
            VolumeRuleType outputType = VolumeRuleType.DTMEntityVolumeByDTMEntitiesRule;
            switch (VolumeMethod.Entry.Value)
            {
                case VolumeOption.DTMToDTM:
                    outputType = VolumeRuleType.DTMEntityVolumeByDTMEntitiesRule;
                    break;
                case VolumeOption.Plane:
                    outputType = VolumeRuleType.DTMEntityVolumeByPlaneRule;
                    break;
            }

            return outputType;
        }

        protected override void UpdateEntries()
        {
            try
            {
                SetEntries();
            }
            finally
            {
                // Refresh runs the same sequence as the rule constructor: read from the rule, fill
                // the gaps, then set which holders may be edited.
                InitializeNullEntries(); // Methods are not always exclusive in what Entries are not NULL...
            }
            SetPassiveEntries();
        }

        public override GeometricSpace GeometricSpace
        {
            get { return m_geometricSpace; }
        }
    }
}
