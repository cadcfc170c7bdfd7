/*
 * Drives editing of a line-between-elements rule: entries for the transition solution, line length
 * and line direction are built from the current rule and rebuilt on update, and the rule is
 * created or updated from the back and ahead entries held by the base controller. Entry setup runs
 * inside try/finally, so the fields receive defaults even when reading from the rule throws.
 * Passive entries are set only after the active ones succeed. Length and direction are read back
 * from the rule's tangent line, never pushed into it.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LineBetweenElementsRuleController : TransitionRuleController<LineBetweenElementsRule>
    {
        /// <summary>
        /// Display values. They are reset to 0.0 on every InitializeNullEntries call and replaced
        /// from the rule's tangent line in UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<DirectionEntry> m_lineDirection;

        /// <summary>
        /// Holds which arc-arc solution the rule uses, falling back to LeftLeft when it could not
        /// be read from the rule.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>> m_transitionSolution;

        private EntryHolder<DistanceEntry> m_lineLength;

        public LineBetweenElementsRuleController()
            : base()
        {
            // With no rule, only defaults are set: a LeftLeft solution and zero length and
            // direction.
            this.InitializeNullEntries();
        }

        public LineBetweenElementsRuleController(IObjectTracker objectSpace,
                                       LineBetweenElementsRule lineBetweenElementsRule,
                                       SpiralType defaultSpiralType)
            : base(objectSpace, lineBetweenElementsRule, defaultSpiralType)
        {
            try
            {
                SetEntries();
            }
            finally
            {
                // Runs even if SetEntries throws, so no entry property returns null; the exception
                // still propagates, and SetPassiveEntries is then skipped.
                this.InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        public EntryHolder<DirectionEntry> LineDirection
        {
            get {return m_lineDirection;}
        }

        public EntryHolder<DistanceEntry> LineLength
        {
            get {return m_lineLength;}
        }

        public OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>> TransitionSolution
        {
            get {return m_transitionSolution;}
        }

        protected override void SetEntries()
        {
            // Dereferences CurrentRule, so this override needs an existing rule; the solution
            // holder is set before the base entries.
            m_transitionSolution = new OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>>(CurrentRule.SolutionSelection);
            base.SetEntries();
        }

        private void InitializeNullEntries()
        {
            if (CurrentRule != null)
            {
                _ = TargetLinearEntity2d;
            }

            // Only fills the solution when SetEntries did not, whereas length and direction below
            // are overwritten unconditionally.
            if (m_transitionSolution == null)
                m_transitionSolution = new OptionEntryHolder<OptionEntry<ArcArcTransitionSolution>>(new OptionEntry<ArcArcTransitionSolution>(ArcArcTransitionSolution.LeftLeft));

            m_lineDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(0.0));
            m_lineLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
        }

        private void NullEntries()
        {
            // Clearing the solution lets InitializeNullEntries tell whether SetEntries replaced
            // it. If SetEntries fails, the holder falls back to LeftLeft instead of keeping the
            // previous value.
            m_transitionSolution = null;
        }

        public override void UpdateRule()
        {
            // Both transition definitions are built from the back and ahead entries first, because
            // both branches below use them.
            TransitionDefinition backTransitionDefinition = GetTransitionDefinition(this.BackTransitionDefinitionMethod.Entry.Value,
                                                               this.BackTransitionLength.Entry,
                                                               this.BackTransitionLink.Entry,
                                                               this.BackTransitionDeflection.Entry,
                                                               this.BackTransitionDeltaR.Entry,
                                                               this.BackTransitionRL.Entry,
                                                               this.DefaultSpiralType);

            TransitionDefinition aheadTransitionDefinition = GetTransitionDefinition(this.AheadTransitionDefinitionMethod.Entry.Value,
                                                                this.AheadTransitionLength.Entry,
                                                                this.AheadTransitionLink.Entry,
                                                                this.AheadTransitionDeflection.Entry,
                                                                this.AheadTransitionDeltaR.Entry,
                                                                this.AheadTransitionRL.Entry,
                                                                this.DefaultSpiralType);

            // A new rule takes every entry, including elements, offsets and the transition
            // solution. An existing rule only receives the transition definitions and snap points.
            if (CurrentRule == null)
            {
                CurrentRule = new LineBetweenElementsRule(CivilModel,
                                                      this.BackElement,
                                                      this.BackOffset.Entry,
                                                      backTransitionDefinition,
                                                      this.AheadElement,
                                                      this.AheadOffset.Entry,
                                                      aheadTransitionDefinition,
                                                      this.TransitionSolution.Entry,
                                                      this.BackSnap.EntryIfValid,
                                                      this.AheadSnap.EntryIfValid,
                                                      this.m_factory, 
                                                      this.m_constrainedPointFactory);
            }
            else
            {
                LineBetweenElementsRule currentRule = this.CurrentRule;

                currentRule.SetBackTransitionDefinition(backTransitionDefinition);
                currentRule.SetAheadTransitionDefinition(aheadTransitionDefinition);
                CurrentRule.SetAheadComponentSnapPoint(AheadSnap.EntryIfValid);
                CurrentRule.SetBackComponentSnapPoint(BackSnap.EntryIfValid);
            }
        }

        protected override void UpdateEntries()
        {
            try
            {
                // Same sequence as the constructor, but the solution is cleared first, so the null
                // check in InitializeNullEntries applies to this update.
                this.NullEntries();
                SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        protected override void UpdatePassiveEntries()
        {
            base.UpdatePassiveEntries();

            Bentley.RalmeNo.LinearGeometry.Line line = CurrentRule.GetTangentGeometry();
            // When the rule has no tangent line, the previous length and direction holders are
            // kept, for example the zero defaults.
            if (line != null)
            {
                m_lineLength = new EntryHolder<DistanceEntry>(new DistanceEntry(line.Length));
                m_lineDirection = new EntryHolder<DirectionEntry>(new DirectionEntry(line.Direction));
            }

        }

        /// <summary>
        /// Does nothing: this controller only reads the floating element from the rule and never
        /// writes it back.
        /// </summary>
        protected override void SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement floatingElement)
        {
        }

        protected override LTLFromCurveToCurveConstructor.FloatingElement GetRuleFloatingElement()
        {
            // Reads the floating element from the rule, so a rule must exist before this is
            // called.
            return CurrentRule.FloatingElement.Value;
        }
    }
}
