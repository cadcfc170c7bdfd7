/*
 * Represents one member of a complex rule as an abstract entry that references a linear entity,
 * records the direction the entity is traversed in, its position and an element tag, and caches
 * its parent rule. The position is looked up lazily in the parent rule's entry list and cached
 * until StoredIndex is set. Setting a reference recounts the linear elements through a subclass
 * hook. Splitting a single-line entry asks the subclass for back and ahead rules, repoints
 * neighbouring back/ahead rules to the new pieces, inserts the ahead piece into the parent list
 * and marks the old base entity for deletion. Static and instance helpers find an entry from a
 * linear entity or test its end points.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class ComplexRuleEntry: TimeStampedRuleInterest
        {
        /// <summary>
        /// Reverse means the referenced entity runs end to start within the complex; Split then
        /// swaps its back and ahead neighbours and inserts the new piece at this entry's index
        /// rather than after it.
        /// </summary>
        public enum DirectionEnum
            {
            Forward,
            Reverse
            }

        public enum ComplexRuleEntryOptions
            {
            ActualEntry,
            PreviousEntry,
            NextEntry
            }

        internal enum ReferenceTags
            {
            /// <summary>
            /// The single reference slot passed to the base class for the linear entity;
            /// ReferenceTag exposes the same value as uint.
            /// </summary>
            ReferenceElement = 1
            }

        public DirectionEnum Direction { get { return m_direction; } set { m_direction = value; } }
        /// <summary>
        /// Setting the stored index clears the cache, so the next Index read looks this entry up
        /// again in the parent rule.
        /// </summary>
        public int StoredIndex { get { return m_index; } set { m_index = value; m_cachedIndex = -1; } }
        /// <summary>
        /// Computed lazily, with -1 in the cache meaning not computed. With a parent complex rule,
        /// the position comes from its entry list and is cached. Without one, StoredIndex is
        /// returned and nothing is cached. Within this class, only the StoredIndex setter clears
        /// the cache.
        /// </summary>
        public int Index
            {
            get
                {
                if(m_cachedIndex == -1)
                    {
                    if(ParentRule == null)
                        return StoredIndex;
                    // If IndexOf reports -1, the cache stays at -1 and the lookup is repeated on
                    // the next read.
                    m_cachedIndex = ParentRule.ComplexEntityListAccessor.IndexOf(this);
                    }
                return m_cachedIndex;
                }
            set { StoredIndex = value; }
            }
        public int NumberOfLinearElements { get { return m_numberOfLinearElements; } set { m_numberOfLinearElements = value; } }
        public int ElementTag { get { return m_elementTag; } set { m_elementTag = value; } }
        /// <summary>
        /// Starts at -1 until a constructor or setter assigns it; SetTagInComplex writes it as the
        /// leading part of an element's tag.
        /// </summary>
        protected int m_elementTag = -1;

        /// <summary>
        /// Returns the rule given to the constructor. When none was given, the base class Rule is
        /// read on first use and stored in m_rule; it is read again while it stays null.
        /// </summary>
        public IRule GetRule()
            {
            if(m_rule == null)
                m_rule = Rule;
            return m_rule;
            }

        /// <summary>
        /// Null when the rule is not a complex rule; ParentEntity and Split dereference it
        /// directly, so they require a complex parent.
        /// </summary>
        internal IComplexRule ParentRule { get { return GetRule() as IComplexRule; } }
        public LinearEntity2d ParentEntity { get { return ParentRule.TargetLinearEntity; } }

        /// <summary>
        /// Calls MakeComplexRuleWrapper on every read instead of keeping one, and yields null for a
        /// non-complex rule.
        /// </summary>
        public ComplexRuleWrapper ComplexRuleWrapper
            {
            get
                {
                IComplexRule complexRule = GetRule() as IComplexRule;
                if(complexRule == null)
                    return null;
                return ComplexRuleWrapper.MakeComplexRuleWrapper(complexRule as BaseGeometricRule);
                }
            }
        /// <summary>
        /// Null when nothing is referenced or the referenced object is not a LinearEntity2d.
        /// </summary>
        public LinearEntity2d LinearEntity2d { get { return ReferencedObject as LinearEntity2d; } }
        /// <summary>
        /// Goes through the overridden SetReferencedObject, so the linear element count is
        /// refreshed whenever the reference changes.
        /// </summary>
        public void SetReference(LinearEntity2d entity)
            {
            this.SetReferencedObject(entity);
            }

        /// <summary>
        /// True when any end of this entity's current geometry nearly coincides with any end of the
        /// other's, in either orientation. It uses Geometry rather than BaseGeometry, and both
        /// entries must reference a linear entity.
        /// </summary>
        public bool IsAdjacentTo(ComplexRuleEntry adjEntry)
            {
            return ComparisonHelpers.PointsNearEqual(this.LinearEntity2d.Geometry.StartPoint.Coordinates, adjEntry.LinearEntity2d.Geometry.EndPoint.Coordinates) ||
                ComparisonHelpers.PointsNearEqual(this.LinearEntity2d.Geometry.StartPoint.Coordinates, adjEntry.LinearEntity2d.Geometry.StartPoint.Coordinates) ||
                ComparisonHelpers.PointsNearEqual(this.LinearEntity2d.Geometry.EndPoint.Coordinates, adjEntry.LinearEntity2d.Geometry.EndPoint.Coordinates) ||
                ComparisonHelpers.PointsNearEqual(this.LinearEntity2d.Geometry.EndPoint.Coordinates, adjEntry.LinearEntity2d.Geometry.StartPoint.Coordinates);
            }

        /// <summary>
        /// Fallback position used by Index when no parent complex rule is available.
        /// </summary>
        private int m_index = -1;
        private int m_cachedIndex = -1;
        private DirectionEnum m_direction;
        private IRule m_rule;
        private int m_numberOfLinearElements;


        /// <summary>
        /// The fields are assigned directly, so the element count is computed only later, when
        /// SetReferencedObject runs.
        /// </summary>
        internal ComplexRuleEntry(IRule rule, DirectionEnum direction, int index, int elementTag) 
            : base((int)ReferenceTags.ReferenceElement)
            { m_direction = direction; m_index = index; m_rule = rule; m_elementTag = elementTag; }
        /// <summary>
        /// Leaves the rule unset, so GetRule falls back to the base Rule; the index and tag stay at
        /// -1 and the direction at Forward.
        /// </summary>
        internal ComplexRuleEntry() {}

        /// <summary>
        /// The recount runs after the base has stored the object, so the subclass sees the new
        /// reference; the returned list is discarded here.
        /// </summary>
        protected override void SetReferencedObject(Entity obj)
            {
            base.SetReferencedObject(obj);
            GetElementsAndUpdateNumber();
            }

        internal static uint ReferenceTag { get { return (uint)ReferenceTags.ReferenceElement; } }

        /// <summary>
        /// Retrieve complex entry from complex of which the linear element is a part.  This can be the actual entry from single-linear-element complex, or the
        /// entry for a multi-linear-element complex referencing this element if there is only one interval defined for the entity.
        /// </summary>
        public static ComplexRuleEntry GetFromLinearEntity2d(LinearEntity2d linearEntity)
            {
            // Only the first complex rule that references the entity is used. When there is none
            // and the entity has exactly one interval, the same lookup is repeated on that
            // interval. The method returns null when neither search finds a complex rule.
            IComplexRule complexRule = null;
            foreach (IComplexRule currComplexRule in linearEntity.GetComplexRuleReferences())
                {
                complexRule = currComplexRule;
                break; // must be no more than one
                }

            if(complexRule != null)
                return ComplexRuleWrapper.MakeComplexRuleWrapper(complexRule as BaseGeometricRule).GetEntryByLinearEntity(linearEntity);

            if(linearEntity.IntervalsCount == 1)
                {
                LinearEntity2d interval = linearEntity.GetIntervalAt(0);
                foreach (IComplexRule currComplexRule in interval.GetComplexRuleReferences())
                    {
                    complexRule = currComplexRule;
                    break; // must be no more than one
                    }

                if(complexRule != null)
                    return ComplexRuleWrapper.MakeComplexRuleWrapper(complexRule as BaseGeometricRule).GetEntryByLinearEntity(interval);
                }

            return null;
            }

        /// <summary>
        /// Internal entry point to the subclass implementation; it also runs whenever the reference
        /// changes.
        /// </summary>
        internal List<LinearElement> GetElementsAndUpdateNumber()
            { return GetElementsAndUpdateNumberInternal(); }
        protected abstract List<LinearElement> GetElementsAndUpdateNumberInternal();

        /// <summary>
        /// needPersist is set by the subclass implementation and passed straight through to the
        /// caller.
        /// </summary>
        internal List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfo(out bool needPersist)
            { return GetTargetCurveSetInfoInternal(out needPersist); }
        protected abstract List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfoInternal(out bool needPersist);

        /// <summary>
        /// Set a marker to the LinearElement.  This marker is incremented based on the number of linear elements in each complex rule.
        /// It allows us to identify which linear element belongs to which complex rule 
        /// </summary>
        protected void SetTagInComplex(LinearElement toAdd)
            {
            // Prepends this entry's tag to any existing one. For example, with m_elementTag 3 and
            // an existing tag "1", the result is "3-1"; a null or empty existing tag leaves just
            // "3". Each call adds another prefix.
            string oldTagInComplex = toAdd.TagInComplex;
            toAdd.TagInComplex = m_elementTag.ToString();
            if(!String.IsNullOrEmpty(oldTagInComplex))
                toAdd.TagInComplex += "-" + oldTagInComplex;
            }

        /// <summary>
        /// Check to see if this entity is only used in this complex (no other reference to this linear entity).
        /// This method is part of splitCplx method. If the entity is single-line entity then it can be split using
        /// this method. Otherwise old functionality will be used. 
        /// </summary>
        internal bool CheckIfSplitable()
            {
            // The subclass must first opt in through CheckIfContainSplitableRule. A sub-line is
            // then splittable only if its base entity has exactly one interval; a base entity
            // needs at most one interval.
            if(!CheckIfContainSplitableRule())
                return false;

            if(LinearEntity2d.BaseLinearEntity2d != null)
                return LinearEntity2d.BaseLinearEntity2d.IntervalsCount == 1;
            else
                return LinearEntity2d.IntervalsCount <= 1;
            }

        /// <summary>
        /// The default opts out, so only subclasses that override this can be split.
        /// </summary>
        protected virtual bool CheckIfContainSplitableRule()
            {
            return false;
            }

        /// <summary>
        /// Matches the two points against the base geometry's ends in either order. When the
        /// current geometry differs from the base geometry, its ends are also tested in either
        /// order.
        /// </summary>
        internal bool IsEndedByPoints(DPoint3d startPnt, DPoint3d endPnt)
            {
            if(ComparisonHelpers.PointsNearEqual(LinearEntity2d.BaseGeometry.StartPoint.Coordinates, startPnt) &&
                ComparisonHelpers.PointsNearEqual(LinearEntity2d.BaseGeometry.EndPoint.Coordinates, endPnt))
                return true;

            if(ComparisonHelpers.PointsNearEqual(LinearEntity2d.BaseGeometry.StartPoint.Coordinates, endPnt) &&
                ComparisonHelpers.PointsNearEqual(LinearEntity2d.BaseGeometry.EndPoint.Coordinates, startPnt))
                return true;

            LinearElement ge = LinearEntity2d.Geometry;
            if(!LinearEntity2d.BaseGeometry.Equals(ge))
                {
                if(ComparisonHelpers.PointsNearEqual(ge.StartPoint.Coordinates, startPnt) && 
                    ComparisonHelpers.PointsNearEqual(ge.EndPoint.Coordinates, endPnt))
                    return true;

                if(ComparisonHelpers.PointsNearEqual(ge.StartPoint.Coordinates, endPnt) && 
                    ComparisonHelpers.PointsNearEqual(ge.EndPoint.Coordinates, startPnt))
                    return true;
                }

            return false;
            }

        /// <summary>
        /// Split Single-Line complex entity at the given point. Replicated for the specific rule.
        /// Also update the rules of the back and ahead elements.
        /// </summary>
        internal bool Split(IObjectTracker objectSpace, PointEntry splitPointEntry)
            {
            // Walks up to the outermost base entity; this is the entity compared with the
            // neighbours' AheadElement and the one deleted at the end.
            LinearEntity2d entity = this.LinearEntity2d;
            while(entity.BaseLinearEntity2d != null)
                {
                entity = entity.BaseLinearEntity2d;
                }

            // get the elements before and after the indices
            LinearEntity2d backElement = this.ParentRule.ComplexRuleHelper.GetLinearEntity2dAt(this.Index - 1);
            LinearEntity2d aheadElement = this.ParentRule.ComplexRuleHelper.GetLinearEntity2dAt(this.Index + 1);
            // For a reversed entry the neighbours are swapped, so that back pairs with backRule's
            // piece and ahead with aheadRule's piece.
            if(Direction == ComplexRuleEntry.DirectionEnum.Reverse)
                {
                LinearEntity2d temp = backElement;
                backElement = aheadElement;
                aheadElement = temp;
                }

            BaseLinearEntity2dRule backRule;
            BaseLinearEntity2dRule aheadRule;
            // If the subclass cannot produce both rules, the split is abandoned before anything
            // has been persisted through objectSpace.
            if(!SplitEntryRule(splitPointEntry, out backRule, out aheadRule))
                return false;

            // The new rules are persisted before the neighbours are pointed at their target
            // entities.
            objectSpace.PersistChanges(backRule);
            objectSpace.PersistChanges(aheadRule);

            // update back and ahead element rules
            if(backElement != null && backElement.GeometricRule is IBackAndAheadElementsRule)
                {
                IBackAndAheadElementsRule rule = backElement.GeometricRule as IBackAndAheadElementsRule;
                // The side of the neighbour's rule that pointed at the old base entity is swapped;
                // any other case is treated as a back reference.
                if(rule.AheadElement == entity)
                    rule.SwapToNewAheadReference(objectSpace, backRule.TargetLinearEntity, false);
                else
                    rule.SwapToNewBackReference(objectSpace, backRule.TargetLinearEntity, false);
                objectSpace.PersistChanges(rule);
                }

            if(aheadElement != null && aheadElement.GeometricRule is IBackAndAheadElementsRule)
                {
                IBackAndAheadElementsRule rule = aheadElement.GeometricRule as IBackAndAheadElementsRule;
                if(rule.AheadElement == entity)
                    rule.SwapToNewAheadReference(objectSpace, aheadRule.TargetLinearEntity, false);
                else
                    rule.SwapToNewBackReference(objectSpace, aheadRule.TargetLinearEntity, false);
                objectSpace.PersistChanges(rule);
                }

            // adjust the entry - ready to split the linear entyty
            this.SetReference(backRule.TargetLinearEntity);

            // A forward entry gets the ahead piece at Index + 1, after itself. A reversed entry
            // gets it at Index, which pushes this entry up one. For example, a forward entry at 2
            // puts the piece at 3; a reversed entry at 2 puts it at 2 and moves itself to 3.
            int indexInc = (int)Direction == (int)DirectionEnum.Forward ? 1 : 0;
            this.ParentRule.ComplexRuleHelper.InsertLinearEntity2d(this.Index + indexInc, aheadRule.TargetLinearEntity, this.Direction);
            // The entry order has changed, so the entries are refreshed before the parent rule is
            // persisted.
            this.ParentRule.ComplexRuleHelper.UpdateEntries();

            // now finalize
            objectSpace.PersistChanges(ParentRule);
            // The old base entity is deleted only after every shown reference to it has been
            // swapped to the new pieces.
            objectSpace.MarkForDeletion(entity);
            objectSpace.PersistChanges(entity);

            return true;
            }

        /// <summary>
        /// Uses the rule of the base entity when this entry references a sub-line, otherwise the
        /// entity's own rule; null when that rule is not a BaseLinearEntity2dRule.
        /// </summary>
        internal BaseLinearEntity2dRule BaseGeometricRule
            {
            get
                {
                if(this.LinearEntity2d.BaseLinearEntity2d != null)
                    return this.LinearEntity2d.BaseLinearEntity2d.GeometricRule as BaseLinearEntity2dRule;
                else
                    return this.LinearEntity2d.GeometricRule as BaseLinearEntity2dRule;
                }
            }

        protected abstract bool SplitEntryRule(PointEntry splitPointEntry, out BaseLinearEntity2dRule backRule, out BaseLinearEntity2dRule aheadRule);

        internal abstract bool Merge(ComplexRuleEntry entry2Merge, TwoDSpace twoDspace, List<object> modifiedRules, List<object> deletedRules);

        internal abstract void DoNotInheritFromComplexRuleEntryInAnOutsideAssembly();

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            base.CheckIntegrity(report);
            // A missing linear entity is logged, and no further checks of this class run.
            if(LinearEntity2d == null)
                {
                report.AddLog(true, this, " : Missing LinearEntity2d.");
                return;
                }
            }
        /// <summary>
        /// An entry without a referenced entity cannot be repaired; otherwise the base repair
        /// decides.
        /// </summary>
        protected override ReparationStatus Repair()
            {
            if(LinearEntity2d == null)
                return ReparationStatus.Failed;

            return base.Repair();
            }
        }
    }
