using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
{
        /// <summary>
        /// Abstract base class for rule controllers that manage Back and Ahead elements rules.
        /// </summary>
        /// <typeparam name="TRule">Type of rule.</typeparam>
        public abstract class BackAndAheadElementsRuleController<TRule> : GeometricRuleController<TRule>, IBackAndAheadElementsRuleController where TRule : BackAndAheadElementsRule
        {
            /// <summary>
            /// Entry holder with offset entry for back side offset.
            /// </summary>
            private EntryHolder<OffsetEntry> m_backOffset;
            /// <summary>
            /// Entry holder with point entry for back side offset.
            /// </summary>
            private PointEntryHolder m_backOffsetPoint;
            /// <summary>
            /// Entry holder with offset entry for ahead side offset.
            /// </summary>
            private EntryHolder<OffsetEntry> m_aheadOffset;
            /// <summary>
            /// Entry holder with point entry for ahead side offset.
            /// </summary>
            private PointEntryHolder m_aheadOffsetPoint;
            /// <summary>
            /// Current Back element
            /// </summary>
            private LinearEntity2d m_backElement;
            /// <summary>
            /// Current Ahead element
            /// </summary>
            private LinearEntity2d m_aheadElement;
            /// <summary>
            /// Current geometric space.
            /// </summary>
            private TwoDSpace m_geometricSpace;
            /// <summary>
            /// Linear entity factory.
            /// </summary>
            protected ILinearEntity2dFactory m_factory;
            /// <summary>
            /// Validable point factory.
            /// </summary>
            protected IConstrainedPointEntity2dFactory m_constrainedPointFactory;
            /// <summary>
            /// Entry holder with snap for ahead element.
            /// </summary>
            private ValidablePointEntryHolder m_aheadSnap = null;
            /// <summary>
            /// Entry holder with snap for back element.
            /// </summary>
            private ValidablePointEntryHolder m_backSnap = null;
            /// <summary>
            /// Truncate options entry.
            /// </summary>
            private OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> m_truncateOption;
            /// <summary>
            /// Spiral type to use if the back and ahead rule has no target cuvature.
            /// </summary>
            protected SpiralType DefaultSpiralType { get; set; }
            /// <summary>
            /// Default constructor.
            /// </summary>
            public BackAndAheadElementsRuleController()
            {
                // Guarantees every entry holder is non-null even when no rule is given, so
                // property getters never return null.
                InitializeNullEntries();
            }
            /// <summary>
            /// Initializes a new instance of the <see cref="BackAndAheadElementsRuleController{TRule}"/> class.
            /// </summary>
            /// <param name="objectSpace">Current object space.</param>
            /// <param name="rule">Current rule.</param>
            /// <param name="defaultSpiralType">Default spiral type.</param>
            public BackAndAheadElementsRuleController(IObjectTracker objectSpace, TRule rule, SpiralType defaultSpiralType)
              : base (objectSpace, rule)
            {
                // SetEntries can throw if the rule lacks offsets. The finally block still fills
                // any missing holders with defaults before the passive state is set.
                try
                {
                    DefaultSpiralType = defaultSpiralType;
                    // The space is taken from the rule here. Install later overwrites it with the
                    // plan space.
                    m_geometricSpace = rule.TargetTwoDSpace;
                    m_aheadElement = rule.AheadElement;
                    m_backElement = rule.BackElement;
                    SetEntries();
                }
                finally 
                {
                    // Only holders still null are defaulted, so values copied from the rule in
                    // SetEntries are kept.
                    InitializeNullEntries();
                }
                // This runs after the try/finally because it dereferences both offset holders,
                // which are non-null only once InitializeNullEntries has run.
                SetPassiveEntries();
            }

            /// <summary>
            /// Installs the controller.
            /// </summary>
            /// <param name="objectSpace">The object space.</param>
            /// <param name="civilModel">The civil model.</param>
            /// <param name="planSpace">The plan space.</param>
            /// <param name="factory">The linear element factory.</param>
            public void Install(IObjectTracker objectSpace, Model.CivilModel civilModel, PlanSpace planSpace, ILinearEntity2dFactory factory)
            {
                // The base install runs first. The factories and plan space assigned next replace
                // whatever the constructor took from the rule.
                InstallInternal(objectSpace, civilModel);
                m_factory = factory;
                m_geometricSpace = planSpace;
                // The constrained point factory comes from the plan space. It stays unset until
                // Install is called.
                m_constrainedPointFactory = planSpace.GetConstrainedPointEntity2dFactory();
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
            /// Ahead offset entry holder.
            /// </summary>
            /// <value>The ahead offset.</value>
            public EntryHolder<OffsetEntry> AheadOffset
            {
                get { return m_aheadOffset; }
            }

            /// <summary>
            /// Point entry holder for the ahead offset.
            /// </summary>
            /// <value>The ahead offset point.</value>
            public PointEntryHolder AheadOffsetPoint
            {
                get 
                {
                    // Created lazily because the parameterless path or UpdateEntries may have left
                    // the holder null.
                    PointEntryHolder.CreateIfUndefined(ref m_aheadOffsetPoint, this);
                    return m_aheadOffsetPoint; 
                }
            }

            /// <summary>
            /// Point entry holder for the back offset.
            /// </summary>
            /// <value>The back offset point.</value>
            public PointEntryHolder BackOffsetPoint
            {
                get 
                {
                    PointEntryHolder.CreateIfUndefined(ref m_backOffsetPoint, this);
                    return m_backOffsetPoint; 
                }
            }
            /// <summary>
            /// Back-In element tagged for modification.
            /// </summary>
            public LinearEntity2d BackElement
            {
                get { return m_backElement; }
            }
            /// <summary>
            /// Sets the back element.
            /// </summary>
            /// <param name="element">The element.</param>
            public void SetBackElement(LinearEntity2d element)
            {
                m_backElement = element;
            }
            /// <summary>
            /// Ahead-Out element tagged for modification.
            /// </summary>
            public LinearEntity2d AheadElement
            {
                get { return m_aheadElement; }
            }
            /// <summary>
            /// Sets the ahead element.
            /// </summary>
            /// <param name="element">The element.</param>
            public void SetAheadElement(LinearEntity2d element)
            {
                m_aheadElement = element;
            }
            /// <summary>
            /// Snap point entry holder for ahead element.
            /// </summary>
            public ValidablePointEntryHolder AheadSnap
            {
                get
                {
                    // Snap holders are never created eagerly. The first read creates and caches
                    // them.
                    ValidablePointEntryHolder.CreateIfUndefined(ref m_aheadSnap, this);
                    return m_aheadSnap;
                }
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
            /// Sets the back offset.
            /// </summary>
            /// <param name="val">The value.</param>
            public void SetBackOffsetValue(OffsetEntry val)
            {
            }
            /// <summary>
            /// Sets the ahead offset.
            /// </summary>
            /// <param name="val">The value.</param>
            public void SetAheadOffsetValue(OffsetEntry val)
            {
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
            /// Sets the entries.
            /// </summary>
            private void SetEntries()
            {
                // The offsets are shallow copies, so editing the holder's entry does not write to
                // the rule's own entry object.
                m_backOffset = new EntryHolder<OffsetEntry>(CurrentRule.BackOffset.ShallowCopy() as OffsetEntry);
                m_aheadOffset = new EntryHolder<OffsetEntry>(CurrentRule.AheadOffset.ShallowCopy() as OffsetEntry);
                if (CurrentRule.TruncateOption != null)
                {
                    // The truncate option is wrapped directly, not copied. Changes to the holder's
                    // entry therefore act on the rule's option object.
                    m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(CurrentRule.TruncateOption);
                }

            }
            /// <summary>
            /// Initializes the entries to default if they are not set in the rule.
            /// </summary>
            private void InitializeNullEntries()
            {
                if (CurrentRule != null)
                {
                    // This local is read and then discarded. It has no effect on the entries.
                    TwoDSpace space = CurrentRule.TargetTwoDSpace;
                }
                if (m_backOffset == null)
                {
                    // A zero offset is the default. It matters later, because a non-zero offset
                    // alone makes an element count as trimmable in SetTruncateOptionValue.
                    m_backOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(0.0));
                }
                if (m_aheadOffset == null)
                {
                    m_aheadOffset = new EntryHolder<OffsetEntry>(new OffsetEntry(0.0));
                }
                PointEntryHolder.CreateIfUndefined(ref m_aheadOffsetPoint, this);
                PointEntryHolder.CreateIfUndefined(ref m_backOffsetPoint, this);
                // With no option in the rule, the default is None, meaning no truncation.
                if (m_truncateOption == null) m_truncateOption = new OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>>(new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None));
            }

            /// <summary>
            /// Nulls the entries.
            /// </summary>
            private void NullEntries()
            {
                m_backOffset = null;
                m_aheadOffset = null;
                m_aheadOffsetPoint = null;
                m_backOffsetPoint = null;
                m_truncateOption = null;
            }

            /// <summary>
            /// Sets the passive entries.
            /// </summary>
            private void SetPassiveEntries()
            {
                // Both offset holders are always left active, never passive.
                m_backOffset.IsPassive = false;
                m_aheadOffset.IsPassive = false;
                UpdatePassiveEntries();
            }

            /// <summary>
            /// Gets <see cref="LinearEntity2d"/> that is being processed
            /// </summary>
            internal LinearEntity2d TargetLinearEntity2d
            {
                get
                {
                    if (CurrentRule == null)
                        return null;

                    // This throws a NullReferenceException if the rule is not a
                    // BaseLinearEntity2dRule, because the result of "as" is dereferenced.
                    return (CurrentRule as BaseLinearEntity2dRule).TargetLinearEntity;
                }
            }

            /// <summary>
            /// Updates the entries.
            /// </summary>
            protected override void UpdateEntries()
            {
                try
                {
                    // Clearing first forces SetEntries to rebuild every holder from the current
                    // rule instead of keeping stale holders.
                    NullEntries();
                    SetEntries();
                }
                finally
                {
                    // This restores defaults for anything SetEntries left unset or skipped by
                    // throwing, such as a rule with no truncate option.
                    InitializeNullEntries();
                }
                SetPassiveEntries();
            }
            /// <summary>
            /// Updates the passive entries.
            /// </summary>
            private void UpdatePassiveEntries()
            {
            }

            /// <summary>
            /// Truncate option holder.
            /// </summary>
            public OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> TruncateOption { get { return m_truncateOption; } }

            /// <summary>
            /// Changes the given truncate option, checking if the current elements are trimmable by fillet.
            /// </summary>
            /// <param name="objectSpace">Current object space.</param>
            /// <param name="val">Value to apply. Can be modified depending on if both, one or none of the elements can be trimmed by fillet.</param>
            /// <returns>Value that was applied.</returns>
            public TransitionExtendOrTrimElementOption SetTruncateOptionValue(IObjectSpace objectSpace, TransitionExtendOrTrimElementOption val)
            {
                return SetTruncateOptionValue(objectSpace, val, false);
            }
            /// <summary>
            /// Set the truncate option value and persist.
            /// </summary>
            /// <param name="objectSpace">Current object space.</param>
            /// <param name="val">Value to apply.</param>
            /// <returns>Value that was applied.</returns>
            public TransitionExtendOrTrimElementOption SetTruncateOptionValueAndPersist(IObjectSpace objectSpace, TransitionExtendOrTrimElementOption val)
            {
                return SetTruncateOptionValue(objectSpace, val, true);
            }
            /// <summary>
            /// Changes the given truncate option, checking if the current elements are trimmable by fillet.
            /// </summary>
            /// <param name="objectSpace">Current object space.</param>
            /// <param name="val">Value to apply. Can be modified depending on if both, one or none of the elements can be trimmed by fillet.</param>
            /// <param name="persist">If true it persists the changes.</param>
            /// <returns>Value that was applied.</returns>
            private TransitionExtendOrTrimElementOption SetTruncateOptionValue(IObjectSpace objectSpace, TransitionExtendOrTrimElementOption val, bool persist)
            {
                // The flag is true when the element may not be trimmed: it is read-only or native,
                // or it has a non-zero offset. The name reads the other way round. A true flag
                // suppresses truncation on that side.
                bool isBackTrimmable = !IsElementTrimmableByFillet(objectSpace, BackElement) || BackOffset.Entry.Value != 0.0;
                bool isAheadTrimmable = !IsElementTrimmableByFillet(objectSpace, AheadElement) || AheadOffset.Entry.Value != 0.0;
                TransitionExtendOrTrimElementOption newValue = TransitionExtendOrTrimElementOption.None;
                // The previous value is captured before the switch overwrites the entry. It is
                // used both for the no-change early return and for rollback.
                TransitionExtendOrTrimElementOption previousValue = m_truncateOption.Entry.Value;
                switch (val)
                {
                    case TransitionExtendOrTrimElementOption.None:
                        m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                        break;
                    case TransitionExtendOrTrimElementOption.Both:
                        // For Both, each blocked side is dropped. Example: if only the back is
                        // blocked, the result is Ahead. If both are blocked, the result is None.
                        if (isBackTrimmable && isAheadTrimmable)
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                        else if (!isBackTrimmable && !isAheadTrimmable)
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Both;
                        else if (isBackTrimmable)
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                        else if (isAheadTrimmable)
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                        break;
                    case TransitionExtendOrTrimElementOption.Back:
                        if (isBackTrimmable)
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                        else
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Back;
                        break;
                    case TransitionExtendOrTrimElementOption.Ahead:
                        if (isAheadTrimmable)
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.None;
                        else
                            m_truncateOption.Entry.Value = TransitionExtendOrTrimElementOption.Ahead;
                        break;
                }
                newValue = m_truncateOption.Entry.Value;
                // When nothing changes, the rule is neither touched nor persisted.
                if (newValue == previousValue)
                    return newValue;

                // Clearing truncation needs no transaction, because nothing is trimmed.
                if (newValue == TransitionExtendOrTrimElementOption.None)
                {
                    CurrentRule.SetTruncateOption(m_truncateOption.Entry);
                    if (persist)
                        objectSpace.PersistChanges(CurrentRule);
                    return newValue;
                }
                else
                {
                    return TryApplyTriming(objectSpace, previousValue, newValue, persist);
                }
            }

            /// <summary>
            /// Inserting the truncate option value, trying to solve the scenario when being selected the Truncate Both option but one of the 
            /// element is native, which is not possible to modified.
            /// </summary>
            /// <param name="objectSpace">Current object space.</param>
            /// <param name="previousValue">Previous option value.</param>
            /// <param name="newValue">New option value to apply.</param>
            /// <param name="persist">If true it persists the changes.</param>
            /// <returns>Value that was applied.</returns>
            private TransitionExtendOrTrimElementOption TryApplyTriming(IObjectSpace objectSpace, TransitionExtendOrTrimElementOption previousValue, TransitionExtendOrTrimElementOption newValue, bool persist)
            {
                TransitionExtendOrTrimElementOption returnValue = newValue;
                IComplexRule cplxRuleToInsert = null;
                ComplexLinElemToLinearEntity2dRule complexLinElemToLinearEntity2dRule = GetCompexRuleToInsertOnTrimmingBoth();
                // A complex rule is joined in only when truncating both sides and the two elements
                // are adjacent components of that rule. With the base override returning null,
                // this never happens.
                if (newValue == TransitionExtendOrTrimElementOption.Both && complexLinElemToLinearEntity2dRule != null && AreAdjacentComplexComponent(complexLinElemToLinearEntity2dRule, BackElement, AheadElement))
                    cplxRuleToInsert = complexLinElemToLinearEntity2dRule;

                bool hadError = false;
                // When persisting, transient mode wraps the dynamic transaction so the changes can
                // be merged and then made permanent.
                if (persist)
                    objectSpace.StartTransientMode();
                objectSpace.StartDynamicTransaction();
                try
                {
                    // The entry is reassigned inside the transaction because the switch already
                    // set it. This keeps the rule and the holder in step if an exception occurs.
                    m_truncateOption.Entry.Value = newValue;
                    CurrentRule.SetTruncateOption(m_truncateOption.Entry);
                    objectSpace.PersistChanges(CurrentRule);
                    if (cplxRuleToInsert != null && cplxRuleToInsert.InsertLinearElement(
                        BackElement, CurrentRule.GetBackElementIntervalTag(), TargetLinearEntity2d, AheadElement, CurrentRule.GetAheadElementIntervalTag()))
                    {
                        objectSpace.PersistChanges(cplxRuleToInsert);
                    }
                    // Validity is read after all persists. If an exception skips this line,
                    // hadError stays false.
                    hadError = objectSpace.CurrentTransactionState.Status == TransactionStatus.Error;
                }
                finally
                {
                    if (persist)
                    {
                        if (!hadError)
                            objectSpace.EndDynamicTransactionAndMergeChanges();
                        else
                        {
                            // On an invalid transaction, the holder reverts to the previous option
                            // and the dynamic changes are discarded.
                            returnValue = previousValue;
                            m_truncateOption.Entry.Value = returnValue;
                            objectSpace.EndDynamicTransaction();
                        }
                        // This runs whether or not there was an error, ending the transient mode
                        // opened above.
                        objectSpace.PersistTransients();
                    }
                    else
                    {
                        // Without persist, the dynamic transaction is always discarded. The option
                        // is then reapplied to the rule outside it, and only if the trial was
                        // valid.
                        objectSpace.EndDynamicTransaction();
                        if (!hadError)
                            CurrentRule.SetTruncateOption(m_truncateOption.Entry);
                    }
                }
                return returnValue;
            }

            /// <summary>
            /// Tries to amend complex rule with trimming.
            /// </summary>
            /// <param name="cplxRule">Complex rule.</param>
            /// <param name="elementToInsert">Element to insert.</param>
            /// <param name="intervalMarkerIndex">Interval marker index.</param>
            /// <returns><c>true</c> if succeded with amendment <c>false</c> otherwise.</returns>
            private bool TryAmendComplexRuleWithTrimming(IComplexRule cplxRule, LinearEntity2d elementToInsert, int intervalMarkerIndex)
            {
                LinearEntity2d intevalElement = null;
                ComplexRuleHelper compexRuleHelper = new ComplexRuleHelper(cplxRule);
                ComplexRuleEntry entry = compexRuleHelper.GetEntryByLinearEntity(elementToInsert);
                // Nothing is amended when the element is not part of the complex rule or has no
                // intervals.
                if (entry != null && elementToInsert.IntervalsCount > 0)
                {
                    int intervalIndex = 0;
                    IntervalMarker intervalMarker = elementToInsert.IntervalDefinition != null ? elementToInsert.IntervalDefinition.GetIntervalMarkerByTag(intervalMarkerIndex) : null;
                    if (intervalMarker != null)
                        intervalIndex = intervalMarker.IntervalIndex;
                    intevalElement = elementToInsert.GetIntervalAt(intervalIndex);
                }
                // Amending only happens when the interval is a separate entity. Otherwise the rule
                // already references the element itself.
                if (intevalElement != null && intevalElement != elementToInsert)
                {
                    compexRuleHelper.SetLinearEntityNoReplacementChange(entry.Index, intevalElement, entry.Direction);
                    return true;
                }
                return false;
            }

            /// <summary>
            /// Determines whether the specified complex rule is adjacent component.
            /// </summary>
            /// <param name="cplxRule">Complex rule.</param>
            /// <param name="backElement">Back element.</param>
            /// <param name="aheadElement">Ahead element.</param>
            /// <returns><c>true</c> if adjacent, <c>false</c> otherwise.</returns>
            protected static bool AreAdjacentComplexComponent(ComplexLinElemToLinearEntity2dRule cplxRule, LinearEntity2d backElement, LinearEntity2d aheadElement)
            {
                ComplexRuleWrapper ruleWrapper = ComplexRuleWrapper.MakeComplexRuleWrapper(cplxRule);
                var entryBack = ruleWrapper.GetEntryByLinearEntity(backElement);
                var entryAhead = ruleWrapper.GetEntryByLinearEntity(aheadElement);
                if (entryBack == null || entryAhead == null)
                    return false;
                bool isClosedComplex = cplxRule.TargetLinearEntity.BaseGeometry is ClosedLinearComplex;
                // Entries that are the same, or not directly adjacent, can still count as adjacent
                // in a closed complex, where the last and first components meet. Both orders are
                // checked.
                if (entryAhead == entryBack || !entryAhead.IsAdjacentTo(entryBack))
                {
                    if (!isClosedComplex)
                        return false;

                    if (!Helpers.IsNextAdjacentClosedComplexEntities(backElement, aheadElement, ruleWrapper) && 
                        !Helpers.IsNextAdjacentClosedComplexEntities(aheadElement, backElement, ruleWrapper))
                        return false;
                }
                return true;
            }

            /// <summary>
            /// Gets the ComplexLinElemToLinearEntity2dRule for inserting a trimmed element.
            /// </summary>
            /// <returns>Found ComplexLinElemToLinearEntity2dRule or null.</returns>
            protected virtual ComplexLinElemToLinearEntity2dRule GetCompexRuleToInsertOnTrimmingBoth()
            {
                // The base returns null, so truncating both sides never inserts into a complex
                // rule unless a subclass overrides this.
                return null;
            }

            /// <summary>
            /// Try to get the ComplexLinElemToLinearEntity2dRule for amending an element while using the truncate back option
            /// </summary>
            /// <returns>Found ComplexLinElemToLinearEntity2dRule or null.</returns>
            protected virtual ComplexLinElemToLinearEntity2dRule GetCompexRuleToAmendOnTrimmingBack()
            {
                IComplexRule nextRule = null;
                int backElementIntervalTag = CurrentRule.GetBackElementIntervalTag();
                // A direct complex rule reference takes priority. Otherwise the rule comes from
                // the interval matching the rule's back tag.
                if (BackElement.HasComplexRuleReferences)
                {
                    // Only the first referencing rule is used. A result that is not a
                    // ComplexLinElemToLinearEntity2dRule becomes null.
                    nextRule = BackElement.GetComplexRuleReferences().FirstOrDefault();
                }
                else if (BackElement.IntervalsCount > 0)
                {
                    IntervalMarker backMarker = null;
                    if (BackElement.IntervalDefinition != null)
                    {
                        backMarker = BackElement.IntervalDefinition.GetIntervalMarkerByTag(backElementIntervalTag);
                        // A missing marker falls back to interval 0.
                        int backIntervalIndex = backMarker != null ? backMarker.IntervalIndex : 0;
                        nextRule = BackElement.GetIntervalAt(backIntervalIndex).GetComplexRuleReferences().FirstOrDefault();
                    }
                }
                return nextRule as ComplexLinElemToLinearEntity2dRule;
            }

            /// <summary>
            /// Try to get the ComplexLinElemToLinearEntity2dRule for amending an element while using the truncate ahead option
            /// </summary>
            /// <returns>Found ComplexLinElemToLinearEntity2dRule or null.</returns>
            protected virtual ComplexLinElemToLinearEntity2dRule GetCompexRuleToAmendOnTrimmingAhead()
            {
                IComplexRule nextRule = null;
                int aheadElementIntervalTag = CurrentRule.GetAheadElementIntervalTag();
                if (AheadElement.HasComplexRuleReferences)
                {
                    nextRule = AheadElement.GetComplexRuleReferences().FirstOrDefault();
                }
                else if (AheadElement.IntervalsCount > 0)
                {
                    IntervalMarker aheadMarker = null;
                    if (AheadElement.IntervalDefinition != null)
                    {
                        aheadMarker = AheadElement.IntervalDefinition.GetIntervalMarkerByTag(aheadElementIntervalTag);
                        // A missing marker falls back to interval 0, as on the back side.
                        int aheadIntervalIndex = aheadMarker != null ? aheadMarker.IntervalIndex : 0;
                        nextRule = AheadElement.GetIntervalAt(aheadIntervalIndex).GetComplexRuleReferences().FirstOrDefault();
                    }
                }
                return nextRule as ComplexLinElemToLinearEntity2dRule;
            }

            /// <summary>
            /// Determines whether the specified element can be trimmed by fillet.
            /// Any attemptive to trim by fillet a native element will produce modifications
            /// on the existing alignment which will be contrary to expectations.
            /// </summary>
            /// <param name="objectSpace">Current object space where it queries if the element is read only.</param>
            /// <param name="linearEntity">Chosen element.</param>
            /// <returns><c>false</c> if it is read only or native, <c>true</c> otherwise.</returns>
            private static bool IsElementTrimmableByFillet(IObjectTracker objectSpace, LinearEntity2d linearEntity)
            {
                // With no object space, this cannot be checked, so the element is treated as
                // trimmable by fillet.
                if (objectSpace == null)
                    return true;

                if (objectSpace.IsReadOnly(linearEntity) || objectSpace.IsNative(linearEntity))
                    return false;
                else
                    return true;
            }

            /// <summary>
            /// Gets the geometric space (plan space) for the rule controller.
            /// </summary>
            public override GeometricSpace GeometricSpace
            {
                get { return m_geometricSpace; }
            }
        }
}
