using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Linq;


namespace Bentley.RalmeNo.GeometryModel
{
        /// <summary>
        /// Abstract base class for rule controllers that manage transition rules with back element.
        /// This class must be derived to create controller for a specific rule.
        /// </summary>
        /// <typeparam name="TRule">Type of rule.</typeparam>
        public abstract class BackTransitionRuleControler<TRule> : GeometricRuleController<TRule>, IBackTransitionRuleControler where TRule : BackElementRule
        {
            /// <summary>
            /// Truncate options entry.
            /// </summary>
            protected OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> m_truncateOption;

            /// <summary>
            /// Entry holder with offset entry for back side offset.
            /// </summary>
            protected EntryHolder<OffsetEntry> m_backOffset;
            /// <summary>
            /// Current Back element
            /// </summary>
            protected LinearEntity2d m_backElement;
            /// <summary>
            /// Entry holder with snap for back element.
            /// </summary>
            protected ValidablePointEntryHolder m_backSnap = null;
            /// <summary>
            /// Current geometric space.
            /// </summary>
            private GeometricSpace m_geometricSpace;
            /// <summary>
            /// Linear element factory.
            /// </summary>
            private ILinearEntity2dFactory m_factory;

            /// <summary>
            /// Sets class attributes to the passive states after an entry definition method changes.
            /// </summary>
            protected abstract void SetPassiveEntries();
            /// <summary>
            /// Spiral type to use if the transition rule has no target curvature.
            /// </summary>
            protected SpiralType DefaultSpiralType { get; set; }
            /// <summary>
            /// Constructor. Is supposed to be used to create a new transition definition.
            /// </summary>
            internal BackTransitionRuleControler()
            {
                // Entry holders start null. A derived class must call InitializeBaseEntries before
                // InitializeEntryState or the spiral setters dereference them.
                NullEntries();
            }
            /// <summary>
            /// Initializes a new instance of the <see cref="BackTransitionRuleControler{TRule}"/> class.
            /// </summary>
            /// <param name="objectSpace">The object space.</param>
            /// <param name="existingRule">The existing rule.</param>
            /// <param name="defaultSpiralType">Default spiral type.</param>
            internal BackTransitionRuleControler(IObjectTracker objectSpace, TRule existingRule, SpiralType defaultSpiralType)
                : base (objectSpace, existingRule)
            {
                DefaultSpiralType = defaultSpiralType;
                // Derived constructors are expected to rebuild the holders after this base
                // constructor nulls them.
                NullEntries();
            }
        
            /// <summary>
            /// Gets <see cref="LinearEntity2d"/> that is being processed.
            /// </summary>			
		    LinearEntity2d IBackTransitionRuleControler.TargetLinearEntity
            {
                get { return TargetLinearEntity; }
            }
            /// <summary>
            /// Gets <see cref="LinearEntity2d"/> that is being processed
            /// </summary>
            private LinearEntity2d TargetLinearEntity
            {
                // This throws if the rule is not a BaseLinearEntity2dRule. Unlike the other
                // controller, there is no null-rule check.
                get { return CurrentRule.TargetLinearEntity; }
            }

            /// <summary>
            /// Back offset entry holder.
            /// </summary>
            /// <value>The back offset.</value>
            public EntryHolder<OffsetEntry> BackOffset
            {
                get { return m_backOffset; }
            }

            /// <summary>
            /// Back element that's being modified.
            /// </summary>
            public LinearEntity2d BackElement
            {
                get { return m_backElement; }
            }
            /// <summary>
            /// Sets the back element.
            /// </summary>
            /// <param name="element">The element.</param>
            public void SetBackElement (LinearEntity2d element)
            {
                m_backElement = element;
            }
            /// <summary>
            /// Snap point entry holder for back element.
            /// </summary>
            public ValidablePointEntryHolder BackSnap
            {
                get
                {
                    ValidablePointEntryHolder.CreateIfUndefined(ref m_backSnap, this);
                    return m_backSnap;
                }
            }
            /// <summary>
            /// Truncate option holder.
            /// </summary>
            public OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> TruncateOption { get { return m_truncateOption; } }
            /// <summary>
            /// Length of a spiral transition defined by its length.
            /// </summary>
            public EntryHolder<DistanceEntry> BackTransitionSpiralLength { get; protected set; }
            /// <summary>
            /// Length of a spiral transition defined by its parameter.
            /// </summary>
            public EntryHolder<DoubleEntry> BackTransitionSpiralParameter { get; protected set; }
            /// <summary>
            /// Length of a spiral transition defined by its deflection.
            /// </summary>
            public EntryHolder<AngleEntry> BackTransitionSpiralDeflection { get; protected set; }
            /// <summary>
            /// Length of a spiral transition defined by its deltaR.
            /// </summary>
            public EntryHolder<DistanceEntry> BackTransitionSpiralDeltaR { get; protected set; }
            /// <summary>
            /// Length of a spiral transition defined by its RL.
            /// </summary>
            public EntryHolder<DoubleEntry> BackTransitionSpiralRL { get; protected set; }
            /// <summary>
            /// Method of definition for third order spiral transition from geometry before
            /// target element
            /// </summary>
            public OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>> BackTransitionDefinitionMethod { get; protected set; }

