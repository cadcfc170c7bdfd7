/*
 * Extends the complex rule wrapper with an object tracker, so that edits to a complex linear
 * entity are persisted or deleted as they are made. Inserting an entity and redefining or trimming
 * the complex each first swap snap points and references, then repoint the back/ahead rules of
 * truncating elements, then change the entry list. After the key steps, the transaction status is
 * checked for an interruption by a check stop. Redefinition breaks the complex at the new entity's
 * tangent start and end through SplitAndCreateBreak, keeps the cut range as a separate partial
 * rule, and replaces that range with the new entity or with its own entries.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
{
    public class PeristenceEnabledComplexRuleWrapper : ComplexRuleWrapper
    {

        #region Helper private accessors

        /// <summary>
        /// Every persist and delete in this class goes through this tracker. Its transaction status
        /// is read after persisting to detect InterruptedByCheckStop.
        /// </summary>
        private IObjectTracker m_objectTracker;
        private void PersistChanges(Object obj)
        {
            m_objectTracker.PersistChanges(obj);
        }
        private void MarkForDeletion(Object obj)
        {
            m_objectTracker.MarkForDeletion(obj);
        }
        private TransactionState CurrentTransactionState
        {
            get
            {
                return m_objectTracker.CurrentTransactionState;
            }
        }
        #endregion

        /// <summary>
        /// Private, so instances come only from Create, which first checks that the rule is
        /// complex.
        /// </summary>
        private PeristenceEnabledComplexRuleWrapper(IObjectTracker objectTracker, IComplexRule rule) : base(rule)
        { m_objectTracker = objectTracker; }

        /// <summary>
        /// Returns null when the rule is not a complex rule, so callers must check the result.
        /// </summary>
        public static PeristenceEnabledComplexRuleWrapper Create(IObjectTracker objectTracker, BaseGeometricRule rule)
        {
            IComplexRule complexRule = rule as IComplexRule;

            if (complexRule != null)
                return new PeristenceEnabledComplexRuleWrapper(objectTracker, complexRule);

            return null;
        }

        /// <summary>
        /// Picks the end of the complex to attach to. Both ends of the new entity are projected
        /// onto the complex's base geometry, and the projection with the smaller absolute offset
        /// gives the closest point. The complex end nearer to that point then decides between start
        /// and end. For example, offsets of 0.2 and 5 pick the start projection; if that lies 1
        /// from the complex start and 40 from its end, the entity is inserted at the start.
        /// </summary>
        public bool InsertAppendEntity(LinearEntity2d thisEntity)
        {
            // Because the targetEntity of the rule could be defined more than by one element, we want to choose the
            // one based on the direction of the added element
            LinearPoint startPoint = this.TargetLinearEntity.BaseGeometry.ProjectPointOnPerpendicular(thisEntity.BaseGeometry.StartPoint.Coordinates);
            LinearPoint endPoint = this.TargetLinearEntity.BaseGeometry.ProjectPointOnPerpendicular(thisEntity.BaseGeometry.EndPoint.Coordinates);
            // Equal offsets choose the start point's projection.
            DPoint3d closestPoint = (Math.Abs(startPoint.Offset) > Math.Abs(endPoint.Offset)) ? endPoint.Coordinates : startPoint.Coordinates;

            bool insertAtStart = false;
            // Equal distances leave insertAtStart false, so the entity is appended at the end.
            if (this.TargetLinearEntity.BaseGeometry.StartPoint.Coordinates.DistanceXY(closestPoint) < this.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates.DistanceXY(closestPoint))
                insertAtStart = true;

            // Each preparatory step returns false on a check-stop interruption, and the insertion
            // is then skipped.
            if (!SwapSnapPointAndReferences(thisEntity, insertAtStart))
                return false;

            if (!ChangeReferenceForTruncatingRule(thisEntity))
                return false;

            // The base overload receives the tracker; the rule is persisted afterwards, and the
            // transaction status decides the result.
            InsertAppendEntity(thisEntity, insertAtStart, m_objectTracker);

            this.PersistChanges(GeometricRule);

            return (this.m_objectTracker.CurrentTransactionState.Status != TransactionStatus.InterruptedByCheckStop);
        }


        #region Private Methods

        /// <summary>
        /// Makes a base entity of this complex be referenced through a single interval. An entity
        /// without intervals gets one, created with null arguments and set to affect geometry. When
        /// the entity then has exactly one interval, its complex entry is repointed to that
        /// interval and the rule is persisted. Sub-lines, entities outside the complex and entities
        /// with two or more intervals are left unchanged.
        /// </summary>
        public void DefineIntervalForElement(LinearEntity2d thisEntity)
        {
            // Not valid for sub-line
            if (thisEntity.BaseLinearEntity2d != null)
                return;

            // We don't want to add interval or rule to an element not part of complex rule
            ComplexRuleEntry testEntry = Accessor.GetComplexRuleEntry(thisEntity);
            if (testEntry == null)
            {
                return;
            }

            if (thisEntity.IntervalsCount == 0)
            {
                IntervalDefinitionRule intervalRule = thisEntity.AddIntervalDefinition(null, null);
                intervalRule.AffectGeometry(true);
                PersistChanges(intervalRule);
            }

            if (thisEntity.IntervalsCount == 1)
            {
                testEntry.SetReference(thisEntity.GetIntervalAt(0));
                this.PersistChanges(GeometricRule);
            }
        }


        /// <summary>
        /// The base helper only collects the rules to delete and to persist; this method applies
        /// them, deletions first. It stops at the first check-stop interruption and leaves the
        /// remaining rules unprocessed.
        /// </summary>
        private bool SwapSnapPointAndReferences(LinearEntity2d thisEntity, bool insertAtStart)
        {
            var rulesToDelete = new List<BaseGeometricRule>();
            var rulesToPersist = new List<BaseGeometricRule>();

            SwapSnapPointAndReferencesForInsert(thisEntity, insertAtStart, true, rulesToDelete, rulesToPersist);

            foreach (var rule in rulesToDelete)
            {
                this.MarkForDeletion(rule);
                this.PersistChanges(rule);
                if(this.m_objectTracker.CurrentTransactionState.Status == TransactionStatus.InterruptedByCheckStop)
                {
                    return false;
                }
            }

            foreach (var rule in rulesToPersist)
            {
                this.PersistChanges(rule);
                if (this.m_objectTracker.CurrentTransactionState.Status == TransactionStatus.InterruptedByCheckStop)
                {
                    return false;
                }
            }

            return true;
        }

        //*******************************************************************************//
        //Everything below is related to both RedefineComplexEntity and TrimComplexEntity//
        //*******************************************************************************//
        private int GetIndex(ComplexRuleEntry entryToSplit, bool startOfEntity, bool cplxIsReverse)
        {
            // Gives the neighbour index on the far side of the break. In a forward complex, the
            // start of the entity gives Index + 1 and the end gives Index - 1; a reverse complex
            // swaps these. For example, forward, end of entity, entry at 4 gives 3.
            if (cplxIsReverse)
                return (!startOfEntity ? entryToSplit.Index + 1 : entryToSplit.Index - 1);

            return (!startOfEntity ? entryToSplit.Index - 1 : entryToSplit.Index + 1);

        }

        /// <summary>
        /// Breaks the complex at the start or end of thisEntity and returns an index that bounds
        /// the range to replace. It returns -1 with circularDependency set when a new snap point
        /// would make the entity depend on the complex's target. It first tries SplitEntry. Failing
        /// that, it finds the complex entry at the point (east) and thisEntity's own entry there
        /// (west), reuses or creates a position rule to anchor the break, and splits the east entry
        /// by intervals.
        /// </summary>
        private int SplitAndCreateBreak(LinearEntity2d thisEntity, bool startOfEntity, bool cplxIsReverse, out bool circularDependency)
        {
            circularDependency = false;

            // work on "east node"
            DPoint3d basePoint = startOfEntity ? thisEntity.BaseGeometry.StartPoint.Coordinates : thisEntity.BaseGeometry.EndPoint.Coordinates;

            // check to see if this entry can be split (entity is only met in complex-AND intelligent)
            // this code can replace Split function on 2 conditions. There is call to SplitComplexEntityIfNecessary at the end of the caller function
            // first condition: replace old the old check on where the split point on the first and last
            // second condition: Get all the path. For path that is not part of any Pnt2dToLinElemPositionRule split the entry. Otherwise intervals
            // in this entity might have been referenced by that rule at different place so we are splitting base entity only
            int retIndex = SplitEntry(thisEntity, startOfEntity);
            // A result above 0 is used directly and shifted by one on the side beyond the break;
            // for example, forward complex, start of entity, 5 gives 6. A result of 0 or less
            // falls through to interval splitting.
            if (retIndex > 0)
            {
                if (cplxIsReverse)
                    return (!startOfEntity ? retIndex + 1 : retIndex);
                else
                    return (!startOfEntity ? retIndex : retIndex + 1);
            }

            // not splitable
            // retrieve markers
            ComplexRuleEntry eastEntry = this.GetLinearEntryFromComplexRuleByPoint(basePoint, false, cplxIsReverse ? !startOfEntity : startOfEntity);

            // Wrapped only when thisEntity's own rule is complex; a null wrapper skips the
            // embedded check and the west lookup.
            ComplexRuleWrapper thisEntityRule = ComplexRuleWrapper.MakeComplexRuleWrapper(thisEntity.GeometricRule);
            // When the entry at the point is a sub-line whose base is already embedded in
            // thisEntity's complex, no new break is made and only the neighbour index is returned.
            if ((eastEntry.LinearEntity2d.BaseLinearEntity2d != null) && (thisEntityRule != null && thisEntityRule.IsLinearEntityEmbedded(eastEntry.LinearEntity2d.BaseLinearEntity2d)))
                return GetIndex(eastEntry, startOfEntity, cplxIsReverse);

            // West is thisEntity's own entry at the same point; it is used below to find or place
            // the snap marker.
            ComplexRuleEntry westEntry = thisEntityRule != null ? thisEntityRule.GetLinearEntryFromComplexRuleByPoint(basePoint, false, false) : null;

            // check for an existing marker to use a position marker
            Pnt2dToLinElemPositionRule markerRule = null;
            // A First marker on thisEntity is reused only for its start, and a Last marker only
            // for its end.
            foreach (Pnt2dToLinElemPositionRule r in thisEntity.GetRuleReferences<Pnt2dToLinElemPositionRule>())
            {
                if ((r.PositionTypeOption.Value == SnapPositionType.First) && startOfEntity)
                {
                    markerRule = r;
                    break;
                }
                else if ((r.PositionTypeOption.Value == SnapPositionType.Last) && !startOfEntity)
                {
                    markerRule = r;
                    break;
                }
            }

            if (markerRule == null && westEntry != null)
            {
                // The west entry's direction maps the side: for a reversed west entry, a First
                // marker serves the end and a Last marker serves the start.
                foreach (Pnt2dToLinElemPositionRule r in (westEntry.LinearEntity2d.BaseLinearEntity2d != null ? westEntry.LinearEntity2d.BaseLinearEntity2d : westEntry.LinearEntity2d).GetRuleReferences<Pnt2dToLinElemPositionRule>())
                {
                    if (r.PositionTypeOption.Value == SnapPositionType.First)
                    {
                        if ((startOfEntity && (int)westEntry.Direction == (int)ComplexRuleEntry.DirectionEnum.Forward) ||
                            (!startOfEntity && westEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse))
                        {
                            markerRule = r;
                            break;
                        }
                    }
                    if (r.PositionTypeOption.Value == SnapPositionType.Last)
                    {
                        if ((!startOfEntity && (int)westEntry.Direction == (int)ComplexRuleEntry.DirectionEnum.Forward) ||
                            (startOfEntity && westEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse))
                        {
                            markerRule = r;
                            break;
                        }
                    }
                }
            }

            // Check if we would be creating a circular reference    
            if ((markerRule == null) && thisEntity.DependsOn(GeometricRule.TargetGeometricEntity))
            {
                // The caller abandons the redefinition when this flag is set.
                circularDependency = true;
                return -1;
            }

            // A new point entry is created at basePoint only when no marker can be reused; it is
            // bound to a new position rule below.
            PointEntry point = (markerRule == null) ? PointEntry.CreateInTwoDSpace(thisEntity.GeometricSpace as TwoDSpace, basePoint) : null;

            List<BaseGeometricRule> rulesToDelete = new List<BaseGeometricRule>();
            // The east entry is split at either the new point or the reused marker's point. Rules
            // made obsolete by the split are collected and deleted right after.
            ComplexRuleEntry retVal = SplitEntryUsingIntervals(eastEntry, (point != null) ? point.PointElement : markerRule.TargetPointEntity2d, rulesToDelete);
            foreach (var rule in rulesToDelete)
            {
                this.MarkForDeletion(rule);
                this.PersistChanges(rule);
            }

            // The new marker is attached to the base of the west entity, or of thisEntity when
            // there is no west entry. First and Last are flipped for a reversed west entry so that
            // the marker names the same physical end. point is non-null here because it is created
            // whenever markerRule is null.
            if (markerRule == null)
            {
                LinearEntity2d targetDevice = thisEntity;
                OptionEntry<SnapPositionType> snapLocation = new OptionEntry<SnapPositionType>(startOfEntity ? SnapPositionType.First : SnapPositionType.Last);
                if (westEntry != null)
                {
                    targetDevice = westEntry.LinearEntity2d;
                    if (westEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
                        snapLocation.Value = snapLocation.Value == SnapPositionType.First ? SnapPositionType.Last : SnapPositionType.First;
                }

                if (targetDevice.BaseLinearEntity2d != null)
                    targetDevice = targetDevice.BaseLinearEntity2d;

                Pnt2dToLinElemPositionRule pnt2dRule = new Pnt2dToLinElemPositionRule(targetDevice.GeometricSpace.GeometricModel.CivilModel, targetDevice, basePoint, snapLocation, 2, point.PointElement, true, true);

                this.PersistChanges(pnt2dRule);
            }
            this.PersistChanges(GeometricRule);

            // When the interval split produced a new entry, the bounding index comes from
            // whichever of the two entries lies beyond the break; otherwise the east entry's
            // neighbour is used.
            if (retVal != eastEntry)
            {
                if (cplxIsReverse)
                    return (!startOfEntity ? retVal.Index : eastEntry.Index);
                else
                    return (!startOfEntity ? eastEntry.Index : retVal.Index);

            }
            return GetIndex(eastEntry, startOfEntity, cplxIsReverse);
        }

        /// <summary>
        /// When thisEntity's rule has this complex as its back or ahead element, that reference is
        /// repointed to the complex entry found at thisEntity's start or end. The base entity of
        /// that entry is used, along with its direction. The method returns true without work when
        /// the entity has no rule, and false when the transaction was interrupted.
        /// </summary>
        private bool ChangeReferenceForTruncatingRule(LinearEntity2d thisEntity)
        {
            LinearEntity2d backElement = null;
            LinearEntity2d aheadElement = null;

            bool isReverse = false;
            if (thisEntity.GeometricRule == null)
                return true;

            IBackElementRule backRule = thisEntity.GeometricRule as IBackElementRule;
            IBackAndAheadElementsRule deflectionRule = thisEntity.GeometricRule as IBackAndAheadElementsRule;
            if ((backRule != null) && (backRule.BackElement == this.TargetLinearEntity))
            {
                ComplexRuleEntry newBack = this.GetLinearEntryFromComplexRuleByPoint(thisEntity.Geometry.StartPoint.Coordinates);
                if (newBack != null)
                {
                    backElement = newBack.LinearEntity2d;
                    isReverse = (newBack.Direction == ComplexRuleEntry.DirectionEnum.Reverse);
                }
            }
            if ((deflectionRule != null) && (deflectionRule.AheadElement == this.TargetLinearEntity))
            {
                ComplexRuleEntry newAhead = this.GetLinearEntryFromComplexRuleByPoint(thisEntity.Geometry.EndPoint.Coordinates);
                if (newAhead != null)
                {
                    aheadElement = newAhead.LinearEntity2d;
                    isReverse = (newAhead.Direction == ComplexRuleEntry.DirectionEnum.Reverse);
                }
            }

            if (backElement != null)
            {
                if (backElement.BaseLinearEntity2d != null)
                    backElement = backElement.BaseLinearEntity2d;

                backElement.Touch();
                backRule.SwapToNewBackReference(m_objectTracker, backElement, isReverse);
            }
            else
                backRule = null;

            if (aheadElement != null)
            {
                if (aheadElement.BaseLinearEntity2d != null)
                    aheadElement = aheadElement.BaseLinearEntity2d;

                aheadElement.Touch();
                deflectionRule.SwapToNewAheadReference(m_objectTracker, aheadElement, isReverse);
            }
            else
                deflectionRule = null;

            // Both variables are casts of the same rule object, so when both swaps happen a single
            // persist call covers them.
            if (backRule != null)
                this.PersistChanges(backRule);
            else if ((deflectionRule != null) && (deflectionRule != backRule))
                this.PersistChanges(deflectionRule);

            return (m_objectTracker.CurrentTransactionState.Status != TransactionStatus.InterruptedByCheckStop);

        }
        #endregion
        #region Public methods
        /// <summary>
        /// Redefines and appends, so thisEntity or its entries take the place of the cut range.
        /// </summary>
        public bool RedefineComplexEntity(LinearEntity2d thisEntity, out ComplexRuleWrapper alternateSectionRule)
        {
            return RedefineComplexEntity(thisEntity, out alternateSectionRule, true);
        }

        /// <summary>
        /// Runs the same redefinition but passes an empty replacement list, so thisEntity is not
        /// added to the complex. Any exception is caught and reported as false.
        /// </summary>
        public bool TrimComplexEntity(LinearEntity2d thisEntity, out ComplexRuleWrapper alternateSectionRule)
        {
            alternateSectionRule = null;
            bool ret = true;
            try
            { 
                ret = RedefineComplexEntity(thisEntity, out alternateSectionRule, false);
            }
            catch
            {
                ret = false;
            }
            return ret;
        }

        /// <summary>
        /// Requires thisEntity to meet the complex tangentially at its start, its end or both;
        /// otherwise it returns false before changing anything. Then, for each tangent end, it
        /// swaps snap points and references and repoints the truncating rule on the first or last
        /// element. It breaks the complex at each tangent end to get the back and ahead indices,
        /// saves the cut range as a partial rule, replaces the range, persists, and deletes
        /// thisEntity when its own entries were copied in.
        /// </summary>
        private bool RedefineComplexEntity(LinearEntity2d thisEntity, out ComplexRuleWrapper alternateSectionRule, bool appendAlternative)
        {
            alternateSectionRule = null;

            // determine whether the element is tangent at its start/end
            bool startPositionLessThanTangentTolerance = false;
            bool endPositionLessThanTangentTolerance = false;
            bool startOfElementTangentToComplex = IsLinearEntityConnectedAndTangentAtStart(thisEntity, ref startPositionLessThanTangentTolerance);
            bool endOfElementTangentToComplex = IsLinearEntityConnectedAndTangentAtEnd(thisEntity, ref endPositionLessThanTangentTolerance);
            if (!startOfElementTangentToComplex && !endOfElementTangentToComplex)
                return false;

            int backIndex = -1;
            int aheadIndex = -1;
            if (startOfElementTangentToComplex)
            {
                if (!SwapSnapPointAndReferences(thisEntity, true))
                    return false;
            }

            if (endOfElementTangentToComplex)
            {
                if (!SwapSnapPointAndReferences(thisEntity, false))
                    return false;
            }

            // The complex is treated as reversed when either tangent check set its tolerance flag.
            // This reverses the index order and the direction given to appended entries.
            bool cplxIsReverse = (startPositionLessThanTangentTolerance || endPositionLessThanTangentTolerance);
            ComplexRuleWrapper thisEntityRule = ComplexRuleWrapper.MakeComplexRuleWrapper(thisEntity.GeometricRule);
            LinearEntity2d nextEntity = thisEntity;
            LinearEntity2d prevEntity = thisEntity;

            if (startOfElementTangentToComplex)
            {
                if (thisEntityRule != null)
                {
                    // When thisEntity is itself complex, the truncating rule is taken from the
                    // base of its first entry at the start and of its last entry at the end.
                    nextEntity = thisEntityRule.GetEntryList()[0].LinearEntity2d;
                    if (nextEntity.BaseLinearEntity2d != null)
                        nextEntity = nextEntity.BaseLinearEntity2d;
                }

                if (!ChangeReferenceForTruncatingRule(nextEntity))
                    return false;
            }

            if (endOfElementTangentToComplex)
            {
                if (thisEntityRule != null)
                {
                    prevEntity = thisEntityRule.GetLinearEntity2dAtIndex(thisEntityRule.GetEntryList().Count - 1);
                    if (prevEntity.BaseLinearEntity2d != null)
                        prevEntity = prevEntity.BaseLinearEntity2d;
                }

                if (!ChangeReferenceForTruncatingRule(prevEntity))
                    return false;
            }

            // In a reverse complex the end is broken first and the indices run high to low. An end
            // without tangent contact defaults to the complex's first or last index. For example,
            // a forward complex of 6 entries, tangent only at the start with a break returning 3,
            // gives back 3 and ahead 5.
            if (cplxIsReverse)
            {
                bool tmp = false;
                if (endOfElementTangentToComplex)
                    aheadIndex = this.SplitAndCreateBreak(thisEntity, false, cplxIsReverse, out tmp);
                else
                    aheadIndex = 0;
                if (tmp)
                    return false;

                if (startOfElementTangentToComplex)
                    backIndex = this.SplitAndCreateBreak(thisEntity, true, cplxIsReverse, out tmp);
                else
                    backIndex = this.GetEntryList().Count - 1;
                if (tmp)
                    return false;
            }
            else
            {
                bool tmp = false;
                if (startOfElementTangentToComplex)
                    backIndex = this.SplitAndCreateBreak(thisEntity, true, cplxIsReverse, out tmp);
                else
                    backIndex = 0;
                if (tmp)
                    return false;

                if (endOfElementTangentToComplex)
                    aheadIndex = this.SplitAndCreateBreak(thisEntity, false, cplxIsReverse, out tmp);
                else
                    aheadIndex = this.GetEntryList().Count - 1;
                if (tmp)
                    return false;
            }

            // The entry(ies) detected will be truncated.  We need to make a Section rule to be able to "leave behind"
            // the original shape of the complex entity.
            if (((!cplxIsReverse) && (backIndex <= aheadIndex)) || ((cplxIsReverse) && (backIndex >= aheadIndex)))
            {
                alternateSectionRule = Accessor.GetPartial(backIndex, aheadIndex);
                if (alternateSectionRule != null)
                {
                    this.PersistChanges(alternateSectionRule.GeometricRule);
                    this.PersistChanges(alternateSectionRule.TargetLinearEntity);
                }
            }

            // organize / add the new complex entries
            List<Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum>> newRefList = new List<Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum>>();
            bool referenceListIncludesThisElement = false;
            // thisEntity goes in as one entry in the complex's direction. When it is itself
            // complex, its entries are copied instead: in reverse order with their directions kept
            // for a forward complex, or in order with flipped directions for a reverse complex.
            if (appendAlternative)
            {
                ComplexRuleEntry.DirectionEnum thisDir = cplxIsReverse ? ComplexRuleEntry.DirectionEnum.Reverse : ComplexRuleEntry.DirectionEnum.Forward;
                ComplexRuleWrapper thisRule = ComplexRuleWrapper.MakeComplexRuleWrapper(thisEntity.GeometricRule);
                if (thisRule == null)
                {
                    newRefList.Add(new Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum>(thisEntity, thisDir));
                }
                else
                {
                    if (thisDir == ComplexRuleEntry.DirectionEnum.Forward)
                    {
                        for (int i = thisRule.GetEntryList().Count - 1; i >= 0; i--)
                        {
                            ComplexRuleEntry entry = thisRule.GetEntryList()[i];
                            newRefList.Add(new Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum>(entry.LinearEntity2d, entry.Direction));
                        }
                    }
                    else
                    {
                        for (int i = 0; i < thisRule.GetEntryList().Count; i++)
                        {
                            ComplexRuleEntry entry = thisRule.GetEntryList()[i];
                            ComplexRuleEntry.DirectionEnum tmpDir = (entry.Direction == ComplexRuleEntry.DirectionEnum.Forward ? ComplexRuleEntry.DirectionEnum.Reverse : ComplexRuleEntry.DirectionEnum.Forward);
                            newRefList.Add(new Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum>(entry.LinearEntity2d, tmpDir));
                        }
                    }
                    // thisEntity's entries now belong to this complex, so thisEntity itself is
                    // deleted below.
                    referenceListIncludesThisElement = true;
                }
            }
            Accessor.UpdateComplexComponentList(m_objectTracker, backIndex, aheadIndex, newRefList, cplxIsReverse);

            // persist the truncated others and the new ones
            this.PersistChanges(GeometricRule);

            // either persist or delete "this" element
            if (referenceListIncludesThisElement)
            {
                this.MarkForDeletion(thisEntity);
                this.PersistChanges(thisEntity);
            }

            // broadcast the "final" removal of any old back/ahead references
            foreach (ComplexRuleEntry entry in this.GetEntryList())
            {
                // Only base entities of sub-line entries are persisted here; entries that
                // reference a base entity directly are covered by the rule persisted above.
                LinearEntity2d entity = entry.LinearEntity2d;
                if (entity.BaseLinearEntity2d != null)
                    this.PersistChanges(entity.BaseLinearEntity2d);
            }

            // Earlier steps return on their own failures; the final result reflects only the
            // transaction status at the end.
            if (CurrentTransactionState.Status == TransactionStatus.InterruptedByCheckStop)
                return false;

            return true;
        }
        #endregion
    }
}
