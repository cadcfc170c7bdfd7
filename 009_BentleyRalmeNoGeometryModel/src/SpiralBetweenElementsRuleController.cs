/*
 * Connects editable entries to a rule that places a spiral transition between a back element and
 * an ahead element. Each constructor, and UpdateEntries, fills the entry holders from the current
 * rule in the same order: first SetEntries, then InitializeNullEntries for default values, then
 * SetPassiveEntries. UpdateRule builds the back and ahead transition definitions from the
 * inherited entries. It then creates a new rule from all entries, or pushes a subset into the
 * existing rule. The Set…Value methods copy single entries into the rule as the user edits them.
 */
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{


    public class SpiralBetweenElementsRuleController : TransitionRuleController<SpiralBetweenElementsRule>
    {
        /// <summary>
        /// Wraps the rule's solution selection; when no rule supplies one, InitializeNullEntries
        /// defaults it to SolutionSelection.Two.
        /// </summary>
        OptionEntryHolder<OptionEntry<SpiralBetweenElementsRule.SolutionSelection>>  m_transitionSolution;
        /// <summary>
        /// Wraps the rule's spiral ratio when the rule has one; otherwise it holds a default ratio
        /// of 1.0.
        /// </summary>
        EntryHolder<RatioEntry>                                                       m_spiralRatio;
        /// <summary>
        /// Wraps the rule's common radius when the rule has one; otherwise it holds a default
        /// radius of 0.0, which CommonRadiusValue then reports.
        /// </summary>
        EntryHolder<RadiusEntry>                                                      m_commonRadius;
        /// <summary>
        /// Wraps the rule's intermediate element length when the rule has one; otherwise it holds a
        /// default length of 0.0.
        /// </summary>
        EntryHolder<DistanceEntry>                                                    m_intermediateElementLength;

        public SpiralBetweenElementsRuleController()
        {
            // With no rule, every holder gets its default, so a later UpdateRule builds a new rule
            // from these defaults.
            InitializeNullEntries();
        }

        public SpiralBetweenElementsRuleController(IObjectTracker objectSpace, SpiralBetweenElementsRule spiralBetweenElementsRule,LinearGeometry.SpiralType defaultSpiralType) : base(objectSpace, spiralBetweenElementsRule,defaultSpiralType)
        {
            // The finally block fills any holders still null with defaults even if SetEntries
            // throws; SetPassiveEntries runs only when SetEntries succeeds.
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

        public OptionEntryHolder<OptionEntry<SpiralBetweenElementsRule.SolutionSelection>> TransitionSolution
        {
            get { return m_transitionSolution; }
        }

        public EntryHolder<RatioEntry> SpiralRatio
        {
            get { return m_spiralRatio; }
        }

        public EntryHolder<RadiusEntry> CommonRadius
        {
            get { return m_commonRadius; }
        }

        public EntryHolder<DistanceEntry> IntermediateElementLength
        {
            get { return m_intermediateElementLength; }
        }


        public void SetCommonRadiusValue(RadiusEntry val)
        {
            // The radius sent to the rule is the entry held in m_commonRadius, not the argument.
            CurrentRule.SetCommonRadius(m_commonRadius.Entry);
        }

        public void SetIntermediateElementLengthValue(DistanceEntry val)
        {
            CurrentRule.SetIntermediateElementLength(m_intermediateElementLength.Entry);
        }

        /// <summary>
        /// A ratio is assigned only when the rule has none yet. In every case the floating element
        /// becomes Intermediate, both in the controller's entry and in the rule, so the two stay in
        /// step.
        /// </summary>
        public void SetSpiralRatioValue(RatioEntry val)
        {
            if(null == CurrentRule.SpiralRatio)
            {
                CurrentRule.SetSpiralRatio(m_spiralRatio.Entry);
            }

            this.FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Intermediate;
            CurrentRule.FloatingElement.Value = LTLFromCurveToCurveConstructor.FloatingElement.Intermediate;

        }

        protected override void SetEntries()
        {
            // The solution and floating element holders always wrap the rule's own entries, so
            // CurrentRule must be non-null here. The other three holders are replaced only where
            // the rule has a value.
            m_transitionSolution = new OptionEntryHolder<OptionEntry<SpiralBetweenElementsRule.SolutionSelection>>(CurrentRule.SolutionSelect);
            FloatingElement                   = new OptionEntryHolder<OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement>>(CurrentRule.FloatingElement);
            
            if (null != CurrentRule.SpiralRatio)
            {
                m_spiralRatio = new EntryHolder<RatioEntry>(CurrentRule.SpiralRatio);
            }

            if(null != CurrentRule.CommonRadius)
            {
                m_commonRadius = new EntryHolder<RadiusEntry>(CurrentRule.CommonRadius);
            }
            if (null != CurrentRule.IntermediateElementLength)
            {
                m_intermediateElementLength = new EntryHolder<DistanceEntry>(CurrentRule.IntermediateElementLength);
            }

            // Base entries are set after this class's holders.
            base.SetEntries();
        }

        /// <summary>
        /// Fills each holder still null with a fresh default entry and leaves holders already set
        /// untouched.
        /// </summary>
        void InitializeNullEntries()
        {
            // Force evaluation
            if (null != CurrentRule)
            {
                // The value read here is discarded.
                var element = TargetLinearEntity2d;
            }

            if (null == m_transitionSolution)
            {
                m_transitionSolution = new OptionEntryHolder<OptionEntry<SpiralBetweenElementsRule.SolutionSelection>>(new OptionEntry<SpiralBetweenElementsRule.SolutionSelection>(SpiralBetweenElementsRule.SolutionSelection.Two));
            }
            if (null == m_spiralRatio)
            {
                m_spiralRatio = new EntryHolder<RatioEntry>(new RatioEntry(new Ratio(1.0)));
            }
            if (null == m_commonRadius)
            {
                m_commonRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }
            if (null == m_intermediateElementLength)
            {
                m_intermediateElementLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
        }

        /// <summary>
        /// Clears all four holders so that the next SetEntries plus InitializeNullEntries replaces
        /// them. Without this, a holder from an earlier rule would remain wherever the current rule
        /// has no value.
        /// </summary>
        void NullEntries()
        {
            m_transitionSolution        = null;
            m_spiralRatio               = null;
            m_commonRadius              = null;
            m_intermediateElementLength = null;
        }

        public override void UpdateRule()
        {
            // Both definitions are built from the inherited back and ahead entries on every call,
            // whether a rule is created or updated.
            TransitionDefinition backDef  = GetTransitionDefinition(BackTransitionDefinitionMethod.Entry.Value,
                                                                   BackTransitionLength.Entry,
                                                                   BackTransitionLink.Entry,
                                                                   BackTransitionDeflection.Entry,
                                                                   BackTransitionDeltaR.Entry,
                                                                   BackTransitionRL.Entry,
                                                                   GetBackSpiralType());


            TransitionDefinition aheadDef = GetTransitionDefinition(AheadTransitionDefinitionMethod.Entry.Value,
                                                                   AheadTransitionLength.Entry,
                                                                   AheadTransitionLink.Entry,
                                                                   AheadTransitionDeflection.Entry,
                                                                   AheadTransitionDeltaR.Entry,
                                                                   AheadTransitionRL.Entry,
                                                                   GetAheadSpiralType());

            if (null == CurrentRule)
            {
                // A new rule takes every entry at once, including offsets, solution, ratio, radius
                // and length, plus the snap entries only when they are valid.
                CurrentRule = new SpiralBetweenElementsRule(CivilModel,
                                                            BackElement,
                                                            BackOffset.Entry,
                                                            backDef,
                                                            AheadElement,
                                                            AheadOffset.Entry,
                                                            aheadDef,
                                                            TransitionSolution.Entry,
                                                            FloatingElement.Entry,
                                                            SpiralRatio.Entry,
                                                            CommonRadius.Entry,
                                                            IntermediateElementLength.Entry,
                                                            BackSnap.EntryIfValid,
                                                            AheadSnap.EntryIfValid,
                                                            TruncateOption.Entry,
                                                            m_factory,
                                                            m_constrainedPointFactory);
            }
            else
            {
                // An existing rule receives only the transition definitions, the floating element
                // and the snap points. Ratio, radius and length reach it through the Set…Value
                // methods instead.
                var rule = CurrentRule;
                rule.SetBackTransitionDefinition(backDef);
                rule.SetAheadTransitionDefinition(aheadDef);
                rule.FloatingElement.Value = this.FloatingElement.Entry.Value;
                rule.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);
                rule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
            }

        }

        protected override void UpdateEntries()
        {
            try
            {
                // NullEntries must come before SetEntries so that values missing from the rule
                // fall back to defaults rather than keeping stale holders.
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        protected override void SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement floatingElement)
        {
            // Writes directly to the rule's floating element entry; CurrentRule must exist.
            CurrentRule.FloatingElement.Value = floatingElement;
        }

        protected override LTLFromCurveToCurveConstructor.FloatingElement GetRuleFloatingElement()
        {
           return CurrentRule.FloatingElement.Value;
        }

        protected override double CommonRadiusValue
        {
            get
            {
                // Reports the held radius value to the base class: the rule's radius when it has
                // one, otherwise 0.0.
                return CommonRadius.Entry.Value;
            }
        }
    }
}