            /// <summary>
            /// Sets the truncate option.
            /// </summary>
            /// <param name="objectSpace">The object space.</param>
            /// <param name="val">The value.</param>
            /// <returns>The value set</returns>
            public ElementExtendOrTrimElementOption SetTruncateOption(IObjectTracker objectSpace, ElementExtendOrTrimElementOption val)
            {
                // Truncation is blocked when the back element cannot be trimmed or carries a
                // non-zero offset.
                bool cannotTruncate = !Helpers.IsElementTrimmable(objectSpace, BackElement) || BackOffset.Entry.Value != 0.0;
                ElementExtendOrTrimElementOption trimmedResult = ElementExtendOrTrimElementOption.None;
                ElementExtendOrTrimElementOption previousValue = m_truncateOption.Entry.Value;
                // Values other than None and Back are not handled and leave the current option
                // unchanged.
                switch (val)
                {
                    case ElementExtendOrTrimElementOption.None:
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                        break;
                    case ElementExtendOrTrimElementOption.Back:
                        if (cannotTruncate)
                            m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                        else
                            m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.Back;
                        break;
                }
                trimmedResult = m_truncateOption.Entry.Value;
                // An unchanged result means the rule is not touched.
                if (trimmedResult != previousValue)
                {
                    if (trimmedResult != ElementExtendOrTrimElementOption.None)
                    {
                        bool srcElementCannotBeReModified = false;
                        // Truncation is first applied in a dynamic transaction that is always
                        // ended, never merged. It only checks whether the back element accepts the
                        // change.
                        objectSpace.StartDynamicTransaction();
                        try
                        {
                            m_truncateOption.Entry.Value = trimmedResult;
                            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
                            objectSpace.PersistChanges(CurrentRule);
                            if (objectSpace.CurrentTransactionState.Status == TransactionStatus.Error)
                            {
                                srcElementCannotBeReModified = true;
                            }
                        }
                        finally
                        {
                            objectSpace.EndDynamicTransaction();
                        }
                        // When the trial is invalid, the holder reverts and the rule is not
                        // updated. A trial that throws propagates after the transaction ends.
                        if (srcElementCannotBeReModified)
                        {
                            trimmedResult = previousValue;
                            m_truncateOption.Entry.Value = trimmedResult;
                        }
                        else
                        {
                            m_truncateOption.Entry.Value = trimmedResult;
                            // After a valid trial, the option is applied for real through the
                            // object-space overload, outside the discarded transaction.
                            CurrentRule.SetTruncateOption(objectSpace, m_truncateOption.Entry.Value);
                        }
                    }
                    else
                        CurrentRule.SetTruncateOption(objectSpace, m_truncateOption.Entry.Value);
                }
                return trimmedResult;
            }
            /// <summary>
            /// Sets the default spiral type.
            /// </summary>
            /// <param name="defaultSpiralType">Type of the default spiral.</param>
            public void SetDefaultSpiralType(SpiralType defaultSpiralType)
            {
                DefaultSpiralType = defaultSpiralType;
            }

            /// <summary>
            /// Gets the spiral type of the back spiral.
            /// </summary>
            /// <returns>The computed or default spiral type.</returns>
            protected SpiralType GetBackSpiralType()
            {
                if (CurrentRule != null)
                {
                    var trans = GetBackTransitionGeometry();
                    if (trans != null)
                    {
                        Spiral spiral = trans as Spiral;
                        // This falls back to the default type when there is no transition geometry
                        // or it is not a Spiral.
                        if (spiral != null)
                            return spiral.SpiralType;
                    }
                }
                return DefaultSpiralType;
            }
            /// <summary>
            /// Gets currenty back transition geometry.
            /// </summary>
            /// <returns>Current back transition geometry.</returns>
            protected virtual LinearElement GetBackTransitionGeometry()
            {
                if (CurrentRule != null)
                    return CurrentRule.GetBackTransitionGeometry();
                return null;
            }

