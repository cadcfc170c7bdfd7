using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class ProfileByProjectingLinEnt3dComplexSlopeRuleController
    /// </summary>
    public class ProfileByProjectingLinEnt3dComplexSlopeRuleController : BaseProfileByPointsRangeOffsetRuleController<ProfileByProjectingLinEnt3dComplexSlopeRule>
    {
        /// <summary>
        /// The reference LinearEntity3d.
        /// </summary>
        private LinearEntity3d m_element3d;

        /// <summary>
        /// Gets or sets the m_slopeStyle.
        /// </summary>
        /// <value>The m_slope style.</value>
        private OptionEntryHolder<OptionEntry<ComplexSlopeStyle>> m_slopeStyle;

        /// <summary>
        /// Gets or sets the m_slopeMethod.
        /// </summary>
        /// <value>The m_slope method.</value>
        private OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>> m_slopeMethod;

        /// <summary>
        /// Gets or sets the m_startVerticalOffset.
        /// </summary>
        /// <value>The m_start vertical offset.</value>
        private EntryHolder<DeltaZEntry> m_startVerticalOffset;

        /// <summary>
        /// Gets or sets the m_endVerticalOffset.
        /// </summary>
        /// <value>The m_end vertical offset.</value>
        private EntryHolder<DeltaZEntry> m_endVerticalOffset;

        /// <summary>
        /// Gets or sets the m_startSlope.
        /// </summary>
        /// <value>The m_start slope.</value>
        private EntryHolder<SlopeEntry> m_startSlope;

        /// <summary>
        /// Gets or sets the m_endSlope.
        /// </summary>
        /// <value>The m_end slope.</value>
        private EntryHolder<SlopeEntry> m_endSlope;

        /// <summary>
        /// Gets or sets the m_firstArcLength.
        /// </summary>
        /// <value>The m_first arc length.</value>
        private EntryHolder<DistanceEntry> m_firstArcLength;

        /// <summary>
        /// Gets or sets the m_secondArcLength.
        /// </summary>
        /// <value>The m_second arc length.</value>
        private EntryHolder<DistanceEntry> m_secondArcLength;

        /// <summary>
        /// Gets the current rule controller.
        /// </summary>
        /// <value>The current rule controller.</value>
        public ProfileByProjectingLinEnt3dComplexSlopeRuleController CurrentRuleController => this;

        /// <summary>
        /// Gets the slope style option.
        /// </summary>
        /// <value>The slope style option.</value>
        public OptionEntryHolder<OptionEntry<ComplexSlopeStyle>> SlopeStyleOption => m_slopeStyle;

        /// <summary>
        /// Gets the slope method option.
        /// </summary>
        /// <value>The slope method option.</value>
        public OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>> SlopeMethodOption => m_slopeMethod;

        /// <summary>
        /// Gets the start vertical offset.
        /// </summary>
        /// <value>The start vertical offset.</value>
        public EntryHolder<DeltaZEntry> StartVerticalOffset => m_startVerticalOffset;

        /// <summary>
        /// Gets the end vertical offset.
        /// </summary>
        /// <value>The end vertical offset.</value>
        public EntryHolder<DeltaZEntry> EndVerticalOffset => m_endVerticalOffset;

        /// <summary>
        /// Gets the start slope.
        /// </summary>
        /// <value>The start slope.</value>
        public EntryHolder<SlopeEntry> StartSlope => m_startSlope;

        /// <summary>
        /// Gets the end slope.
        /// </summary>
        /// <value>The end slope.</value>
        public EntryHolder<SlopeEntry> EndSlope => m_endSlope;

        /// <summary>
        /// Gets the first arc length.
        /// </summary>
        /// <value>The first arc length.</value>
        public EntryHolder<DistanceEntry> FirstArcLength => m_firstArcLength;

        /// <summary>
        /// Gets the second arc length.
        /// </summary>
        /// <value>The second arc length.</value>
        public EntryHolder<DistanceEntry> SecondArcLength => m_secondArcLength;

        /// <summary>
        /// Set the Reference LinearEntity3d.
        /// </summary>
        /// <param name="element">Reference LinearEntity3d.</param>
        public void SetReferenceLineartEntity3d(LinearEntity3d element)
        {
            // Only stored here; no other code in this class reads it.
            m_element3d = element;
        }

        /// <summary>
        /// Sets the slope style option.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetSlopeStyleOption(int val)
        {
            // Maps integer codes to slope styles. Codes outside 1 to 9 leave the current style
            // unchanged.
            switch (val)
            {
                case 1:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.Constant;
                    break;
                case 3:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.Linear;
                    break;
                case 7:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.ReverseBiquadratic;
                    break;
                case 6:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.ReverseCircular;
                    break;
                case 8:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.ReverseCubic;
                    break;
                case 4:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.ReverseSymmetrical;
                    break;
                case 5:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.Spline;
                    break;
                case 9:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.SuperElevation;
                    break;
                case 2:
                    m_slopeStyle.Entry.Value = ComplexSlopeStyle.Variable;
                    break;
            }
        }

        /// <summary>
        /// Sets the slope method option.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetSlopeMethodOption(int val)
        {
            // Crossfall and VerticalOffset also push the matching start and end entries into the
            // rule. Spline changes only the method, and any other code changes nothing.
            switch (val)
            {
                case 0:
                    m_slopeMethod.Entry.Value = SlopeDefinitionMethod.Crossfall;
                    CurrentRule.SetSlopeOffset(new SlopeOffsetDefinition(StartSlope.Entry, EndSlope.Entry));
                    break;
                case 1:
                    m_slopeMethod.Entry.Value = SlopeDefinitionMethod.VerticalOffset;
                    CurrentRule.SetSlopeOffset(new SlopeOffsetDefinition(StartVerticalOffset.Entry, EndVerticalOffset.Entry));
                    break;
                case 2:
                    m_slopeMethod.Entry.Value = SlopeDefinitionMethod.Spline;
                    break;
            }
        }

        /// <summary>
        /// Sets the start vertical offset.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetStartVerticalOffset(DeltaZEntry val)
        {
        }

        /// <summary>
        /// Sets the end vertical offset.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetEndVerticalOffset(DeltaZEntry val)
        {
        }

        /// <summary>
        /// Sets the start slope.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetStartSlope(SlopeEntry val)
        {
        }

        /// <summary>
        /// Sets the end slope.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetEndSlope(SlopeEntry val)
        {
        }

        /// <summary>
        /// Sets the first arc length.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetFirstArcLength(DistanceEntry val)
        {
        }

        /// <summary>
        /// Sets the second arc length.
        /// </summary>
        /// <param name="val">The val.</param>
        public void SetSecondArcLength(DistanceEntry val)
        {
        }

        /// <summary>
        /// Updates the rule.
        /// </summary>
        public override void UpdateRule()
        {
        }

        /// <summary>
        /// Sets the entries.
        /// </summary>
        private void SetEntries()
        {
            // Slope style and method are wrapped without a null check; the other entries are
            // wrapped only when the rule has them.
            m_slopeStyle = new OptionEntryHolder<OptionEntry<ComplexSlopeStyle>>(CurrentRule.SlopeStyle);
            m_slopeMethod = new OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>>(CurrentRule.SlopeMethod);
            if (CurrentRule.StartVerticalOffset != null)
            {
                m_startVerticalOffset = new EntryHolder<DeltaZEntry>(CurrentRule.StartVerticalOffset);
            }
            if (CurrentRule.EndVerticalOffset != null)
            {
                m_endVerticalOffset = new EntryHolder<DeltaZEntry>(CurrentRule.EndVerticalOffset);
            }
            if (CurrentRule.StartCrossfall != null)
            {
                m_startSlope = new EntryHolder<SlopeEntry>(CurrentRule.StartCrossfall);
            }
            if (CurrentRule.EndCrossfall != null)
            {
                m_endSlope = new EntryHolder<SlopeEntry>(CurrentRule.EndCrossfall);
            }
            if (CurrentRule.ArcLength1 != null)
            {
                m_firstArcLength = new EntryHolder<DistanceEntry>(CurrentRule.ArcLength1);
            }
            if (CurrentRule.ArcLength2 != null)
            {
                m_secondArcLength = new EntryHolder<DistanceEntry>(CurrentRule.ArcLength2);
            }
            // The base entries are set after the slope entries.
            base.SetEntries();
        }

        /// <summary>
        /// Initializes the null entries.
        /// </summary>
        /// <param name="distance">The distance.</param>
        /// <param name="direction">The direction.</param>
        private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
        {
            // Fills only the holders still null, so values read from the rule are kept. Defaults
            // are a Constant style, the VerticalOffset method and zeros.
            if (m_slopeStyle == null)
            {
                m_slopeStyle = new OptionEntryHolder<OptionEntry<ComplexSlopeStyle>>(new OptionEntry<ComplexSlopeStyle>(ComplexSlopeStyle.Constant));
            }
            if (m_slopeMethod == null)
            {
                m_slopeMethod = new OptionEntryHolder<OptionEntry<SlopeDefinitionMethod>>(new OptionEntry<SlopeDefinitionMethod>(SlopeDefinitionMethod.VerticalOffset));
            }
            if (m_startVerticalOffset == null)
            {
                m_startVerticalOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            }
            if (m_endVerticalOffset == null)
            {
                m_endVerticalOffset = new EntryHolder<DeltaZEntry>(new DeltaZEntry(0.0));
            }
            if (m_startSlope == null)
            {
                m_startSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0.0));
            }
            if (m_endSlope == null)
            {
                m_endSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(0.0));
            }
            if (m_firstArcLength == null)
            {
                m_firstArcLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_secondArcLength == null)
            {
                m_secondArcLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            base.InitializeNullEntries(distance, direction);
        }

        /// <summary>
        /// Sets the passive entries.
        /// </summary>
        private void SetPassiveEntries()
        {
            // All slope entries become editable before the base class and UpdatePassiveEntries
            // apply their own passive states.
            m_slopeStyle.IsPassive = false;
            m_slopeMethod.IsPassive = false;
            m_startVerticalOffset.IsPassive = false;
            m_endVerticalOffset.IsPassive = false;
            m_startSlope.IsPassive = false;
            m_endSlope.IsPassive = false;
            m_firstArcLength.IsPassive = false;
            m_secondArcLength.IsPassive = false;
            base.SetPassiveEntries();
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Updates the passive entries.
        /// </summary>
        private void UpdatePassiveEntries()
        {
        }

        /// <summary>
        /// Nulls the entries.
        /// </summary>
        private void NullEntries()
        {
            m_slopeStyle = null;
            m_slopeMethod = null;
            m_startVerticalOffset = null;
            m_endVerticalOffset = null;
            m_startSlope = null;
            m_endSlope = null;
            m_firstArcLength = null;
            m_secondArcLength = null;
            base.NullEntries();
        }

        /// <summary>
        /// Updates the entries.
        /// </summary>
        protected override void UpdateEntries()
        {
            // The finally block makes sure every holder is non-null even if reading the rule
            // throws, because SetPassiveEntries dereferences all of them.
            try
            {
                // Holders are cleared first so that values from a previous rule do not survive
                // into the refill.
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
        /// Initializes a new instance of the class.
        /// </summary>
        public ProfileByProjectingLinEnt3dComplexSlopeRuleController()
        {
            // Without a rule, every holder starts at its default value.
            InitializeNullEntries(null, null);
        }

        /// <summary>
        /// Initializes a new instance of the class.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="rule">The rule.</param>
        public ProfileByProjectingLinEnt3dComplexSlopeRuleController(IObjectTracker objectSpace, ProfileByProjectingLinEnt3dComplexSlopeRule rule)
            : base(objectSpace, rule)
        {
            // Same order as UpdateEntries: read from the rule, fill any gaps with defaults, then
            // set the passive states.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries(null, null);
            }
            SetPassiveEntries();
        }
    }
}
