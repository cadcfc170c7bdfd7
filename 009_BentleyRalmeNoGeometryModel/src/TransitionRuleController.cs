/*
 * Keeps an editable set of entries for a transition rule's back and ahead spiral transitions, one
 * definition method plus length, parameter, RL, deflection and deltaR values per side, in step
 * with that rule. SetEntries reads from the rule the entries of the method each side uses, and
 * InitializeNullEntries fills every holder still missing with a zero or None default.
 * SetPassiveEntries then marks only the value that matches each side's method as user-driven and
 * lets UpdatePassiveEntries recompute the passive ones from the rule's spiral geometry. The public
 * setters write a new TransitionDefinition into CurrentRule, set which element floats, and rerun
 * the passive pass, so the holders and the rule move together. Derived classes supply the
 * floating-element storage and may override the common radius and the passive update.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using ComplexConstructions = Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This class provides logic to handle relationship between some entries:
    /// <list type="bullet">
    /// <item>entries defining target's geometry</item>
    /// <item>entries defining back transition's geometry</item>
    /// <item>entries defining ahead transition's geometry</item>
    /// </list>
    /// This relationship is ment to allow:
    /// <list type="numbered">
    /// <item>define at a given moment “what the other entries are defined with respect to”. In general whatever this “comparator” is, it is considered invariable; we call this entity “passive entity”.</item>
    /// <item>ensure full consistency among all the triple of possible “sets” of entries (I mean, at a certain moment at least one triple of whole bunch of geometry)</item>
    /// <item>set a certain method to insert the above mentioned entries’ sets as input</item>
    /// </list> 
    /// </summary>
    public abstract class TransitionRuleController<TRule> : BackAndAheadElementsRuleController<TRule> where TRule : TransitionRule
    { 
        #region Entryes

        /// <summary>
        /// Start and end point holders of the target geometry. They are created lazily by the
        /// StartPoint/EndPoint getters or by UpdatePassiveEntries, whichever runs first.
        /// NullEntries does not clear them, so they outlive UpdateEntries.
        /// </summary>
        private PointEntryHolder m_start;
        private PointEntryHolder m_end;

        /// <summary>
        /// The back method holder's Value selects which of the five back value holders SetEntries
        /// fills from the rule and which one SetPassiveEntries leaves active.
        /// </summary>
        private OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod>>        m_backTransitionDefinitionMethod;
        /// <summary>
        /// Back value holders, one per definition method. At most one of them is user-driven at a
        /// time, and the passive rest are rebuilt by UpdatePassiveEntries.
        /// </summary>
        private EntryHolder<DistanceEntry>                                                               m_backTransitionLength;
        private EntryHolder<DoubleEntry>                                                                 m_backTransitionLink;
        private EntryHolder<DoubleEntry>                                                                 m_backTransitionRL;
        private EntryHolder<AngleEntry>                                                                  m_backTransitionDeflection;
        private EntryHolder<DistanceEntry>                                                               m_backTransitionDeltaR;

        /// <summary>
        /// Ahead counterparts of the back holders, selected the same way by the ahead method
        /// holder; the explicit null initializers equal the field defaults.
        /// </summary>
        private OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod>>        m_aheadTransitionDefinitionMethod = null;
        private EntryHolder<DistanceEntry>                                                               m_aheadTransitionLength = null;
        private EntryHolder<DoubleEntry>                                                                 m_aheadTransitionLink = null;
        private EntryHolder<DoubleEntry>                                                                 m_aheadTransitionRL = null;
        private EntryHolder<AngleEntry>                                                                  m_aheadTransitionDeflection = null;
        private EntryHolder<DistanceEntry>                                                               m_aheadTransitionDeltaR = null;

        /// <summary>
        /// Spiral type holders. SetEntries builds them from the rule only when the rule exposes a
        /// definition method for that side; otherwise InitializeNullEntries gives them
        /// DefaultSpiralType. NullEntries leaves them untouched.
        /// </summary>
        private OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<SpiralType>> m_backTransitionSpiralType;

        private OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<SpiralType>> m_aheadTransitionSpiralType;

        /// <summary>
        /// Copies of the rule's back and ahead linear elements, assigned only in the rule-taking
        /// constructor. UpdatePassiveEntries reads their radius when they are circular arcs, and
        /// skips a side whose copy is null, as after the parameterless constructor.
        /// </summary>
        private LinearElement m_backLinearElement;

        private LinearElement m_aheadLinearElement;
        #endregion Entryes

        #region Specializations

        /// <summary>
        /// Sets local floating element handle
        /// </summary>
        protected abstract void SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement floatingElement);

        /// <summary>
        /// Retrieves local floating element handle
        /// </summary>
        /// <returns></returns>
        protected abstract LTLFromCurveToCurveConstructor.FloatingElement GetRuleFloatingElement();
        /// <summary>
        /// Which element of the curve-to-curve construction floats. It starts as None in
        /// InitializeNullEntries and is kept across UpdateEntries; the Error value makes
        /// SetPassiveEntries leave every value passive.
        /// </summary>
        public OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement>> FloatingElement { get; protected set; }
        #endregion Specializations


        #region Constructors
        /// <summary>
        /// Builds a controller without reading any rule entries; every holder gets its zero or None
        /// default.
        /// </summary>
        public TransitionRuleController()
        {
            InitializeNullEntries();
        }
        /// <summary>
        /// Class constructor
        /// </summary>
        /// <param name="objectSpace">Whole CIF scenario</param>
        /// <param name="transitionRule">Reference rule (interpreted depending on target type)</param>
        public TransitionRuleController(Objects.IObjectTracker objectSpace, TRule transitionRule, SpiralType defaultSpiralType) : base(objectSpace, transitionRule, defaultSpiralType)
        {
            // for some logic inside, this "take a copy" is necessary
            m_backLinearElement = transitionRule.BackLinearElement.Clone();
            m_aheadLinearElement = transitionRule.AheadLinearElement.Clone();

            // If SetEntries throws, for example on a cast of a rule entry to the wrong entry type,
            // the finally block still fills every null holder, but the exception propagates and
            // SetPassiveEntries is not reached.
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // Must run after InitializeNullEntries, because it dereferences every value holder and
            // the method holders without null checks.
            SetPassiveEntries();
        }
        #endregion Constructors

        #region Public interface

        /// <summary>
        /// The first read creates the holder through PointEntryHolder.CreateIfUndefined bound to
        /// this controller, the same field UpdatePassiveEntries later fills with the target's end
        /// coordinates.
        /// </summary>
        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_end, this);
                return m_end;
            }
        }

        /// <summary>
        /// Same lazy creation as EndPoint, sharing m_start with UpdatePassiveEntries, which
        /// supplies the target's start coordinates.
        /// </summary>
        public PointEntryHolder StartPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_start, this);
                return m_start;
            }
        }

        /// <summary>
        /// These getters return the current holder instances. UpdateEntries and
        /// UpdatePassiveEntries replace holders with new objects, so a holder kept by a caller can
        /// go stale.
        /// </summary>
        public OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod>> BackTransitionDefinitionMethod { get { return m_backTransitionDefinitionMethod; } }
        public EntryHolder<DistanceEntry> BackTransitionLength { get { return m_backTransitionLength; } }
        public EntryHolder<DoubleEntry> BackTransitionLink { get { return m_backTransitionLink; } }
        public EntryHolder<DoubleEntry> BackTransitionRL { get { return m_backTransitionRL; } }
        public EntryHolder<AngleEntry> BackTransitionDeflection { get { return m_backTransitionDeflection; } }
        public EntryHolder<DistanceEntry> BackTransitionDeltaR { get { return m_backTransitionDeltaR; } }


        public OptionEntryHolder<Bentley.RalmeNo.Objects.OptionEntry<TransitionDefinitionMethod>> AheadTransitionDefinitionMethod { get { return m_aheadTransitionDefinitionMethod; } }
        public EntryHolder<DistanceEntry> AheadTransitionLength { get { return m_aheadTransitionLength; } }
        public EntryHolder<DoubleEntry> AheadTransitionLink { get { return m_aheadTransitionLink; } }
        public EntryHolder<DoubleEntry> AheadTransitionRL { get { return m_aheadTransitionRL; } }
        public EntryHolder<AngleEntry> AheadTransitionDeflection { get { return m_aheadTransitionDeflection; } }
        public EntryHolder<DistanceEntry> AheadTransitionDeltaR { get { return m_aheadTransitionDeltaR; } }



        /// <summary>
        /// Switches the back transition to another definition method, taking its value from the
        /// matching back holder as it currently stands. The floating element and the passive flags
        /// are left as they are.
        /// </summary>
        public void SetBackTransitionDefinitionMethod(int value)
        {
            // For example, the SpiralLength value builds a definition from
            // m_backTransitionLength.Entry, which holds the zero default or the last computed
            // passive length. Any integer outside the five methods, None included, yields an empty
            // TransitionDefinition.
            var transitionDefinition = ((TransitionDefinitionMethod)value) switch
            {
                TransitionDefinitionMethod.SpiralDeflection => new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionDeflection.Entry, GetBackSpiralType()),
                TransitionDefinitionMethod.SpiralDeltaR => new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionDeltaR.Entry, GetBackSpiralType()),
                TransitionDefinitionMethod.SpiralLength => new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionLength.Entry, GetBackSpiralType()),
                TransitionDefinitionMethod.SpiralParameter => new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionLink.Entry, GetBackSpiralType()),
                TransitionDefinitionMethod.SpiralRL => new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionRL.Entry, GetBackSpiralType()),
                _ => new TransitionDefinition(),
            };
            // set new transition definition method
            CurrentRule.SetBackTransitionDefinition(transitionDefinition);
        }

        /// <summary>
        /// Makes the back length the defining value: it writes a SpiralLength definition built from
        /// the back length holder's Entry into the rule, then leaves Element2 floating.
        /// </summary>
        public void SetBackTransitionLengthValue(DistanceEntry val)
        {
            // The floating element always ends as Element2. This pre-step only matters when it was
            // Both, so that the definition is written while Element2 already floats.
            if (FloatingElement.Entry.Value == LTLFromCurveToCurveConstructor.FloatingElement.Both)
            { // here we want to change the solution method, but we cannot, because it is locked, so, before using
              // safe set method: 1) free float
                FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            }
            // safe set method: 2) set method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_backTransitionLength.Entry, GetBackSpiralType());
            // The definition goes into the rule before the floating element is set again, which is
            // the order the three-step comments describe.
            CurrentRule.SetBackTransitionDefinition(transitionDefinition);
            // safe set method: 3) lok floating
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            // The local FloatingElement entry and the derived class's storage are separate, so
            // both must be set to stay in agreement.
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Element2);
            // Reruns the passive pass so the active and passive flags and the recomputed values
            // follow the new state.
            SetPassiveEntries();
        }

        /// <summary>
        /// Same three steps as SetBackTransitionLengthValue, but with a SpiralParameter definition
        /// taken from the back link holder.
        /// </summary>
        public void SetBackTransitionLinkValue(DoubleEntry val)
        {
            if (FloatingElement.Entry.Value == LTLFromCurveToCurveConstructor.FloatingElement.Both)
            { // here we want to change the solution method, but we cannot, because it is locked, so, before using
              // safe set method: 1) free float
                FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            }
            // safe set method: 2) set method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_backTransitionLink.Entry, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(transitionDefinition);
            // safe set method: 3) lok floating
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Element2);
            SetPassiveEntries();
        }

        /// <summary>
        /// Same three steps, with a SpiralRL definition taken from the back RL holder.
        /// </summary>
        public void SetBackTransitionRLValue(DoubleEntry val)
        {
            if (FloatingElement.Entry.Value == LTLFromCurveToCurveConstructor.FloatingElement.Both)
            { // here we want to change the solution method, but we cannot, because it is locked, so, before using
              // safe set method: 1) free float
                FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            }
            // safe set method: 2) set method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_backTransitionRL.Entry, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(transitionDefinition);
            // safe set method: 3) lok floating
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Element2);
            SetPassiveEntries();
        }

        /// <summary>
        /// Same three steps, with a SpiralDeflection definition taken from the back deflection
        /// holder.
        /// </summary>
        public void SetBackTransitionDeflectionValue(AngleEntry val)
        {
            if (FloatingElement.Entry.Value == LTLFromCurveToCurveConstructor.FloatingElement.Both)
            { // here we want to change the solution method, but we cannot, because it is locked, so, before using
              // safe set method: 1) free float
                FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            }
            // safe set method: 2) set method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_backTransitionDeflection.Entry, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(transitionDefinition);
            // safe set method: 3) lok floating
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Element2);
            SetPassiveEntries();
        }

        /// <summary>
        /// Same three steps, with a SpiralDeltaR definition taken from the back deltaR holder.
        /// </summary>
        public void SetBackTransitionDeltaRValue(DistanceEntry val)
        {
            if (FloatingElement.Entry.Value == LTLFromCurveToCurveConstructor.FloatingElement.Both)
            { // here we want to change the solution method, but we cannot, because it is locked, so, before using
              // safe set method: 1) free float
                FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            }
            // safe set method: 2) set method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_backTransitionDeltaR.Entry, GetBackSpiralType());
            CurrentRule.SetBackTransitionDefinition(transitionDefinition);
            // safe set method: 3) lok floating
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Element2;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Element2);
            SetPassiveEntries();
        }


        /// <summary>
        /// Ahead counterpart of SetBackTransitionDefinitionMethod. It reads the ahead holders and
        /// the ahead spiral type, and leaves the floating element and the passive flags alone.
        /// </summary>
        public void SetAheadTransitionDefinitionMethod(int value)
        {
            var transitionDefinition = ((TransitionDefinitionMethod)value) switch
            {
                TransitionDefinitionMethod.SpiralDeflection => new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_aheadTransitionDeflection.Entry, GetAheadSpiralType()),
                TransitionDefinitionMethod.SpiralDeltaR => new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_aheadTransitionDeltaR.Entry, GetAheadSpiralType()),
                TransitionDefinitionMethod.SpiralLength => new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_aheadTransitionLength.Entry, GetAheadSpiralType()),
                TransitionDefinitionMethod.SpiralParameter => new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_aheadTransitionLink.Entry, GetAheadSpiralType()),
                TransitionDefinitionMethod.SpiralRL => new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_aheadTransitionRL.Entry, GetAheadSpiralType()),
                _ => new TransitionDefinition(),
            };
            // set new transition definition method
            CurrentRule.SetAheadTransitionDefinition(transitionDefinition);
        }

        /// <summary>
        /// Writes a SpiralLength ahead definition from the ahead length holder. Unlike the back
        /// setters, it has no pre-step and ends with Both floating, set on the local entry and in
        /// the derived storage.
        /// </summary>
        public void SetAheadTransitionLengthValue(DistanceEntry val)
        {
            // set new transition definition method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, m_aheadTransitionLength.Entry, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(transitionDefinition);
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Both;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Both);
            SetPassiveEntries();
        }

        /// <summary>
        /// Ahead parameter variant: a SpiralParameter definition from the ahead link holder, then
        /// Both floating and a passive rerun.
        /// </summary>
        public void SetAheadTransitionLinkValue(DoubleEntry val)
        {
            // set new transition definition method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, m_aheadTransitionLink.Entry, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(transitionDefinition);
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Both;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Both);
            SetPassiveEntries();
        }

        /// <summary>
        /// Ahead RL variant: a SpiralRL definition from the ahead RL holder, then Both floating and
        /// a passive rerun.
        /// </summary>
        public void SetAheadTransitionRLValue(DoubleEntry val)
        {
            // set new transition definition method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, m_aheadTransitionRL.Entry, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(transitionDefinition);
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Both;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Both);
            SetPassiveEntries();
        }

        /// <summary>
        /// Ahead deflection variant: a SpiralDeflection definition from the ahead deflection
        /// holder, then Both floating and a passive rerun.
        /// </summary>
        public void SetAheadTransitionDeflectionValue(AngleEntry val)
        {
            // set new transition definition method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, m_aheadTransitionDeflection.Entry, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(transitionDefinition);
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Both;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Both);
            SetPassiveEntries();
        }

        /// <summary>
        /// Ahead deltaR variant: a SpiralDeltaR definition from the ahead deltaR holder, then Both
        /// floating and a passive rerun.
        /// </summary>
        public void SetAheadTransitionDeltaRValue(DistanceEntry val)
        {
            // set new transition definition method
            var transitionDefinition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, m_aheadTransitionDeltaR.Entry, GetAheadSpiralType());
            CurrentRule.SetAheadTransitionDefinition(transitionDefinition);
            FloatingElement.Entry.Value = LTLFromCurveToCurveConstructor.FloatingElement.Both;
            SetRuleFloatingElement(LTLFromCurveToCurveConstructor.FloatingElement.Both);
            SetPassiveEntries();
        }


        /// <summary>
        /// Sets the floating element from its integer form on the local entry only;
        /// SetRuleFloatingElement is not called here. The passive rerun matters: setting the Error
        /// value, for instance, turns every transition value passive.
        /// </summary>
        public void SetFloatingElement(int val)
        {
            FloatingElement.Entry.OptionEntryHandle.IntValue = val;
            SetPassiveEntries();
        }
        #endregion  Public interface

        #region Setup protected entries

        /// <summary>
        /// Returns the spiral type of the rule's current back transition geometry when that
        /// geometry is a Spiral. It falls back to DefaultSpiralType when there is no rule, no
        /// geometry, or non-spiral geometry.
        /// </summary>
        protected SpiralType GetBackSpiralType()
        {
            if (CurrentRule != null)
            {
                var backTransition = CurrentRule.GetBackTransitionGeometry();
                if (backTransition != null)
                {
                    if (backTransition is Bentley.RalmeNo.LinearGeometry.Spiral backSpiral)
                    {
                        return backSpiral.SpiralType;
                    }
                }
            }
            // This fallback is reached for a null rule, a null transition, or a transition that is
            // not a Spiral.
            return DefaultSpiralType;
        }

        /// <summary>
        /// Ahead counterpart of GetBackSpiralType, reading the rule's ahead transition geometry.
        /// </summary>
        protected SpiralType GetAheadSpiralType()
        {
            if (CurrentRule != null)
            {
                var aheadTransition = CurrentRule.GetAheadTransitionGeometry();
                if (aheadTransition != null)
                {
                    if (aheadTransition is Bentley.RalmeNo.LinearGeometry.Spiral aheadSpiral)
                    {
                        return aheadSpiral.SpiralType;
                    }
                }
            }
            return DefaultSpiralType;
        }

        /// <summary>
        /// This function is called in constructor and when entries are updated
        /// </summary>
        protected virtual void SetEntries()
        {
            // Both definitions are read up front; each side's value holder is filled below only
            // when its definition is non-null.
            TransitionDefinition backTransitionDefinition = CurrentRule.GetBackTransitionDefinition();
            TransitionDefinition aheadTransitionDefinition = CurrentRule.GetAheadTransitionDefinition();

            // Back entries
            if (CurrentRule.BackTransitionDefinitionMethod != null)
            {
                // The holder wraps the rule's own option entry object rather than a copy.
                m_backTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.BackTransitionDefinitionMethod);
                m_backTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(CurrentRule.BackTransitionSpiralType);
            }
            else
            { // Non-ghostable case
                // With no method exposed by the rule, the side gets a None method, so no value
                // holder is filled or made active for it.
                m_backTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
                // m_backTransitionSpiralType will stay null
            }
            if (backTransitionDefinition != null)
            { // required

                // Only the holder matching the method receives the rule's entry. For example, with
                // SpiralDeltaR only m_backTransitionDeltaR is set and the other four remain as
                // they were, which is null after NullEntries, until InitializeNullEntries gives
                // them zeros. The cast assumes the definition's entry has the type that method
                // implies.
                switch (m_backTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        // ShallowCopy gives the holder its own entry object instead of the
                        // instance held by the rule's definition.
                        m_backTransitionLength = new EntryHolder<DistanceEntry>((DistanceEntry)backTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        m_backTransitionLink = new EntryHolder<DoubleEntry>((DoubleEntry)backTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        m_backTransitionRL = new EntryHolder<DoubleEntry>((DoubleEntry)backTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        m_backTransitionDeflection = new EntryHolder<AngleEntry>((AngleEntry)backTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        m_backTransitionDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)backTransitionDefinition.Entry.ShallowCopy());
                        break;
                }
            }


            // Ahead entries
            if (CurrentRule.AheadTransitionDefinitionMethod != null)
            {
                m_aheadTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(CurrentRule.AheadTransitionDefinitionMethod);
                m_aheadTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(CurrentRule.AheadTransitionSpiralType);
            }
            else
            { // Non-ghostable case
                m_aheadTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
                // m_aheadTransitionSpiralType will stay null
            }
            if (aheadTransitionDefinition != null)
            { // required

                // Same selection as for the back side: the ahead method value decides which single
                // ahead holder takes a shallow copy of the ahead definition's entry.
                switch (m_aheadTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        m_aheadTransitionLength = new EntryHolder<DistanceEntry>((DistanceEntry)aheadTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        m_aheadTransitionLink = new EntryHolder<DoubleEntry>((DoubleEntry)aheadTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        m_aheadTransitionRL = new EntryHolder<DoubleEntry>((DoubleEntry)aheadTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        m_aheadTransitionDeflection = new EntryHolder<AngleEntry>((AngleEntry)aheadTransitionDefinition.Entry.ShallowCopy());
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        m_aheadTransitionDeltaR = new EntryHolder<DistanceEntry>((DistanceEntry)aheadTransitionDefinition.Entry.ShallowCopy());
                        break;
                }
            }
        }


        /// <summary>
        /// Fills every holder that is still null with a default: a None method, DefaultSpiralType,
        /// zero values, and a None floating element. Holders that are already set are kept, so it
        /// is safe to call after a partial SetEntries.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (CurrentRule != null)
            {
                // The TargetLinearEntity2d getter is read only for its side effects; its result is
                // discarded.
                _ = TargetLinearEntity2d;
            }

            if (m_backTransitionDefinitionMethod == null)
            {
                m_backTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }
            if (m_backTransitionSpiralType == null)
            {
                m_backTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(new OptionEntry<SpiralType>(DefaultSpiralType));
            }
            if (m_backTransitionLength == null)
            {
                m_backTransitionLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_backTransitionLink == null)
            {
                m_backTransitionLink = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }
            if (m_backTransitionRL == null)
            {
                m_backTransitionRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }
            if (m_backTransitionDeflection == null)
            {
                m_backTransitionDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }
            if (m_backTransitionDeltaR == null)
            {
                m_backTransitionDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (m_aheadTransitionDefinitionMethod == null)
            {
                m_aheadTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
            }
            if (m_aheadTransitionSpiralType == null)
            {
                m_aheadTransitionSpiralType = new OptionEntryHolder<OptionEntry<SpiralType>>(new OptionEntry<SpiralType>(DefaultSpiralType));
            }
            if (m_aheadTransitionLength == null)
            {
                m_aheadTransitionLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            if (m_aheadTransitionLink == null)
            {
                m_aheadTransitionLink = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }
            if (m_aheadTransitionRL == null)
            {
                m_aheadTransitionRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
            }
            if (m_aheadTransitionDeflection == null)
            {
                m_aheadTransitionDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
            }
            if (m_aheadTransitionDeltaR == null)
            {
                m_aheadTransitionDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            // FloatingElement is created only once; NullEntries never clears it, so its value
            // persists through UpdateEntries.
            if (FloatingElement == null)
            {
                FloatingElement = new OptionEntryHolder<OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement>>(new OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement>(LTLFromCurveToCurveConstructor.FloatingElement.None));
            }
        }

        /// <summary>
        /// Clears the method and value holders of both sides so that SetEntries starts from
        /// nothing. The spiral type holders, FloatingElement and the point holders are not cleared.
        /// </summary>
        private void NullEntries()
        {
            m_backTransitionDefinitionMethod = null;
            m_backTransitionLength = null;
            m_backTransitionLink = null;
            m_backTransitionRL = null;
            m_backTransitionDeflection = null;
            m_backTransitionDeltaR = null;

            m_aheadTransitionDefinitionMethod = null;
            m_aheadTransitionLength = null;
            m_aheadTransitionLink = null;
            m_aheadTransitionRL = null;
            m_aheadTransitionDeflection = null;
            m_aheadTransitionDeltaR = null;
        }
        /// <summary>
        /// This function is called when CurrentRule is set
        /// </summary>
        protected void SetPassiveEntries()
        {
            // When we move the solution part of the problem, certain relations between "sets" of entries are no more valid. Those 
            // Entries cease to be active (=not informed by the user; they become passive).
            // This function determines and sets up the status of "Passive flag" in the entries, according to 
            // different situations

            // Back transition
            m_backTransitionLength.IsPassive = true;
            m_backTransitionLink.IsPassive = true;
            m_backTransitionRL.IsPassive = true;
            m_backTransitionDeflection.IsPassive = true;
            m_backTransitionDeltaR.IsPassive = true;

            // Ahead transition
            m_aheadTransitionLength.IsPassive = true;
            m_aheadTransitionLink.IsPassive = true;
            m_aheadTransitionRL.IsPassive = true;
            m_aheadTransitionDeflection.IsPassive = true;
            m_aheadTransitionDeltaR.IsPassive = true;

            // The floating element stays editable whatever the state of the transition entries.
            FloatingElement.IsPassive = false;
            // Back transition ... exam case-by-case
            if (FloatingElement.Entry.Value != LTLFromCurveToCurveConstructor.FloatingElement.Error)
            {
                // For example, with Element2 floating, back method SpiralLength and ahead method
                // None, only the back length is active and all five ahead values stay passive.
                // With the Error state, none of the ten values is active.
                switch (m_backTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        m_backTransitionLength.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        m_backTransitionLink.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        m_backTransitionRL.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        m_backTransitionDeflection.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        m_backTransitionDeltaR.IsPassive = false;
                        break;
                }

                // Ahead transition ... exam case-by-case
                switch (m_aheadTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        m_aheadTransitionLength.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        m_aheadTransitionLink.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        m_aheadTransitionRL.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        m_aheadTransitionDeflection.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        m_aheadTransitionDeltaR.IsPassive = false;
                        break;
                }
            }

            // This must follow the flag pass, because UpdatePassiveEntries rebuilds only the
            // holders currently marked passive.
            UpdatePassiveEntries();
        }

        #endregion Setup protected entries


        #region Utility routines

        /// <summary>
        /// Provides LinElem of target object (typically non-leaf where leaves are the "straight-spiral:arc:..." components)
        /// </summary>
        private LinearElement TargetTransition
        {
            get
            {
                // Yields null when there is no rule, no target entity, or a target whose State is
                // not Valid; otherwise it yields the target's base geometry.
                return CurrentRule == null || CurrentRule.TargetLinearEntity is null || CurrentRule.TargetLinearEntity.State != State.Valid ?
                        null :
                       CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }

        /// <summary>
        /// Provides transition definition corresponding to specific case we are dealing with
        /// </summary>
        protected TransitionDefinition GetTransitionDefinition(TransitionDefinitionMethod method, DistanceEntry lengthEntry, DoubleEntry aEntry,
                                                               AngleEntry deflectionEntry, DistanceEntry deltaREntry, DoubleEntry RLEntry,
                                                               SpiralType spType)
        {
            // Picks the entry that goes with the method. For example, SpiralDeltaR selects
            // deltaREntry. None, or any other value, or a null chosen entry gives an empty
            // TransitionDefinition.
            Entry returnEntry = method switch
            {
                TransitionDefinitionMethod.SpiralParameter => aEntry,
                TransitionDefinitionMethod.SpiralLength => lengthEntry,
                TransitionDefinitionMethod.SpiralDeflection => deflectionEntry,
                TransitionDefinitionMethod.SpiralDeltaR => deltaREntry,
                TransitionDefinitionMethod.SpiralRL => RLEntry,
                _ => null,
            };
            if (returnEntry is null)
                return new TransitionDefinition();
            return new TransitionDefinition(method, returnEntry, spType);
        }

        /// <summary>
        /// Rebuilds all holders from the current rule: it clears them, reloads them, fills the gaps
        /// with defaults, then recomputes the passive flags and values.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                // Clearing first means a holder not matching the rule's current method gets a zero
                // default instead of keeping an older value. For example, after a switch from
                // SpiralLength to SpiralRL, the length holder drops back to 0.0 before
                // UpdatePassiveEntries recomputes it.
                NullEntries();
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }

            // latest actions 
            SetPassiveEntries();
        }

        /// <summary>
        /// Update (if necessary) the whole set of "passive" entries
        /// </summary>
        protected virtual void UpdatePassiveEntries()  // careful: virtual to be derived: exploit valued "CommonRadius", defined only in the specialization...
        {
            // we could use transition sets "length entries" instead of constructed (students) elements
            double commonRadius = 0.0;                      //    "the best result we can get": length, radius: provides exact or "best fit quality" quantities to be used downstream
            // A transition geometry that is missing, or that is not a Spiral, gives null here.
            Spiral backSpiral = CurrentRule.GetBackTransitionGeometry() as Spiral;
            Spiral aheadSpiral = CurrentRule.GetAheadTransitionGeometry() as Spiral;
            TransitionDefinition backTransitionDefinition = CurrentRule.GetBackTransitionDefinition();
            TransitionDefinition aheadTransitionDefinition = CurrentRule.GetAheadTransitionDefinition();

            // Each side's link comes from its definition, or is the default TransitionLink when
            // there is no definition; a spiral geometry then overrides it below.
            ComplexConstructions.TransitionLink backTransitionLink = backTransitionDefinition != null ? backTransitionDefinition.SimpleTransitionLink : default(ComplexConstructions.TransitionLink);
            ComplexConstructions.TransitionLink aheadTransitionLink = aheadTransitionDefinition != null ? aheadTransitionDefinition.SimpleTransitionLink : default(ComplexConstructions.TransitionLink);

            // An existing spiral replaces the link with a Clothoid link carrying the spiral's
            // actual length and 0.0 as the third argument.
            if (backSpiral != null)
                backTransitionLink = new ComplexConstructions.TransitionLink(ComplexConstructions.TransitionLinkType.Clothoid, backSpiral.Length, 0.0);
            if (aheadSpiral != null)
                aheadTransitionLink = new ComplexConstructions.TransitionLink(ComplexConstructions.TransitionLinkType.Clothoid, aheadSpiral.Length, 0.0);

            // The value of CommonRadiusValue is passed as the start curvature of every
            // computation; it is 0.0 unless a derived class overrides it.
            double startCurvature = CommonRadiusValue;

            #region Set back transitions links values
            // A side is recomputed only when the rule has a definition for it and the cloned
            // linear element exists.
            if (backTransitionDefinition != null && m_backLinearElement != null)
            {
                // commonRadius stays 0.0 when the back element is not a CircularArc.
                if (m_backLinearElement is CircularArc backArc)
                    commonRadius = backArc.Radius;

                // Back("start") transition
                if (m_backTransitionLength != null && m_backTransitionLength.IsPassive)
                    m_backTransitionLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionLink.GetSpiralLength(startCurvature, commonRadius)));

                // Only passive holders are replaced, each with a new holder computed from the
                // link, the start curvature and commonRadius. The active holder keeps the value
                // the user entered.
                if (m_backTransitionLink != null && m_backTransitionLink.IsPassive)
                    m_backTransitionLink = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionLink.GetSpiralParameter(startCurvature, commonRadius)));

                if (m_backTransitionRL != null && m_backTransitionRL.IsPassive)
                    m_backTransitionRL = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransitionLink.GetSpiralRL(startCurvature, commonRadius)));

                if (m_backTransitionDeflection != null && m_backTransitionDeflection.IsPassive)
                    m_backTransitionDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransitionLink.GetSpiralDeflection(startCurvature, commonRadius)));

                if (m_backTransitionDeltaR != null && m_backTransitionDeltaR.IsPassive)
                    m_backTransitionDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransitionLink.GetSpiralDeltaR(startCurvature, commonRadius)));
            }
            #endregion

            #region Set ahead transition links values
            if (aheadTransitionDefinition != null && m_aheadLinearElement != null)
            {
                // When the ahead element is not an arc, commonRadius keeps whatever the back side
                // left in it. For example, a back arc of radius 500 followed by a non-arc ahead
                // element means the ahead values are computed with 500.
                if (m_aheadLinearElement is CircularArc aheadArc)
                    commonRadius = aheadArc.Radius;

                // Ahead("end") transition
                if (m_aheadTransitionLength != null && m_aheadTransitionLength.IsPassive)
                    m_aheadTransitionLength = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTransitionLink.GetSpiralLength(startCurvature, commonRadius)));

                if (m_aheadTransitionLink != null && m_aheadTransitionLink.IsPassive)
                    m_aheadTransitionLink = new EntryHolder<DoubleEntry>(new DoubleEntry(aheadTransitionLink.GetSpiralParameter(startCurvature, commonRadius)));

                if (m_aheadTransitionRL != null && m_aheadTransitionRL.IsPassive)
                    m_aheadTransitionRL = new EntryHolder<DoubleEntry>(new DoubleEntry(aheadTransitionLink.GetSpiralRL(startCurvature, commonRadius)));

                if (m_aheadTransitionDeflection != null && m_aheadTransitionDeflection.IsPassive)
                    m_aheadTransitionDeflection = new EntryHolder<AngleEntry>(new AngleEntry(aheadTransitionLink.GetSpiralDeflection(startCurvature, commonRadius)));

                if (m_aheadTransitionDeltaR != null && m_aheadTransitionDeltaR.IsPassive)
                    m_aheadTransitionDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(aheadTransitionLink.GetSpiralDeltaR(startCurvature, commonRadius)));
            }
            #endregion

            // The point holders need both a valid target geometry and the rule's TargetTwoDSpace.
            LinearElement target = TargetTransition;
            TwoDSpace targetSpace = CurrentRule == null ? null : CurrentRule.TargetTwoDSpace;
            if (target != null && targetSpace != null)
            {
                // These calls use the same fields as the StartPoint and EndPoint getters, here
                // supplying the target's coordinates.
                PointEntryHolder.CreateIfUndefined(ref m_start, target.StartPoint.Coordinates, this);
                PointEntryHolder.CreateIfUndefined(ref m_end, target.EndPoint.Coordinates, this);
            }
        }

        /// <summary>
        /// Returns a complex rule to insert when trimming both sides, but only when the target has
        /// no complex rule references.
        /// </summary>
        protected override ComplexLinElemToLinearEntity2dRule GetCompexRuleToInsertOnTrimmingBoth()
        {
            IComplexRule rule = null;
            if (!CurrentRule.TargetLinearEntity.HasComplexRuleReferences)
            {
                // check to be eventually insert a complex rule on trimming ahead
                IComplexRule ruleToAmendOnTrimmingBack = GetCompexRuleToAmendOnTrimmingBack();
                IComplexRule ruleToAmendOnTrimmingAhead = GetCompexRuleToAmendOnTrimmingAhead();
                // The rules to amend on the back and on the ahead side must be the same non-null
                // object; two different rules, or a null one, give null.
                rule = (ruleToAmendOnTrimmingBack == ruleToAmendOnTrimmingAhead) && (ruleToAmendOnTrimmingBack != null) ? ruleToAmendOnTrimmingBack : null;
            }
            // A rule that is not a ComplexLinElemToLinearEntity2dRule also comes back as null
            // through the as cast.
            return rule as ComplexLinElemToLinearEntity2dRule;
        }
        

        /// <summary>
        /// Start curvature used by UpdatePassiveEntries; derived classes override it to supply
        /// their own value in place of 0.0.
        /// </summary>
        protected virtual double CommonRadiusValue
        {
            get
            {
                return 0.0;
            }
        }


       
        #endregion Utility white routines
    }
}