            /// <summary>
            /// Gets the geometric space (plan space) for the rule controller.
            /// </summary>
            public override GeometricSpace GeometricSpace
            {
                get { return m_geometricSpace; }
            }


            /// <summary>
            /// Sets the geometric space.
            /// </summary>
            /// <param name="geometricSpace">The geometric space.</param>
            protected void SetGeometricSpace(GeometricSpace geometricSpace)
            {
                m_geometricSpace = geometricSpace;
            }
            /// <summary>
            /// Gets the linear element factory.
            /// </summary>
            /// <value>The linear element factory.</value>
            protected ILinearEntity2dFactory LinearEntity2dFactory
            {
                get { return m_factory; }
            }
            /// <summary>
            /// Sets the linear element factory.
            /// </summary>
            /// <param name="factory">The factory.</param>
            protected void SetLinearEntity2dFactory(ILinearEntity2dFactory factory)
            {
                m_factory = factory;
            }
            /// <summary>
            /// Sets the back transition spiral defined by length value.
            /// </summary>
            /// <param name="val">value.</param>
            public void SetBackTransitionSpiralLengthValue(DistanceEntry val)
            {
                // The val argument is ignored. The definition uses the holder's current entry, so
                // callers must update BackTransitionSpiralLength.Entry first. The sibling setters
                // follow the same rule.
                var backTransition = new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, BackTransitionSpiralLength.Entry, GetBackSpiralType());
                CurrentRule.SetBackTransitionDefinition(backTransition);
                SetPassiveEntries();
            }
            /// <summary>
            /// Sets the back transition spiral defined by parameter value.
            /// </summary>
            /// <param name="val">value.</param>
            public void SetBackTransitionSpiralParameterValue(DoubleEntry val)
            {
                var backTransition = new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, BackTransitionSpiralParameter.Entry, GetBackSpiralType());
                CurrentRule.SetBackTransitionDefinition(backTransition);
                SetPassiveEntries();
            }
            /// <summary>
            /// Sets the back transition spiral defined by RL value.
            /// </summary>
            /// <param name="val">value.</param>
            public void SetBackTransitionSpiralRLValue(DoubleEntry val)
            {
                var backTransition = new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, BackTransitionSpiralRL.Entry, GetBackSpiralType());
                CurrentRule.SetBackTransitionDefinition(backTransition);
                SetPassiveEntries();

            }
            /// <summary>
            /// Sets the back transition spiral defined by deflection value.
            /// </summary>
            /// <param name="val">value.</param>
            public void SetBackTransitionSpiralDeflectionValue(AngleEntry val)
            {
                var backTransition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, BackTransitionSpiralDeflection.Entry, GetBackSpiralType());
                CurrentRule.SetBackTransitionDefinition(backTransition);
                SetPassiveEntries();
            }
            /// <summary>
            /// Sets the back transition spiral defined by deltaR value.
            /// </summary>
            /// <param name="val">value.</param>
            public void SetBackTransitionSpiralDeltaRValue(DistanceEntry val)
            {

                var backTransition = new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, BackTransitionSpiralDeltaR.Entry, GetBackSpiralType());
                CurrentRule.SetBackTransitionDefinition(backTransition);
                SetPassiveEntries();
            }
            /// <summary>
            /// Resets all entry holders to null;
            /// </summary>
            private void NullEntries()
            {
                this.BackTransitionDefinitionMethod = null;
                this.BackTransitionSpiralLength = null;
                this.BackTransitionSpiralParameter = null;
                this.BackTransitionSpiralRL = null;
                this.BackTransitionSpiralDeflection = null;
                this.BackTransitionSpiralDeltaR = null;
            }

            /// <summary>
            /// Initializes the spiral entries to their default passive states.
            /// </summary>
            protected void InitializeEntryState()
            {
                // Every spiral entry is made passive first, so exactly one stays active: the one
                // matching the definition method. With None, all stay passive.
                this.BackTransitionSpiralLength.IsPassive = true;
                this.BackTransitionSpiralParameter.IsPassive = true;
                this.BackTransitionSpiralRL.IsPassive = true;
                this.BackTransitionSpiralDeflection.IsPassive = true;
                this.BackTransitionSpiralDeltaR.IsPassive = true;
                switch (this.BackTransitionDefinitionMethod.Entry.Value)
                {
                    case TransitionDefinitionMethod.SpiralLength:
                        this.BackTransitionSpiralLength.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralParameter:
                        this.BackTransitionSpiralParameter.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralRL:
                        this.BackTransitionSpiralRL.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralDeflection:
                        this.BackTransitionSpiralDeflection.IsPassive = false;
                        break;
                    case TransitionDefinitionMethod.SpiralDeltaR:
                        this.BackTransitionSpiralDeltaR.IsPassive = false;
                        break;
                }
            }
            /// <summary>
            /// Initializes the entries to default if they are not set in initial definition
            /// of controler class.
            /// </summary>
            protected virtual void InitializeBaseEntries()
            {
                // Only null holders get defaults: method None and zero values. Holders set by a
                // derived class are kept.
                if (this.BackTransitionDefinitionMethod == null) this.BackTransitionDefinitionMethod = new OptionEntryHolder<OptionEntry<TransitionDefinitionMethod>>(new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None));
                if (this.BackTransitionSpiralLength == null) this.BackTransitionSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
                if (this.BackTransitionSpiralParameter == null) this.BackTransitionSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
                if (this.BackTransitionSpiralRL == null) this.BackTransitionSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(0.0));
                if (this.BackTransitionSpiralDeflection == null) this.BackTransitionSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(0.0));
                if (this.BackTransitionSpiralDeltaR == null) this.BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }
            /// <summary>
            /// Updates the passive entries.
            /// </summary>
            protected void UpdatePassiveEntries(double backRadius, double targetRadius)
            {
                // Passive entries are recomputed from the back and target radii. Active entries
                // keep the user's value. A null definition from the rule throws here.
                var backTransition = CurrentRule.GetBackTransitionDefinition();
                if (this.BackTransitionSpiralLength != null && this.BackTransitionSpiralLength.IsPassive)
                    this.BackTransitionSpiralLength = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransition.GetSpiralLength(backRadius, targetRadius)));
                if (this.BackTransitionSpiralParameter != null && this.BackTransitionSpiralParameter.IsPassive)
                    this.BackTransitionSpiralParameter = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransition.GetSpiralParameter(backRadius, targetRadius)));
                if (this.BackTransitionSpiralRL != null && this.BackTransitionSpiralRL.IsPassive)
                    this.BackTransitionSpiralRL = new EntryHolder<DoubleEntry>(new DoubleEntry(backTransition.GetSpiralRL(backRadius, targetRadius)));
                if (this.BackTransitionSpiralDeflection != null && this.BackTransitionSpiralDeflection.IsPassive)
                    this.BackTransitionSpiralDeflection = new EntryHolder<AngleEntry>(new AngleEntry(backTransition.GetSpiralDeflection(backRadius, targetRadius)));
                if (this.BackTransitionSpiralDeltaR != null && this.BackTransitionSpiralDeltaR.IsPassive)
                    this.BackTransitionSpiralDeltaR = new EntryHolder<DistanceEntry>(new DistanceEntry(backTransition.GetSpiralDeltaR(backRadius, targetRadius)));
            }

            /// <summary>
            /// Sets the base class back transition definition method.
            /// </summary>
            /// <param name="value">The value.</param>
            /// <returns>
            /// <c>true</c> if value is valid; otherwise <c>false</c>.
            /// </returns>
            protected bool SetBaseBackTransitionDefinitionMethod(int value)
            {
                // The value is an int so derived enums can pass through. Any value that is not a
                // spiral method, None included, returns false without changing the rule.
                switch (value)
                {
                    case (int)TransitionDefinitionMethod.SpiralDeflection:
                        this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(TransitionDefinitionMethod.SpiralDeflection, this.BackTransitionSpiralDeflection.Entry, GetBackSpiralType()));
                        break;
                    case (int)TransitionDefinitionMethod.SpiralDeltaR:
                        this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(TransitionDefinitionMethod.SpiralDeltaR, this.BackTransitionSpiralDeltaR.Entry, GetBackSpiralType()));
                        break;
                    case (int)TransitionDefinitionMethod.SpiralLength:
                        this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(TransitionDefinitionMethod.SpiralLength, this.BackTransitionSpiralLength.Entry, GetBackSpiralType()));
                        break;
                    case (int)TransitionDefinitionMethod.SpiralParameter:
                        this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(TransitionDefinitionMethod.SpiralParameter, this.BackTransitionSpiralParameter.Entry, GetBackSpiralType()));
                        break;
                    case (int)TransitionDefinitionMethod.SpiralRL:
                        this.CurrentRule.SetBackTransitionDefinition(new TransitionDefinition(TransitionDefinitionMethod.SpiralRL, this.BackTransitionSpiralRL.Entry, GetBackSpiralType()));
                        break;
                    default:
                        return false;
                }
                return true;
            }
        }
}
