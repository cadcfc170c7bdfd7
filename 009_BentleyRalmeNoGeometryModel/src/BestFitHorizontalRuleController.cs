/*
 * Collects the inputs for a best-fit horizontal rule and builds the rule from them. Callers set
 * the civil model, factory, references and entry values through the setters, and UpdateRule then
 * picks a rule constructor by the best-fit option. When an existing rule is wrapped, SetEntries
 * builds holders around that rule's entries. InitializeNullEntries then fills every holder left
 * null with a default, so the setters and properties can rely on non-null holders. UpdateEntries
 * repeats that sequence to resync with the current rule.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    public class BestFitHorizontalRuleController : GeometricRuleController<BestFitHorizontalRule>
    {
        /// <summary>
        /// Stays false until ForceNewRuleOnUpdate is assigned. While it is true, UpdateRule builds
        /// a new rule even when one already exists.
        /// </summary>
        bool m_forceNewRuleOnUpdate = false;

        private OptionEntryHolder<OptionEntry<BestFitHorizontalOption>> m_bestFit;
        private EntryHolder<DistanceEntry> m_envelope;
        private EntryHolder<DistanceEntry> m_radiusRounding;
        /// <summary>
        /// These two start non-null, with spirals off and symmetry forced, so InitializeNullEntries
        /// leaves them alone after the parameterless constructor. Its own BoolEntry() defaults
        /// apply only after SetEntries has left them null.
        /// </summary>
        private BoolEntryHolder m_includeSpirals = new BoolEntryHolder(new BoolEntry(false));
        private BoolEntryHolder m_forceSymmetricalSpirals = new BoolEntryHolder(new BoolEntry(true));
        private EntryHolder<DistanceEntry> m_spiralLengthRounding;
        private EntryHolder<RadiusEntry> m_flatteningRadius;

        private LinearEntity m_referenceCenter = null;
        private LinearEntity m_referenceLeft = null;
        private LinearEntity m_referenceRight = null;

        private TwoDSpace m_geometricSpace = null;

        /// <summary>
        /// These are not read from the rule. SetCivilModel and SetFactory set them, and UpdateRule
        /// passes them as they are to every rule constructor, so set both before a rule is built.
        /// </summary>
        CivilModel m_civilModel = null;
        ILinearEntity2dFactory m_factory = null;

        public BestFitHorizontalRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// The finally block runs InitializeNullEntries even if SetEntries throws, so every holder
        /// is non-null before SetPassiveEntries reads m_bestFit.
        /// </summary>
        public BestFitHorizontalRuleController(IObjectTracker objectSpace, BestFitHorizontalRule rule)
            : base(objectSpace, rule)
        {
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
        /// Assigning either true or false turns the flag on, and nothing in this class turns it
        /// off.
        /// </summary>
        public bool ForceNewRuleOnUpdate
        {
            set
            {
                m_forceNewRuleOnUpdate = true;
            }
        }

        public void SetCivilModel(CivilModel civilModel)
        {
            m_civilModel = civilModel;
        }

        public void SetFactory(ILinearEntity2dFactory factory)
        {
            m_factory = factory;
        }

        public void SetReferenceCenter(LinearEntity reference)
        {
            m_referenceCenter = reference;
        }

        public void SetReferenceLeft(LinearEntity reference)
        {
            m_referenceLeft = reference;
        }

        public void SetReferenceRight(LinearEntity reference)
        {
            m_referenceRight = reference;
        }

        /// <summary>
        /// Maps 1 to multi-element, 2 to single-element and 3 to edge fitting; any other value
        /// leaves the current option unchanged. Example: SetBestFitOption(2) makes the next
        /// UpdateRule that builds a rule use the centerline-plus-envelope constructor.
        /// </summary>
        public void SetBestFitOption(int val)
        {
            switch (val)
            {
                case 3:
                    m_bestFit.Entry.Value = BestFitHorizontalOption.BestFitByEdges;
                    break;
                case 1:
                    m_bestFit.Entry.Value = BestFitHorizontalOption.MultiElementBestFit;
                    break;
                case 2:
                    m_bestFit.Entry.Value = BestFitHorizontalOption.SingleElementBestFit;
                    break;
            }
        }

        /// <summary>
        /// Replaces the entry inside the existing holder. The holder is non-null here because both
        /// constructors end with InitializeNullEntries.
        /// </summary>
        public void SetEnvelope(DistanceEntry val)
        {
            m_envelope.Entry = val;
        }

        public void SetRadiusRounding(DistanceEntry val)
        {
            m_radiusRounding.Entry = val;
        }

        public void SetSpiralLengthRounding(DistanceEntry val)
        {
            m_spiralLengthRounding.Entry = val;
        }

        public void SetFlatteningRadius(RadiusEntry val)
        {
            m_flatteningRadius.Entry = val;
        }

        /// <summary>
        /// Builds a rule only when none exists or a new one is forced; otherwise it returns with
        /// nothing changed. Single-element mode passes only the centerline and the envelope, and
        /// multi-element mode adds the switches and the rounding entries. Edge mode needs both edge
        /// references set, or no rule is built.
        /// </summary>
        public override void UpdateRule()
        {
            if (CurrentRule == null || m_forceNewRuleOnUpdate)
            {
                if (BestFit.Entry.Value == BestFitHorizontalOption.SingleElementBestFit)
                {
                    CurrentRule = new BestFitHorizontalRule(m_civilModel, ReferenceCenter, Envelope.Entry, m_factory);
                }
                else if (BestFit.Entry.Value == BestFitHorizontalOption.MultiElementBestFit)
                {
                    CurrentRule = new BestFitHorizontalRule(m_civilModel, ReferenceCenter, Envelope.Entry, IncludeSpirals.Entry, ForceSymmetricalSpirals.Entry, RadiusRounding.Entry, SpiralLengthRounding.Entry, FlatteningRadius.Entry, m_factory);
                }
                else if (BestFit.Entry.Value == BestFitHorizontalOption.BestFitByEdges && ReferenceLeft != null && ReferenceRight != null)
                {
                    CurrentRule = new BestFitHorizontalRule(m_civilModel, ReferenceLeft, ReferenceRight, Envelope.Entry, IncludeSpirals.Entry, ForceSymmetricalSpirals.Entry, RadiusRounding.Entry, SpiralLengthRounding.Entry, FlatteningRadius.Entry, m_factory);
                }
            }
        }

        public LinearEntity ReferenceCenter
        {
            get
            {
                return m_referenceCenter;
            }
        }

        public LinearEntity ReferenceLeft
        {
            get
            {
                return m_referenceLeft;
            }
        }

        public LinearEntity ReferenceRight
        {
            get
            {
                return m_referenceRight;
            }
        }

        public OptionEntryHolder<OptionEntry<BestFitHorizontalOption>> BestFit
        {
            get
            {
                return m_bestFit;
            }
        }

        public EntryHolder<DistanceEntry> Envelope
        {
            get
            {
                return m_envelope;
            }
        }

        public EntryHolder<DistanceEntry> RadiusRounding
        {
            get
            {
                return m_radiusRounding;
            }
        }

        public BoolEntryHolder IncludeSpirals
        {
            get
            {
                return m_includeSpirals;
            }
        }

        public BoolEntryHolder ForceSymmetricalSpirals
        {
            get
            {
                return m_forceSymmetricalSpirals;
            }
        }

        public EntryHolder<DistanceEntry> SpiralLengthRounding
        {
            get
            {
                return m_spiralLengthRounding;
            }
        }

        public EntryHolder<RadiusEntry> FlatteningRadius
        {
            get
            {
                return m_flatteningRadius;
            }
        }

        /// <summary>
        /// Fills each null holder with a default: the multi-element option, zero distances and
        /// radius, and default bool entries. Holders that already exist are kept.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_bestFit == null)
            {
                m_bestFit = new OptionEntryHolder<OptionEntry<BestFitHorizontalOption>>(new OptionEntry<BestFitHorizontalOption>(BestFitHorizontalOption.MultiElementBestFit));
            }
            if (m_envelope == null)
            {
                m_envelope = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_radiusRounding == null)
            {
                m_radiusRounding = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_includeSpirals == null)
            {
                m_includeSpirals = new BoolEntryHolder(new BoolEntry());
            }
            if (m_forceSymmetricalSpirals == null)
            {
                m_forceSymmetricalSpirals = new BoolEntryHolder(new BoolEntry());
            }
            if (m_spiralLengthRounding == null)
            {
                m_spiralLengthRounding = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_flatteningRadius == null)
            {
                m_flatteningRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }
        }

        private void NullEntries()
        {
            m_bestFit = null;
            m_envelope = null;
            m_radiusRounding = null;
            m_includeSpirals = null;
            m_forceSymmetricalSpirals = null;
            m_spiralLengthRounding = null;
            m_flatteningRadius = null;
        }

        /// <summary>
        /// Reads CurrentRule, so that rule must be set first. BestFit and Envelope are wrapped
        /// without a check, while each other holder becomes null when the rule returns null for
        /// that entry. InitializeNullEntries later gives those holders defaults.
        /// </summary>
        private void SetEntries()
        {
            m_bestFit = new OptionEntryHolder<OptionEntry<BestFitHorizontalOption>>(CurrentRule.BestFit);
            m_envelope = new EntryHolder<DistanceEntry>(CurrentRule.Envelope);
            m_radiusRounding = CurrentRule.RadiusRounding != null ? new EntryHolder<DistanceEntry>(CurrentRule.RadiusRounding) : null;
            m_includeSpirals = CurrentRule.IncludeSpirals != null ? new BoolEntryHolder(CurrentRule.IncludeSpirals) : null;
            m_forceSymmetricalSpirals = CurrentRule.ForceSymmetricalSpirals != null ? new BoolEntryHolder(CurrentRule.ForceSymmetricalSpirals) : null;
            m_spiralLengthRounding = CurrentRule.SpiralLengthRounding != null ? new EntryHolder<DistanceEntry>(CurrentRule.SpiralLengthRounding) : null;
            m_flatteningRadius = CurrentRule.FlatteningRadius != null ? new EntryHolder<RadiusEntry>(CurrentRule.FlatteningRadius) : null;
        }

        /// <summary>
        /// Marks the option holder as not passive, then calls UpdatePassiveEntries, which does
        /// nothing in this class.
        /// </summary>
        private void SetPassiveEntries()
        {
            m_bestFit.IsPassive = false;
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Clearing every holder first means that if SetEntries throws partway, the fields it did
        /// not reach fall back to defaults instead of keeping holders from the earlier rule.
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
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
        }

        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
