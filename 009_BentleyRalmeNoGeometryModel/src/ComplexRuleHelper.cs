/*
 * Maintains the ordered entry list of a complex geometric rule, which chains linear entities into
 * one element and gives each entry a Forward or Reverse direction. It deletes vertices, inserts
 * and appends elements, splits entries at points or interval markers, and merges neighbouring
 * intervals of one base entity back into a single interval. Lookups turn points or entities into
 * entries, and they recurse into nested complex rules by following each entity's
 * BaseLinearEntity2d chain and GeometricRule. Editing calls report the rules they touch through
 * caller-supplied modified and deleted lists, and several of them renumber each entry's
 * StoredIndex to match its list position. The class also passes activation state down to nested
 * rules and checks the finished chain for overlaps, logging status on the parent rule.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.DgnPlatformNET;
using System.Data;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Helper for Complex Geometric Rules
    /// </summary>
    public class ComplexRuleHelper
    {
        /// <summary>
        /// The complex rule whose ComplexEntityListAccessor every member reads or edits. The
        /// constructor sets it and nothing in this class changes it afterwards.
        /// </summary>
        private IComplexRule m_parentRule;

        /// <summary>
        /// Activate builds extra helpers through this constructor for nested complex rules, each
        /// one wrapping only the nested rule.
        /// </summary>
        internal ComplexRuleHelper(IComplexRule parentRule)
        {
            m_parentRule = parentRule;
        }

        #region Insert Vertex Methods

        /// <summary>
        /// Rejects a deactivated rule, and rejects a point with no entry near it. The search is
        /// deep, so the entry found may belong to a nested complex. Otherwise the entry itself
        /// decides whether it can be split at that point.
        /// </summary>
        internal bool CheckIfValidForInsertVertex(DPoint3d insertPoint)
        {
            if (m_parentRule.RuleState == RuleState.Deactivate)
                return false;

            ComplexRuleEntry linEntry = GetLinearEntryFromComplexRuleByPoint(insertPoint);
            if (linEntry == null)
                return false;

            return linEntry.CheckIfSplitable();
        }

        /// <summary>
        /// Removes the vertex matching hitPoint in plan and assigns the rebuilt geometry to the
        /// profile entity, then returns true. If two points remain the result is a ProfileLine,
        /// otherwise a ProfileLineString. For example, four vertices minus one gives a three-point
        /// line string, and three minus one gives a single line.
        /// </summary>
        private bool DeleteVertexFromProfileLineString(ProfileEntity profileEntity, List<ComplexRuleEntry> entryList,
            DPoint3d hitPoint, List<object> modifiedRules, List<object> deletedRules, ComplexRuleEntry parentEntry, ComplexRuleEntry previousEntry, ComplexRuleEntry nextEntry)
        {
            // The List constructor copies the vertices, so removing one changes only this list and
            // not the entity's current geometry.
            List<DPoint3d> points = new List<DPoint3d>((profileEntity.BaseGeometry as ProfileLineString).GetVertices());
            bool isStartPoint = false;
            bool isEndPoint = false;
            // Matching compares X and Y only. If no vertex matches, the list stays as it was and
            // the same shape is assigned again.
            DeletePointFromList(points, hitPoint, out isStartPoint, out isEndPoint);
            ProfileElement newProfileElement = null;
            if (points.Count == 2)
            {
                newProfileElement = new ProfileLine(points[0], points[1]);
            }
            else
            {
                newProfileElement = new ProfileLineString(points.ToArray());
            }
            profileEntity.AssignGeometry(newProfileElement);
            return true;
        }

        private void DeletePointFromList(List<DPoint3d> points, DPoint3d hitPoint, out bool isStartPoint, out bool isEndPoint)
        {
            // FindIndex returns the first vertex that is equal in XY, or -1 when none is.
            int indexToRemove = points.FindIndex(p=>p.EqualsXY(hitPoint));

            if (indexToRemove != -1)
            {
                points.RemoveAt(indexToRemove);
                isStartPoint = (indexToRemove == 0 ? true : false);
                isEndPoint = (indexToRemove == points.Count - 1 ? true : false);

            }
            else
            {
                isStartPoint = isEndPoint = false;
            }
        }

        /// <summary>
        /// Finds the direct entry nearest hitPoint and follows it down to its root entity, then
        /// chooses a strategy. A profile line string loses the vertex in place. An entity driven by
        /// a nested complex rule is handled by recursing into that rule's helper. Other entities
        /// are classed as head, tail or interior, and the method then merges two lines, removes a
        /// transition entry, or trims an open end. Returns false when nothing was deleted.
        /// </summary>
        internal bool DeleteVertex(DPoint3d hitPoint, List<object> modifiedRules, List<object> deletedRules, ComplexRuleEntry parentEntry, ComplexRuleEntry previousEntry, ComplexRuleEntry nextEntry)
        {           
            // The caller's neighbours serve as defaults. Later steps may swap them or replace them
            // with neighbours from this rule's own list.
            ComplexRuleEntry backOfClicked = previousEntry;
            ComplexRuleEntry aheadOfClicked = nextEntry;
            LinearEntity2d entityToTest = TargetLinearEntity;
            LinearPoint onTarget = entityToTest.BaseGeometry.ProjectPointOnPerpendicular(hitPoint);
            // deepSearch is false, so only this rule's direct entries are searched. Nested
            // complexes are reached by the recursive call further down.
            ComplexRuleEntry linEntry = GetLinearEntryByPoint(hitPoint, false, false);
            if (linEntry == null)
            {
                return false;
            }
            entityToTest = linEntry.LinearEntity2d;
            // Entries can point to intervals of a base entity. Following BaseLinearEntity2d to its
            // end gives the entity that actually owns the geometry and the rule.
            for (; entityToTest.BaseLinearEntity2d != null; )
            {
                entityToTest = entityToTest.BaseLinearEntity2d;
            }

            // This is a snapshot of the entries whose references are not null. Code below indexes
            // it by entry.Index.
            List<ComplexRuleEntry> entryList = new List<ComplexRuleEntry>(this.GetEntryList());
            
            if (entityToTest.BaseGeometry is ProfileLineString)
            {
                return DeleteVertexFromProfileLineString(entityToTest as ProfileEntity, entryList, hitPoint, modifiedRules, deletedRules, parentEntry, previousEntry, nextEntry);
            }

            if (entityToTest.GeometricRule is IComplexRule)
            {
                IComplexRule complexRule = entityToTest.GeometricRule as IComplexRule;
                // The neighbours of the clicked entry in this list are passed to the nested call
                // as its context.
                backOfClicked = linEntry.Index > 0 ? entryList[linEntry.Index - 1] : null;
                aheadOfClicked = linEntry.Index < entryList.Count - 1 ? entryList[linEntry.Index + 1] : null;
                if (complexRule.ComplexRuleHelper.DeleteVertex(hitPoint, modifiedRules, deletedRules, linEntry, backOfClicked, aheadOfClicked))
                {
                    // If a nested LinearComplex has only one entry after the deletion, it wraps a
                    // single element and is dissolved.
                    if (entityToTest.BaseGeometry is LinearComplex && complexRule.ComplexEntityListAccessor.Count == 1)
                    {
                        ComplexRuleEntry newCompRule = complexRule.ComplexEntityListAccessor[0] as ComplexRuleEntry;
                        // When the surviving inner entry is Reverse, the outer entry's direction
                        // is flipped: Reverse becomes Forward and Forward becomes Reverse. This
                        // keeps the overall direction of travel unchanged. An inner Forward entry
                        // leaves the outer direction as it is.
                        if (newCompRule.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
                        {
                            if (linEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
                            {
                                linEntry.Direction = ComplexRuleEntry.DirectionEnum.Forward;
                            }
                            else
                            {
                                linEntry.Direction = newCompRule.Direction;
                            }
                        }
                        // Gets the root entity of the single remaining component. Its rule will
                        // take over from the dissolved complex rule.
                        LinearEntity2d target = complexRule.ComplexRuleHelper.GetLinearEntity2dAt(0);
                        for (; target.BaseLinearEntity2d != null; )
                        {
                            target = target.BaseLinearEntity2d;
                        }
                        // The nested complex rule moves from the modified list to the deleted
                        // list. The component's rule becomes owner of the complex's old target
                        // entity through SetTargetEntity, and the component's own root entity is
                        // queued for deletion.
                        if (modifiedRules.Contains(complexRule))
                            modifiedRules.Remove(complexRule);
                        deletedRules.Add(complexRule);
                        modifiedRules.Add(target.GeometricRule);
                        (target.GeometricRule as BaseLinearEntity2dRule).ChangeTargetEntityOwnedStatus(true);
                        (target.GeometricRule as BaseLinearEntity2dRule).SetTargetEntity(complexRule.TargetLinearEntity, true);
                        deletedRules.Add(target);
                    }
                    return true;
                }
                else
                {
                    return false;
                }
            }
            // Head and tail are first set by position in this list. The steps below narrow them
            // down by which end of the root geometry the hit is nearer to.
            bool isTailMember = linEntry.Index == entryList.Count - 1;
            bool isHeadMember = linEntry.Index == 0;
            // A complex with a single entry has no inner vertex to remove.
            if (isHeadMember && isTailMember)
            {
                return false;
            }


            if (isTailMember)
            {
                // A Forward tail stays the tail only if the hit is nearer the entity's end point.
                // For example, with start 95 away and end 5 away, 95 > 5 holds and the entry is
                // still the tail. For a Reverse entry the comparison is flipped, because the
                // entity's start is then the far end of the chain.
                if (linEntry.Direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    isTailMember = entityToTest.BaseGeometry.StartPoint.Coordinates.DistanceXY(hitPoint) > entityToTest.BaseGeometry.EndPoint.Coordinates.DistanceXY(hitPoint);
                }
                else
                {
                    isTailMember = entityToTest.BaseGeometry.StartPoint.Coordinates.DistanceXY(hitPoint) < entityToTest.BaseGeometry.EndPoint.Coordinates.DistanceXY(hitPoint);
                }
            }

            // A head works the same way: it stays the head only if the hit is nearer the end where
            // the chain begins, which is the start for Forward entries and the end for Reverse
            // ones.
            if (isHeadMember)
            {
                if (linEntry.Direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    isHeadMember = entityToTest.BaseGeometry.StartPoint.Coordinates.DistanceXY(hitPoint) < entityToTest.BaseGeometry.EndPoint.Coordinates.DistanceXY(hitPoint);
                }
                else
                {
                    isHeadMember = entityToTest.BaseGeometry.StartPoint.Coordinates.DistanceXY(hitPoint) > entityToTest.BaseGeometry.EndPoint.Coordinates.DistanceXY(hitPoint);
                }
            }

            // A hit on the inner end of the first entry is the vertex shared with the second
            // entry. The second entry becomes the one to process, and the first becomes its back
            // neighbour below.
            if (!isHeadMember && linEntry.Index == 0)
            {
                linEntry = entryList[linEntry.Index + 1];
            }

            bool isConnectedAtEndPoint = false;
            // If the parent entry and this entry run in different directions, the caller's back
            // and ahead neighbours are swapped so they follow this rule's direction.
            if (parentEntry != null && parentEntry.Direction != linEntry.Direction)
            {
                ComplexRuleEntry temp = backOfClicked;
                backOfClicked = aheadOfClicked;
                aheadOfClicked = temp;
            }
            // A tail vertex under a parent that runs in Reverse is only allowed when nothing lies
            // ahead. It is then marked as joined at the end point, and that mark lets the end
            // handler merge lines instead of only trimming.
            if (isTailMember && parentEntry != null && parentEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
            {
                if (aheadOfClicked != null)
                    return false;
                isConnectedAtEndPoint = true;
            }
            else if (linEntry.Index > 0)
            {
                backOfClicked = entryList[linEntry.Index - 1];
            }

            // A head vertex inside a nested complex that has a back neighbour in the parent is
            // shared with that neighbour, so it is refused.
            if (isHeadMember && parentEntry != null && backOfClicked != null)
            {
                return false;
            }

            // The ahead neighbour comes from this rule's list whenever there is a next entry.
            if (linEntry.Index < entryList.Count - 1)
            {
                aheadOfClicked = entryList[linEntry.Index + 1];
            }
            // Line and ProfileLine segments go through the end and merge logic. Any other geometry
            // counts as a transition, and its whole entry is removed.
            if (entityToTest.BaseGeometry is Line || entityToTest.BaseGeometry is ProfileLine)
            {
                if (isHeadMember)
                {
                    return DeleteVertexWithTransitionEnd(true, isConnectedAtEndPoint, linEntry, backOfClicked, aheadOfClicked, modifiedRules, deletedRules);
                }

                if (isTailMember)
                {
                    return DeleteVertexWithTransitionEnd(false, isConnectedAtEndPoint, linEntry, backOfClicked, aheadOfClicked, modifiedRules, deletedRules);
                }
                // For an inner vertex on a line, two lines in a row are merged into one. If the
                // back neighbour is not a line, that neighbour is treated as a transition and
                // removed.
                if (backOfClicked != null)
                {
                    LinearEntity2d target = GetRootSingleLinearEntity(backOfClicked, false);

                    if (target.BaseGeometry is Line || target.BaseGeometry is ProfileLine)
                    {
                        return DeleteVertexWithoutTransition(linEntry, backOfClicked, modifiedRules, deletedRules);
                    }
                    else
                    {
                        return DeleteVertexWithTransition(backOfClicked, modifiedRules, deletedRules);
                    }
                }
            }
            else
            {
                return DeleteVertexWithTransition(linEntry, modifiedRules, deletedRules);
            }
            
            // Reached for an inner vertex on a line that has no back neighbour.
            return false;
        }

        /// <summary>
        /// Merges entryToDelete into previousEntry, but only when the two facing ends are lines.
        /// Those ends are the last leaf of the previous entry and the first leaf of the deleted
        /// entry, both found down through nested complexes. Merge gets the target's 2D space and
        /// adds what it changes to the two lists.
        /// </summary>
        private bool DeleteVertexWithoutTransition(ComplexRuleEntry entryToDelete, ComplexRuleEntry previousEntry, List<object> modifiedRules, List<object> deletedRules)
        {

            ComplexRuleEntry leafPrev = GetLeafComplexEntityAtEnd(previousEntry);
            ComplexRuleEntry.DirectionEnum deffPrevious = previousEntry.Direction;
            LinearEntity2d prevTarget = GetRootSingleLinearEntity(leafPrev, false);

            if (!(prevTarget.BaseGeometry is Line || prevTarget.BaseGeometry is ProfileLine))
            {
                return false;
            }

            ComplexRuleEntry leafComplexToDelete = GetLeafComplexEntityAtStart(entryToDelete);
            ComplexRuleEntry.DirectionEnum deffToDelete = entryToDelete.Direction;
            LinearEntity2d deffTarget = GetRootSingleLinearEntity(leafComplexToDelete, true);
            if (!(deffTarget.BaseGeometry is Line || deffTarget.BaseGeometry is ProfileLine))
            {
                return false;
            }

            return previousEntry.Merge(entryToDelete, this.TargetTwoDSpace, modifiedRules, deletedRules);
        }

        /// <summary>
        /// Removes a whole entry from the rule that owns it, which can be a nested complex found
        /// through GetRule. That rule is queued as modified. The entry's root entity and its rule,
        /// if it has one, are queued as deleted. Fails if the owner is not a complex rule or is
        /// deactivated.
        /// </summary>
        private bool DeleteVertexWithTransition(ComplexRuleEntry entryToDelete, List<object> modifiedRules, List<object> deletedRules)
        {
            LinearEntity2d deffTarget = GetRootSingleLinearEntity(entryToDelete, true);
            IComplexRule rule = entryToDelete.GetRule() as IComplexRule;
            if (rule == null)
            {
                return false;
            }
            if (rule.RuleState == RuleState.Deactivate)
            {
                return false;
            }
            // RemoveLinearEntity2d also renumbers the owner's remaining entries, so later indexes
            // stay consistent.
            rule.ComplexRuleHelper.RemoveLinearEntity2d(entryToDelete.Index);
            modifiedRules.Add(rule);
            if (deffTarget.GeometricRule != null)
            {
                deletedRules.Add(deffTarget.GeometricRule);
            }
            deletedRules.Add(deffTarget);
            return true;
        }

        /// <summary>
        /// Handles a vertex at an outer end of the chain, with start true for the head. If there is
        /// only an ahead neighbour driven by a TransitionRule, that neighbour is removed. If there
        /// is a back neighbour, a transition there is removed, or lines are merged when the vertex
        /// is at the start or marked as joined at the end point. Finally an entry at an open end is
        /// dropped. On success the parent rule is always in modifiedRules.
        /// </summary>
        private bool DeleteVertexWithTransitionEnd(bool start, bool isEmbedded, ComplexRuleEntry deletedEntry, ComplexRuleEntry backEntry, ComplexRuleEntry aheadEntry, List<object> modifiedRules, List<object> deletedRules)
        {
            if (this.m_parentRule.RuleState == RuleState.Deactivate)
                return false;
            // Root of the entity being deleted, taken at the end that is being trimmed.
            LinearEntity2d target = this.GetRootSingleLinearEntity(deletedEntry, start);

            // No back neighbour but an ahead one: the vertex is where the chain begins.
            if (aheadEntry != null && backEntry == null)
            {
                LinearEntity2d target1 = this.GetRootSingleLinearEntity(aheadEntry, start);
                if (target1 == null)
                {
                    return false;
                }
                if (target1.GeometricRule != null)
                {
                    // Only neighbours driven by a TransitionRule are removed here. A neighbour
                    // with any other rule is left as it is.
                    if (target1.GeometricRule is TransitionRule)
                    {
                        IComplexRule r = aheadEntry.GetRule() as IComplexRule;
                        if (this.DeleteVertexWithTransition(aheadEntry, modifiedRules, deletedRules))
                        {
                            modifiedRules.Add(r);
                        }
                        else
                        {
                            return false;
                        }
                    }
                }
            }
            else if (backEntry != null)
            {
                // Like the deleted entity, the back neighbour is resolved at the same end flag.
                LinearEntity2d back = this.GetRootSingleLinearEntity(backEntry, start);
                if (back == null)
                {
                    return false;
                }
                if (back.GeometricRule != null && back.GeometricRule is TransitionRule)
                {
                    IComplexRule r = backEntry.GetRule() as IComplexRule;
                    if (this.DeleteVertexWithTransition(backEntry, modifiedRules, deletedRules))
                    {
                        modifiedRules.Add(r);
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (start || isEmbedded)
                {
                    // The back neighbour is not a transition. A head vertex, or a vertex marked as
                    // joined at the end point, merges the two entries and returns straight away.
                    return DeleteVertexWithoutTransition(deletedEntry, backEntry, modifiedRules, deletedRules);
                }
            }
            // The entry itself is dropped only at an open end: the start with nothing behind it,
            // or the end with nothing ahead. For example, with three entries and a head vertex
            // that has no back neighbour, entry 0 is removed and the other two are renumbered 0
            // and 1.
            if ((backEntry == null && start) || (aheadEntry == null && !start))
            {
                this.RemoveLinearEntity2d(deletedEntry.Index);
            }

            // The check stops the parent rule from being added twice when a step above already
            // queued it.
            if (!modifiedRules.Contains(m_parentRule))
                modifiedRules.Add(m_parentRule);
            return true;
        }

        internal int LinearEntity2dCount
        {
            // Counts every accessor member, including entries with no referenced object, which
            // GetEntries skips.
            get { return m_parentRule.ComplexEntityListAccessor.Count; }
        }

        /// <summary>
        /// Returns null for an out-of-range index. It also returns null when the referenced object
        /// is not a LinearEntity2d.
        /// </summary>
        internal LinearEntity2d GetLinearEntity2dAt(int index)
        {
            if (index >= 0 && index < m_parentRule.ComplexEntityListAccessor.Count)
            {
                return (((ComplexRuleEntry)m_parentRule.ComplexEntityListAccessor[index]).ReferencedObject as LinearEntity2d);
            }
            return null;
        }

        /// <summary>
        /// Delegates to the parent rule and returns the entry it created at that position.
        /// </summary>
        internal ComplexRuleEntry InsertLinearEntity2d(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            return m_parentRule.InsertLinearEntity(index, entity, direction);

        }

        /// <summary>
        /// Delegates to the parent rule, which adds the entity after the existing entries.
        /// </summary>
        internal ComplexRuleEntry AddLinearEntity2d(LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            return m_parentRule.AddLinearEntity(entity, direction);
        }

        /// <summary>
        /// After removal, entries whose Index is at or after the removed position get StoredIndex
        /// values counting up from that position, in list order. For example, removing position 1
        /// from four entries gives the entries that were at 2 and 3 the values 1 and 2.
        /// </summary>
        internal void RemoveLinearEntity2d(int index)
        {
            m_parentRule.ComplexEntityListAccessor.RemoveAt(index);
            int singleRemovedIndex = index;
            foreach (ComplexRuleEntry entry in GetEntries())
            {
                if (entry.Index >= index)
                {
                    entry.StoredIndex = singleRemovedIndex;
                    singleRemovedIndex++;
                }
            }
            
        }

        /// <summary>
        /// Renumbers every member from 0 in list order, including entries with no reference, so
        /// StoredIndex matches accessor positions.
        /// </summary>
        internal void UpdateEntries()
        {
            int index = 0;
            foreach(BaseRuleInterest ruleInterest in m_parentRule.ComplexEntityListAccessor.Members)
            {
                ComplexRuleEntry entry = (ComplexRuleEntry)ruleInterest;
                entry.StoredIndex = index;
                index++;
            }
        }

        /// <summary>
        /// Two entities count as contiguous only if both are intervals of the same base entity and
        /// that base reports them as adjoining in the given direction. Whole elements never merge.
        /// </summary>
        private bool AreContiguousIntervals(LinearEntity2d lin1, LinearEntity2d lin2, bool reverse)
        {
            if(lin1.BaseLinearEntity2d == null || lin2.BaseLinearEntity2d == null)
            {
                return false;
            }

            if(lin1.BaseLinearEntity2d != lin2.BaseLinearEntity2d)
            {
                return false;
            }

            return lin1.BaseLinearEntity2d.AreContiguous(lin1, lin2, reverse);

        }

        /// <summary>
        /// Checks direct entries only. An entry counts if its entity, or that entity's base, is
        /// driven by a complex rule. It goes through the parent rule's ComplexRuleHelper rather
        /// than this instance, but both read the same rule.
        /// </summary>
        internal bool ContainsNestedComplex()
        {
            foreach (ComplexRuleEntry entry in m_parentRule.ComplexRuleHelper.GetEntryList())
            {
                IComplexRule iComplexRule = entry.LinearEntity2d.GeometricRule as IComplexRule;
                if (iComplexRule == null && entry.LinearEntity2d.BaseLinearEntity2d != null)
                    iComplexRule = entry.LinearEntity2d.BaseLinearEntity2d.GeometricRule as IComplexRule;
                if (iComplexRule != null)
                {
                    return true;
                }
            }
            return false;

        }

        /// <summary>
        /// A run of list positions whose entries are intervals next to each other on one base,
        /// together with the direction of the run's first entry.
        /// </summary>
        class IntervalSequence
        {
            public ComplexRuleEntry.DirectionEnum Direction { get; private set; }
            public List<int> ListOfIntervals = new List<int>();
            public IntervalSequence(ComplexRuleEntry.DirectionEnum diretion)
            {
                this.Direction = diretion;
                
            }
        }

        /// <summary>
        /// Merges runs of contiguous intervals. The first pass starts a new group whenever an entry
        /// does not adjoin the one before it. The second pass replaces each group of two or more
        /// with one interval taken from the base. For example, entries [A1, A2, B], where A1 and A2
        /// are neighbouring intervals of A, form groups {0,1} and {2}. Positions 1 and 0 are
        /// removed and a single A interval is inserted at 0, leaving [A, B].
        /// </summary>
        private void MergeIntervals(IObjectTracker objectTracker)
        {
 
            List<IntervalSequence> tagOnTagOffGroups = new List<IntervalSequence>();
            ComplexRuleEntry prevEntry = null;
            for (int index = 0; index < m_parentRule.ComplexEntityListAccessor.Count; index++)
            {
                ComplexRuleEntry currentEntry = m_parentRule.ComplexEntityListAccessor[index] as ComplexRuleEntry;
                if (prevEntry != null)
                {
                    // Contiguity is checked in the current entry's direction, so reversed
                    // neighbours are compared from the other end.
                    bool isContiguous = AreContiguousIntervals(prevEntry.LinearEntity2d, currentEntry.LinearEntity2d,
                    currentEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse);
                    if (!isContiguous)
                    {
                        // A new group takes the direction of its first entry. Later members join
                        // on contiguity alone.
                        tagOnTagOffGroups.Add(new IntervalSequence(currentEntry.Direction));
                    }
                }
                else
                {
                    tagOnTagOffGroups.Add(new IntervalSequence(currentEntry.Direction));
                }
                tagOnTagOffGroups[tagOnTagOffGroups.Count - 1].ListOfIntervals.Add(index);
                prevEntry = currentEntry;
            }
            // Groups are handled from last to first so that removals do not shift the positions of
            // groups not yet handled.
            for (int i = tagOnTagOffGroups.Count - 1; i >= 0; i--)
            {
                //if contiguous intervals merge
                IntervalSequence indexList = tagOnTagOffGroups[i];
                if (indexList.ListOfIntervals.Count > 1)
                {
                    int index1 = indexList.ListOfIntervals[0];
                    int index2 = indexList.ListOfIntervals[indexList.ListOfIntervals.Count - 1];
                    ComplexRuleEntry entry1 = m_parentRule.ComplexEntityListAccessor[index1] as ComplexRuleEntry;
                    ComplexRuleEntry entry2 = m_parentRule.ComplexEntityListAccessor[index2] as ComplexRuleEntry;
                    // In a Forward group the span runs from the first entry's TagOn to the last
                    // entry's TagOff. A Reverse group lists its intervals backwards, so these ends
                    // are swapped.
                    int tagOn = indexList.Direction == ComplexRuleEntry.DirectionEnum.Forward ? entry1.LinearEntity2d.TagOn : entry2.LinearEntity2d.TagOn;
                    int tagOff = indexList.Direction == ComplexRuleEntry.DirectionEnum.Forward ? entry2.LinearEntity2d.TagOff : entry1.LinearEntity2d.TagOff;

                    LinearEntity2d newEntity = entry1.LinearEntity2d.BaseLinearEntity2d.GetIntervalBetweenTags(tagOn, tagOff);
                    // Removes from the highest position down so the lower positions stay valid
                    // during the loop.
                    for (int indexToDelete = index2; indexToDelete >= index1; indexToDelete--)
                    {

                        m_parentRule.ComplexEntityListAccessor.RemoveAt(indexToDelete);
                    }
                    // Changes to the base entity are saved before the merged interval is inserted.
                    // A New merged interval is then set to Valid so it is not treated as unsaved.
                    objectTracker.PersistChanges(entry1.LinearEntity2d.BaseLinearEntity2d);
                    newEntity.State = newEntity.State == State.New ? State.Valid : newEntity.State;
                    InsertLinearEntity2d(index1, newEntity, indexList.Direction);

                }
            }
            // Insertions and removals above leave StoredIndex values out of date, so all entries
            // are renumbered here.
            UpdateEntries();

        }

        /// <summary>
        /// Adds thisEntity at the start or end of the chain, then saves it and merges intervals.
        /// The direction is chosen so the entity touches the chain's open end. For example, when
        /// appending to a target that ends at (100,0), an entity running from (200,0) to (101,0)
        /// has its end nearer, so it is stored as Reverse and travelled from 101 towards 200.
        /// </summary>
        internal void InsertAppendEntity(LinearEntity2d thisEntity, bool insertAtBeginning, IObjectTracker objectTracker)
        {
            ComplexRuleEntry.DirectionEnum thisDirection = ComplexRuleEntry.DirectionEnum.Forward;
            DPoint3d thisStartPoint = thisEntity.BaseGeometry.StartPoint.Coordinates; 
            DPoint3d thisEndPoint = thisEntity.BaseGeometry.EndPoint.Coordinates;
            if (insertAtBeginning)
            {
                // At the start, if the entity's own start lies nearer the chain's start, it has to
                // be travelled backwards so that it ends there.
                if(TargetLinearEntity.BaseGeometry.StartPoint.Coordinates.DistanceXY(thisStartPoint) < TargetLinearEntity.BaseGeometry.StartPoint.Coordinates.DistanceXY(thisEndPoint))
                {
                    thisDirection = ComplexRuleEntry.DirectionEnum.Reverse;
                }
            }
            else
            {
                if (TargetLinearEntity.BaseGeometry.EndPoint.Coordinates.DistanceXY(thisEndPoint) < TargetLinearEntity.BaseGeometry.EndPoint.Coordinates.DistanceXY(thisStartPoint))
                {
                    thisDirection = ComplexRuleEntry.DirectionEnum.Reverse;
                }
            }
            if (insertAtBeginning)
            {
                InsertLinearEntity2d(0, thisEntity, thisDirection);

            }
            else
            {
                AddLinearEntity2d(thisEntity, thisDirection);
            }

            // The entity is saved before MergeIntervals, which may replace it and its neighbours
            // with one interval of a shared base.
            objectTracker.PersistChanges(thisEntity);
            
            MergeIntervals(objectTracker);     
        }

        /// <summary>
        /// Puts toInsertElement between the entries that hold backElement and aheadElement. When an
        /// interval marker is given, each of those entries is first narrowed to the interval that
        /// its tag names. Both entries must belong to the same complex rule. If the ahead entry
        /// comes before the back entry, the chain runs opposite to the elements, so the new element
        /// goes in at the back entry's position as Reverse. Otherwise it goes in at the ahead
        /// entry's position as Forward.
        /// </summary>
        internal bool InsertLinearElement(LinearEntity2d backElement, int intervalMarkerBack, LinearEntity2d toInsertElement, LinearEntity2d aheadElement, int intervalMarkerAhead)
        {
            List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>();
            LinearEntity2d actualBackElement = null;
            LinearEntity2d actualAheadElement = null;
            ComplexRuleEntry backTarget = null;
            ComplexRuleEntry aheadTarget = null;
            // Both lookups also accept intervals of an entry's base entity, see
            // GetEntryByLinearEntity.
            backTarget = GetEntryByLinearEntity(backElement);
            aheadTarget = GetEntryByLinearEntity(aheadElement);
            if (backTarget == null || aheadTarget == null)
            {
                return false;
            }

            ComplexRuleEntry.DirectionEnum newDirectionOldBackElement = ComplexRuleEntry.DirectionEnum.Forward;
            ComplexRuleEntry.DirectionEnum newDirectionOldAheadElement = ComplexRuleEntry.DirectionEnum.Forward;
            // A marker of 0 means no narrowing. A tag that cannot be resolved falls back to
            // interval 0. The entry's current direction is kept only when narrowing happens;
            // otherwise the direction passed on stays Forward.
            if (intervalMarkerBack != 0 && backElement != null && backElement.IntervalsCount > 0)
            {
                int backIntervalIndex = 0;
                IntervalMarker backIntervalToken = null;
                if (backElement.IntervalDefinition != null)
                {
                    backIntervalToken = backElement.IntervalDefinition.GetIntervalMarkerByTag(intervalMarkerBack);
                }
                if (backIntervalToken != null)
                {
                    backIntervalIndex = backIntervalToken.IntervalIndex;
                }
                actualBackElement = backElement.GetIntervalAt(backIntervalIndex);
                newDirectionOldBackElement = backTarget.Direction;
            }
            if (actualBackElement == null)
            {
                actualBackElement = backElement;
            }

            if (intervalMarkerAhead != 0 && aheadElement != null && aheadElement.IntervalsCount > 0)
            {
                int aheadIntervalIndex = 0;
                IntervalMarker aheadIntervalToken = null;
                if (aheadElement.IntervalDefinition != null)
                {
                    aheadIntervalToken = aheadElement.IntervalDefinition.GetIntervalMarkerByTag(intervalMarkerAhead);
                }
                if (aheadIntervalToken != null)
                {
                    aheadIntervalIndex = aheadIntervalToken.IntervalIndex;
                }
                actualAheadElement = aheadElement.GetIntervalAt(aheadIntervalIndex);
                newDirectionOldAheadElement = aheadTarget.Direction;
            }
            if (actualAheadElement == null)
            {
                actualAheadElement = aheadElement;
            }

            IComplexRule backRule = backTarget.GetRule() as IComplexRule;
            if (backRule == null)
            {
                return false;
            }

            IComplexRule aheadRule = aheadTarget.GetRule() as IComplexRule;
            if (aheadRule == null)
            {
                return false;
            }

            // The two neighbours must share one owning complex rule. Otherwise the insert is
            // refused and nothing is changed.
            if (!aheadRule.Equals(backRule))
            {
                return false;
            }

            // Each neighbour entry now refers to its narrowed element, which is marked
            // Construction. The entity it referred to before keeps its geometry class.
            SetLinearEntityNoReplacementChange(backTarget.Index, actualBackElement, newDirectionOldBackElement);
            SetLinearEntityNoReplacementChange(aheadTarget.Index, actualAheadElement, newDirectionOldAheadElement);
            
            if (aheadTarget.Index < backTarget.Index)
            {
                InsertLinearEntity2d(backTarget.Index, toInsertElement, ComplexRuleEntry.DirectionEnum.Reverse);
            }
            else
            {
                InsertLinearEntity2d(aheadTarget.Index, toInsertElement, ComplexRuleEntry.DirectionEnum.Forward);
            }

            return true;
        }

        #endregion
        #region Helper Methods

        /// <summary>
        /// Same bounds check as GetLinearEntity2dAt, but reads the entry's LinearEntity2d property
        /// instead of casting ReferencedObject.
        /// </summary>
        internal LinearEntity2d GetLinearEntity2dAtIndex(int index)
        {
            if (index >= 0 && index < m_parentRule.ComplexEntityListAccessor.Count)
            {
                return (m_parentRule.ComplexEntityListAccessor[index] as ComplexRuleEntry).LinearEntity2d;
            }
            return null;
        }

        /// <summary>
        /// Returns the first entry that refers to the entity itself, to its base entity, or to
        /// another interval of that same base. An interval of a base that is present in the list
        /// therefore resolves to that base's entry.
        /// </summary>
        internal ComplexRuleEntry GetEntryByLinearEntity(LinearEntity2d linearEntity)
        {
            LinearEntity2d parentLinearEntity = linearEntity.BaseLinearEntity2d == null ? linearEntity : linearEntity.BaseLinearEntity2d;
            foreach (ComplexRuleEntry currentEntry in GetEntries())
            {
                if (currentEntry.LinearEntity2d == linearEntity || currentEntry.LinearEntity2d == parentLinearEntity)
                {
                    return currentEntry;
                }
                // Check for interval too, since this could be an interval belonging to the model
                if (currentEntry.LinearEntity2d.BaseLinearEntity2d != null && currentEntry.LinearEntity2d.BaseLinearEntity2d == parentLinearEntity )
                {
                    return currentEntry;
                }
            }
            return null;
        }

        /// <summary>
        /// Builds a list from the lazy sequence so callers can index it and edit the accessor
        /// without breaking an active enumeration.
        /// </summary>
        internal IList<ComplexRuleEntry> GetEntryList()
        {
            return new List<ComplexRuleEntry>(GetEntries());
        }

        /// <summary>
        /// A lazy iterator over the live Members that skips entries whose ReferencedObject is null.
        /// Positions in its output can therefore differ from accessor positions.
        /// </summary>
        public IEnumerable<ComplexRuleEntry> GetEntries()
        {
            foreach (ComplexRuleEntry entry in m_parentRule.ComplexEntityListAccessor.Members)
            {
                if (entry.ReferencedObject != null)
                    yield return entry;
            }
        }
        /// <summary>
        /// Indicates if a Complex Rule is a PI based combination
        /// </summary>
        /// <remarks>A PI based combination is characterstic by having line elements residing between line elements</remarks>
        public bool IsPIBased
        {
            // Only even positions are checked. Each one must be a whole Line or ProfileLine, not
            // an interval, and its end must coincide with the start of the element two positions
            // later. Odd positions are not inspected. For example, in [L0, c, L2, c, L4], L0 must
            // end where L2 starts and L2 must end where L4 starts.
            get
            {
                List<ComplexRuleEntry> entryList = new List<ComplexRuleEntry>(GetEntries());
                for (int index = 0; index < entryList.Count; index++)
                {
                    if (index % 2 == 0)
                    {
                        LinearEntity2d lin = entryList[index].LinearEntity2d;
                        if (!(lin.Geometry is Line || lin.Geometry is ProfileLine))
                        {
                            return false;
                        }
                        if (lin.BaseLinearEntity2d != null)
                        {
                            return false;
                        }
                        if (index < entryList.Count - 2)
                        {
                            LinearEntity2d nextLin = entryList[index + 2].LinearEntity2d;
                            if (!ComparisonHelpers.PointsNearEqual(lin.BaseGeometry.EndPoint.Coordinates, nextLin.BaseGeometry.StartPoint.Coordinates))
                            {
                                return false;
                            }
                        }

                    }
                }
                return true;
            }
        }
        /// <summary>
        /// Indicates if all the component line elements is driven by a geometric rule
        /// </summary>
        public bool AreAllComponentsRuled
        {
            // Intervals are checked through their base entity. The property returns true when
            // there are no entries.
            get
            {
                foreach (ComplexRuleEntry entry in GetEntries())
                {
                    LinearEntity2d lin = entry.LinearEntity2d;
                    if (lin.BaseLinearEntity2d != null)
                        lin = lin.BaseLinearEntity2d;
                    if (!lin.IsAffectedByAnyRule)
                    {
                        return false;
                    }
                }
                return true;
            }
        }

        /// <summary>
        /// Deep, flattened and in forward order, filtered against the geometry of the parent rule's
        /// target.
        /// </summary>
        internal IList<ComplexRuleEntry> GetNestedEntryList()
        {
            return new List<ComplexRuleEntry>(GetNestedEntries(ComplexRuleEntry.DirectionEnum.Forward, m_parentRule.TargetLinearEntity.Geometry));
            
        }

        /// <summary>
        /// Flattens nested complexes recursively. An entry driven by a complex rule, directly or
        /// through its base, is expanded into its children in that entry's direction. Any other
        /// entry is returned only if one of its ends lies on testGeometry. The Reverse branch walks
        /// the accessor members from last to first.
        /// </summary>
        internal IEnumerable<ComplexRuleEntry> GetNestedEntries(ComplexRuleEntry.DirectionEnum direction, LinearElement testGeometry)
        {
            if (direction == ComplexRuleEntry.DirectionEnum.Forward)
            {
                foreach (ComplexRuleEntry entry in GetEntries())
                {
                    IComplexRule iComplexRule = entry.LinearEntity2d.GeometricRule as IComplexRule;
                    if (iComplexRule == null && entry.LinearEntity2d.BaseLinearEntity2d != null)
                        iComplexRule = entry.LinearEntity2d.BaseLinearEntity2d.GeometricRule as IComplexRule;
                    if (iComplexRule != null)
                    {
                        foreach (ComplexRuleEntry linearEntry in iComplexRule.ComplexRuleHelper.GetNestedEntries(entry.Direction, testGeometry))
                        {
                            yield return linearEntry;
                        }

                    }
                    else
                    {
                        if (PartOfGeometryIsPartOf(entry.LinearEntity2d.Geometry, testGeometry))
                        {
                            yield return entry;
                        }
                    }

                }
            }
            else
            {
                for (int index = m_parentRule.ComplexEntityListAccessor.Count - 1; index >= 0; index--)
                {
                    ComplexRuleEntry entry = m_parentRule.ComplexEntityListAccessor[index] as ComplexRuleEntry;
                    IComplexRule iComplexRule = entry.LinearEntity2d.GeometricRule as IComplexRule;
                    if (iComplexRule == null && entry.LinearEntity2d.BaseLinearEntity2d != null)
                        iComplexRule = entry.LinearEntity2d.BaseLinearEntity2d.GeometricRule as IComplexRule;
                    if (iComplexRule != null)
                    {
                        foreach (ComplexRuleEntry linearEntry in iComplexRule.ComplexRuleHelper.GetNestedEntries(entry.Direction, testGeometry))
                        {
                            yield return linearEntry;
                        }

                    }
                    else
                    {
                        if (PartOfGeometryIsPartOf(entry.LinearEntity2d.Geometry, testGeometry))
                        {
                            yield return entry;
                        }
                    }

                }

            }

        }

        /// <summary>
        /// Returns the first flattened entry for which IsEndedByPoints holds for the two points, or
        /// null.
        /// </summary>
        internal ComplexRuleEntry GetEntryByEndPoints(DPoint3d startPnt, DPoint3d endPnt)
        {
            foreach (ComplexRuleEntry entry in GetNestedEntries(ComplexRuleEntry.DirectionEnum.Forward, TargetLinearEntity.Geometry))
            {
                if (entry.IsEndedByPoints(startPnt, endPnt))
                {
                    return entry;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first flattened entry whose start or end is close to pnt, in forward order.
        /// </summary>
        internal ComplexRuleEntry GetEntryByStartOrEndPoint(DPoint3d pnt)
        {
            foreach (ComplexRuleEntry entry in GetNestedEntries(ComplexRuleEntry.DirectionEnum.Forward, TargetLinearEntity.Geometry))
            {
                if (ComparisonHelpers.PointsNearEqual(entry.LinearEntity2d.Geometry.StartPoint.Coordinates, pnt) ||
                    ComparisonHelpers.PointsNearEqual(entry.LinearEntity2d.Geometry.EndPoint.Coordinates, pnt))
                {
                    return entry;
                }
            }
            return null;
        }

        /// <summary>
        /// First tries an entry whose ends match both points. Failing that, it collects entries
        /// whose base geometry, as returned by Helpers.ExtendElement, holds both points inside it
        /// at zero offset. With several candidates, the one whose own geometry covers the midpoint
        /// of the two points wins, and otherwise the first. Returns null when nothing matches.
        /// </summary>
        internal ComplexRuleEntry GetEntryBy2Points(DPoint3d startPnt, DPoint3d endPnt)
        {
            foreach (ComplexRuleEntry entry in GetNestedEntries(ComplexRuleEntry.DirectionEnum.Forward, TargetLinearEntity.Geometry))
            {
                if (entry.IsEndedByPoints(startPnt, endPnt))
                {
                    return entry;
                }
            }
            // there may be more than 1 entry with same start pnt - first match has to be taken
            List<ComplexRuleEntry> candidateElements = new List<ComplexRuleEntry>();
            foreach (ComplexRuleEntry entry in GetNestedEntries(ComplexRuleEntry.DirectionEnum.Forward, TargetLinearEntity.Geometry))
            {
                LinearElement extendedSegment = Helpers.ExtendElement(entry.LinearEntity2d.BaseGeometry);
                LinearPoint startPoint = extendedSegment.ProjectPointOnPerpendicular(startPnt);
                if (!startPoint.IsOnExtension && ComparisonHelpers.DistancesNearEqual(startPoint.Offset, 0))
                {
                    LinearPoint endPoint = extendedSegment.ProjectPointOnPerpendicular(endPnt);
                    if (!endPoint.IsOnExtension && ComparisonHelpers.DistancesNearEqual(endPoint.Offset, 0))
                    {
                        candidateElements.Add(entry);
                    }
                }
            }
            if (candidateElements.Count > 1)
            {
                // Midpoint between the two points: halfway along a temporary line between them, at
                // zero offset. For (0,0) and (10,0) this gives (5,0).
                DPoint3d midPoint = Line.CreateByStartEndPoints(startPnt, endPnt).GetPointAtDistanceOffset(startPnt.Distance(endPnt) * 0.5, 0.0).Coordinates;
                foreach (ComplexRuleEntry candidate in candidateElements)
                {
                    // The midpoint test tells apart neighbouring entries that share an end point
                    // and both lie on the same extended segment.
                    if (!candidate.LinearEntity2d.BaseGeometry.ProjectPointOnPerpendicular(midPoint).IsOnExtension)
                    {
                        return candidate;
                    }
                }
                return candidateElements[0];
            }
            else if (candidateElements.Count == 1)
            {
                return candidateElements[0];
            }
            return null;
        }

        /// <summary>
        /// Determines the complex entry the closest the inpuut point
        /// </summary>
        /// <param name="nearPnt">point to check</param>
        /// <returns>closest entry</returns>
        internal ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt)
        {
            // Always searches nested entries and gives no preference to earlier entries when there
            // is a tie.
            return this.GetLinearEntryByPoint(nearPnt, true, false);
        }
        /// <summary>
        /// Determines the complex entry the closest the inpuut point
        /// </summary>
        /// <param name="nearPnt">point to check</param>
        /// <returns>closest entry</returns>
        internal ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt, bool deepSearch)
        {

            return this.GetLinearEntryByPoint(nearPnt, deepSearch, false);
        }

        /// <summary>
        /// Looks up the entry by the entity's two end points through GetEntryBy2Points and returns
        /// that entry's entity. Returns null when the entity has no geometry or no entry matches.
        /// </summary>
        internal LinearEntity2d GetOriginalLinearEntity(LinearEntity2d linEntity, out int index)
        {
            index = -1;
            if (linEntity == null || linEntity.BaseGeometry == null)
            {
                return null;
            }
            DPoint3d startPnt = linEntity.BaseGeometry.StartPoint.Coordinates;
            DPoint3d endPnt = linEntity.BaseGeometry.EndPoint.Coordinates;
            ComplexRuleEntry entry = GetEntryBy2Points(startPnt, endPnt);
            if (entry == null) return null;
            return entry.LinearEntity2d;
        }
        /// <summary>
        /// Finds the entry nearest nearPnt. A point that projects past, or onto, either end of the
        /// target gets the first or last entry, so the list must not be empty. Otherwise each entry
        /// is projected, and among projections that fall inside an entry the smallest absolute
        /// offset wins. When offsets tie, the later entry wins unless priorityToBack is set.
        /// </summary>
        internal ComplexRuleEntry GetLinearEntryByPoint(DPoint3d nearPnt, bool deepSearch, bool priorityToBack)
        {
            ComplexRuleEntry candidateEntry = null;
            // Starting bound on the offset. If a point is farther than this from every entry, no
            // candidate is chosen and the result is null.
            double closestCandidateOffset = 1e6;

            LinearElement targetGeometry = m_parentRule.TargetLinearEntity.Geometry;
            List<ComplexRuleEntry> entryList = new List<ComplexRuleEntry>(deepSearch ? GetNestedEntryList() : GetEntryList());
            LinearPoint pointOnTarget = targetGeometry.ProjectPointOnPerpendicular(nearPnt);
            if (pointOnTarget.IsOnExtension || ComparisonHelpers.DistancesNearEqual(pointOnTarget.DistanceAlong, 0)
                || ComparisonHelpers.DistancesNearEqual(pointOnTarget.DistanceAlong, targetGeometry.Length)
                )
            {
                // Negative extension distance, or a point at the target's start, selects the first
                // entry. Anything else at an end selects the last entry.
                if (pointOnTarget.DistanceOnExtension < 0 || ComparisonHelpers.DistancesNearEqual(pointOnTarget.DistanceAlong, targetGeometry.StartPoint.DistanceAlong))
                {
                    candidateEntry = entryList[0];
                }
                else
                {
                    candidateEntry = entryList[entryList.Count - 1];
                }
                return candidateEntry;
            }
            double currPar = 0.0;
            foreach (ComplexRuleEntry entry in entryList)
            {
                // The geometry is cloned so that reversing a Reverse entry for projection does not
                // change the entry's own geometry.
                LinearElement compGeometry = (entry.LinearEntity2d.Geometry.Clone());
                if (entry.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
                {
                    IReversible revElem = compGeometry as IReversible;
                    if (revElem != null)
                        revElem.Reverse();
                }
                LinearPoint lp = compGeometry.ProjectPointOnPerpendicular(nearPnt);
                if (!lp.IsOnExtension)
                {
                    double relParameter = currPar + lp.Parameter;
                    // Near-equal offsets happen at a vertex shared by two entries, where both are
                    // at offset 0.
                    if (ComparisonHelpers.DistancesNearEqual(Math.Abs(lp.Offset), closestCandidateOffset))
                    {
                        if (!priorityToBack)
                        {
                            candidateEntry = entry;
                            closestCandidateOffset = Math.Abs(lp.Offset);
                        }
                        else
                        {
                            // With priorityToBack, a tie replaces the current candidate only if
                            // the new entry is more than one position later. For example,
                            // candidate 2 against entry 3 gives 2 < 2, which is false, so entry 2
                            // is kept and a shared vertex goes to the earlier entry.
                            if (candidateEntry.Index < entry.Index - 1)
                            {
                                candidateEntry = entry;
                                closestCandidateOffset = Math.Abs(lp.Offset);
                            }
                        }
                    }
                    else if (Math.Abs(lp.Offset) <= closestCandidateOffset)
                    {
                        candidateEntry = entry;
                        closestCandidateOffset = Math.Abs(lp.Offset);
                    }

                }
                currPar += compGeometry.ParameterDifference;
            }
            return candidateEntry;
        }
        /// <summary>
        /// Points the entry at the new entity, sets its direction and StoredIndex, and marks the
        /// new entity as Construction. The entity it referred to before keeps its geometry class.
        /// </summary>
        internal void SetLinearEntityNoReplacementChange(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            ComplexRuleEntry entry = m_parentRule.ComplexEntityListAccessor[index] as ComplexRuleEntry;
            entry.StoredIndex = index;
            entry.Direction = direction;
            entity.GeometryClass = GeometryClass.Construction;
            entry.SetReference(entity);
        }
        /// <summary>
        /// Same as above, except the entity the entry referred to before is set back to Normal
        /// before it is replaced.
        /// </summary>
        internal void SetLinearEntity(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            ComplexRuleEntry entry = m_parentRule.ComplexEntityListAccessor[index] as ComplexRuleEntry;
            entry.LinearEntity2d.GeometryClass = GeometryClass.Normal;
            entry.StoredIndex = index;
            entry.Direction = direction;
            entity.GeometryClass = GeometryClass.Construction;
            entry.SetReference(entity);
        }

        /// <summary>
        /// Entries that report they cannot be split are rejected before Split is called.
        /// </summary>
        internal bool SplitEntry(IObjectTracker objectSpace, ComplexRuleEntry entryToSplit, PointEntry splitPointEntry )
        {
            if (!entryToSplit.CheckIfSplitable())
            {
                return false;
            }
            return entryToSplit.Split(objectSpace, splitPointEntry);
        }

        /// <summary>
        /// Splits the entry's entity at the point, which returns an interval tag. The root base
        /// entity is then asked for the interval ending at that tag (leadIn) and the one starting
        /// there (leadOut). If both exist, the entry keeps one half and a new entry for the other
        /// half goes right after it. Returns the new entry if one was created, otherwise the
        /// original entry. A tag of -1 leaves the reference unchanged.
        /// </summary>
        internal ComplexRuleEntry SplitEntryUsingIntervals(ComplexRuleEntry entryToSplit, PointEntity2d splitPointEntity, IList<BaseGeometricRule> ruleToDelete)
        {
            LinearEntity2d entity = entryToSplit.LinearEntity2d;
            // The entity is set back to Normal before splitting, so it is no longer marked as
            // construction geometry.
            entity.GeometryClass = GeometryClass.Normal;
            int intervalTag = entity.Split(splitPointEntity);
            for (; entity.BaseLinearEntity2d != null; )
                entity = entity.BaseLinearEntity2d;
            LinearEntity2d leadIn = intervalTag != -1 ? entity.GetIntervalWithTagOff(intervalTag) : null;
            LinearEntity2d leadOut = intervalTag != -1 ? entity.GetIntervalWithTagOn(intervalTag) : null;
            ComplexRuleEntry newEntry = null;
            if (leadOut != null)
            {
                if (leadIn != null)
                {
                    // Position rules that snap to the target at the tag found at the split point,
                    // and whose user point lies on the old base geometry, are queued for deletion.
                    foreach (BasePointEntity2dRule rule in TargetLinearEntity.GetRuleReferences<BasePointEntity2dRule>())
                    {
                        Pnt2dToLinElemPositionRule positionRule = rule as Pnt2dToLinElemPositionRule;
                        if (positionRule != null && positionRule.SegmentTag != null && positionRule.SegmentTag.Name == TargetLinearEntity.GetTag(splitPointEntity.Coordinates, false).Name)
                        {
                            LinearPoint onOldInterval = entity.BaseGeometry.ProjectPointOnPerpendicular(positionRule.UserPoint);
                            if (!onOldInterval.IsOnExtension && ComparisonHelpers.DistancesNearEqual(onOldInterval.Offset, 0))
                                ruleToDelete.Add(positionRule);
                        }
                    }
                    // Both directions compute the same value, so the new entry always goes right
                    // after the entry that was split.
                    int newIndex = entryToSplit.Direction == ComplexRuleEntry.DirectionEnum.Reverse ? entryToSplit.Index + 1 : entryToSplit.Index + 1;
                    // A Reverse entry is travelled from its end, so leadOut stays first in the
                    // chain and leadIn follows it.
                    if (entryToSplit.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
                    {
                        entryToSplit.SetReference(leadOut);
                        newEntry = InsertLinearEntity2d(newIndex, leadIn, entryToSplit.Direction);
                    }
                    else
                    {
                        entryToSplit.SetReference(leadIn);
                        newEntry = InsertLinearEntity2d(newIndex, leadOut, entryToSplit.Direction);
                    }
                }
                else
                {
                    entryToSplit.SetReference(leadOut);
                }
            }
            else if (leadIn != null)
            {
                entryToSplit.SetReference(leadIn);
            }
            if (newEntry != null)
                return newEntry;
            return entryToSplit;
        }

        /// <summary>
        /// Finds the interval marker definition on the element that entityToConnect's rule connects
        /// to at the given end. It then splits that element's entry in this rule into two
        /// intervals: backOut replaces the entry and backIn is inserted next to it. Returns the
        /// original index of that entry, or -1 when no definition or entry is found.
        /// </summary>
        internal int SplitEntry(LinearEntity2d entityToConnect, bool start)
        {
            bool considerReverse = false;
            ComplexRuleWrapper wrapper = ComplexRuleWrapper.MakeComplexRuleWrapper(entityToConnect.GeometricRule);
            if (wrapper != null)
            {
                ComplexRuleEntry entry = null;
                if (start)
                {
                    entry = wrapper.StartEntity;
                }
                else
                {
                    entry = wrapper.EndEntity;
                }
                entityToConnect = entry.LinearEntity2d;
                // For a complex wrapper the end entity is used instead. The connection counts as
                // reversed when a Reverse entry is at the start, or a Forward entry is at the end.
                considerReverse = (entry.Direction == ComplexRuleEntry.DirectionEnum.Reverse && start) || (entry.Direction == ComplexRuleEntry.DirectionEnum.Forward && !start);
            }
            else
            {
                considerReverse = !start;
            }
            if (entityToConnect.BaseLinearEntity2d != null)
                entityToConnect = entityToConnect.BaseLinearEntity2d;
            IntervalMarkerDefinition intervalDefinition = null;
            IBackAndAheadElementsRule dualElementRule = entityToConnect.GeometricRule as IBackAndAheadElementsRule;
            bool isDualElementReversed = dualElementRule != null && dualElementRule.IsReversed;
            IBackElementRule fromBackElementRule = entityToConnect.GeometricRule as IBackElementRule;

            // A rule with both back and ahead elements picks one definition by considerReverse.
            // IsReversed swaps which element is behind and which is ahead.
            if (dualElementRule != null)
            {
                if (considerReverse)
                {
                    intervalDefinition = isDualElementReversed ? dualElementRule.GetBackElementIntervalMarkerDefinition() : dualElementRule.GetAheadElementIntervalMarkerDefinition();

                }
                else
                {
                    intervalDefinition = isDualElementReversed ? dualElementRule.GetAheadElementIntervalMarkerDefinition() : dualElementRule.GetBackElementIntervalMarkerDefinition();
                }
            }
            else if (fromBackElementRule != null)
            {
                // A rule with only a back element gives its definition only when the requested
                // reversal matches the rule's own reversal flag.
                if (considerReverse && fromBackElementRule.IsTargetConnectingReverseToBackElement ||
                    !considerReverse && !fromBackElementRule.IsTargetConnectingReverseToBackElement)
                {
                    intervalDefinition = fromBackElementRule.GetBackElementIntervalMarkerDefinition();
                }
            }
            if (intervalDefinition != null && intervalDefinition.BaseElement != null)
            {
                ComplexRuleEntry replacedAtBackEntry = null;
                LinearEntity2d originalBackElement = intervalDefinition.BaseElement;
                LinearEntity2d backOut = null;
                LinearEntity2d backIn = null;
                replacedAtBackEntry = originalBackElement.GetSplitIntervals(this.m_parentRule, intervalDefinition, out backOut, out backIn);
                if (replacedAtBackEntry != null)
                {
                    bool isReverse = (replacedAtBackEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse);
                    int index = replacedAtBackEntry.Index;
                    // A Reverse entry gets backIn at its own position, so it comes first. A
                    // Forward entry gets it at the next position.
                    int incrementedIndex = isReverse ? index : index + 1;
                    replacedAtBackEntry.SetReference(backOut);
                    ComplexRuleEntry newEntry = InsertLinearEntity2d(incrementedIndex, backIn, replacedAtBackEntry.Direction);
                    return index;
                }
            }
            return -1;
        }

        /// <summary>
        /// Returns the point entities handled by the entity's rule (or its base's rule) whose point
        /// rules reference this helper's target. If that rule is itself complex, it also recurses
        /// into the first or last entry of that rule.
        /// </summary>
        private IEnumerable<PointEntity2d> GetPointEntitiesAffectedByRule(LinearEntity2d thisEntity, bool atBeginningOfEntity)
        {
            LinearEntity2d designatedEntity = thisEntity.BaseLinearEntity2d == null ? thisEntity : thisEntity.BaseLinearEntity2d;
            BaseLinearEntity2dRule baseRule = designatedEntity.GeometricRule as BaseLinearEntity2dRule;
            if (baseRule == null)
                yield break;
            foreach (PointEntity2d pointEntity in baseRule.PointEntitiesAffectedByRule)
            {
                BasePointEntity2dRule pntRule = pointEntity.GeometricRule as BasePointEntity2dRule;
                if (pntRule != null)
                {
                    foreach (GeometricEntity entity in pntRule.ReferencedGeometricEntities)
                    {
                        if (entity as LinearEntity2d == TargetLinearEntity)
                        {
                            yield return pointEntity;
                        }
                    }
                }
            }
            ComplexRuleWrapper wrapper = ComplexRuleWrapper.MakeComplexRuleWrapper(baseRule);
            if (wrapper != null)
            {
                ComplexRuleEntry entry = atBeginningOfEntity ? wrapper.GetEntryList()[0] : wrapper.GetEntryList()[wrapper.GetEntryList().Count - 1];

                // On a Reverse entry the requested beginning is the entry's other end, so the end
                // flag is inverted for the recursion.
                bool newBeginningEntry = entry.Direction == ComplexRuleEntry.DirectionEnum.Reverse ? 
                    !atBeginningOfEntity : atBeginningOfEntity;
                foreach (PointEntity2d pointEntity in GetPointEntitiesAffectedByRule(entry.ReferencedObject as LinearEntity2d, newBeginningEntry))
                {
                    yield return pointEntity;
                }
            }

        }

        /// <summary>
        /// After thisEntity is connected to this complex, references to the complex's target are
        /// moved to the actual component entities. This covers snap position rules, parameter
        /// rules, and the start and end references of horizontal rules. Snap points that cannot be
        /// moved are queued for deletion when removeUnswitchableSnapPoint is set. Every rule that
        /// changes is added to modifiedRules.
        /// </summary>
        internal void SwapSnapPointAndReferencesForInsert(LinearEntity2d thisEntity,  bool connectAtBeginning, bool removeUnswitchableSnapPoint,
            IList<BaseGeometricRule> rulesToDelete, IList<BaseGeometricRule> modifiedRules)
        {
            BaseLinearEntity2dRule rule = thisEntity.GeometricRule as BaseLinearEntity2dRule;
            if (rule == null) return;
            
            // The lazy sequence is turned into a list before the loop, because the loop edits the
            // same rules that drive it.
            foreach (PointEntity2d pointEntity in new List<PointEntity2d>(GetPointEntitiesAffectedByRule(thisEntity, connectAtBeginning)))
            {
                Pnt2dToLinElemPositionRule positionRule = pointEntity.GeometricRule as Pnt2dToLinElemPositionRule;
                // Only position rules can be moved to a component. Other point rules are skipped,
                // or deleted when requested.
                if ( positionRule == null)
                {
                    if (removeUnswitchableSnapPoint)
                        rulesToDelete.Add(pointEntity.GeometricRule as BasePointEntity2dRule);
                    continue;
                }
                bool isOnBackOfElement = false;
                LinearEntity2d replacementElement = null;
                LinearElement pointRef = positionRule.GetReferenceGeometry();
                if (pointRef != null)
                {
                    ComplexRuleEntry entry = null;
                    // A snap on the whole target is matched by its point at a component end. Any
                    // other reference is matched by the end points of its reference geometry.
                    if (pointRef.Equals(TargetLinearEntity.BaseGeometry))
                    {
                        entry = GetEntryByStartOrEndPoint(positionRule.TargetPointEntity2d.Coordinates);
                    }
                    else
                    {
                        entry = GetEntryBy2Points(pointRef.StartPoint.Coordinates, pointRef.EndPoint.Coordinates);
                    }
                    if (entry != null)
                    {
                        replacementElement = entry.LinearEntity2d;
                        isOnBackOfElement = entry.Direction == ComplexRuleEntry.DirectionEnum.Reverse;
                    }
                }

                if (replacementElement != null)
                {
                    if (replacementElement.BaseLinearEntity2d != null)
                    {
                        replacementElement = replacementElement.BaseLinearEntity2d;
                    }
                    // First and Origin snaps move only when connecting at the beginning, and Last
                    // snaps only at the end. Keypoint and Nearest snaps move unless a lead lands
                    // on a component that is not a LinearComplex, or a profile-by-element rule
                    // lands on one that is not a ProfileComplex. MidPoint, Center and other types
                    // keep their reference but still go through the reverse-and-report step below.
                    switch (positionRule.PositionTypeOption.Value)
                    {
                        case SnapPositionType.First:
                        case SnapPositionType.Origin:
                            if (!connectAtBeginning)
                            {
                                positionRule = null;
                            }
                            else
                            {
                                positionRule.ReplaceReferenceEntity(TargetLinearEntity, replacementElement);
                            }
                            break;
                        case SnapPositionType.Last:
                            if (connectAtBeginning)
                            {
                                positionRule = null;
                            }
                            else
                            {
                                positionRule.ReplaceReferenceEntity(TargetLinearEntity, replacementElement);
                            }
                            break;
                        case SnapPositionType.Keypoint:
                        case SnapPositionType.Nearest:
                            if (rule is BackAndAheadElementsRule && !(replacementElement.BaseGeometry is LinearComplex))
                            {
                                // Leads can have snaps on lines but there is no Parent-Child relationship
                                // Do not modify if target does not have direct children
                                positionRule = null;
                            }
                            else if (rule is ProfileByElementRule && !(replacementElement.BaseGeometry is ProfileComplex))
                            {
                                positionRule = null;
                            }
                            else
                            {
                                positionRule.ReplaceReferenceEntity(TargetLinearEntity, replacementElement);
                            }
                            break;
                        case SnapPositionType.MidPoint:
                        case SnapPositionType.Center:
                        default:
                            break;
                    }
                    if (positionRule == null)
                    {
                        // There is no relationship between the point and the actual target
                        // delete the point snap since it is not compatible to the target
                        if (removeUnswitchableSnapPoint)
                            rulesToDelete.Add(pointEntity.GeometricRule as BasePointEntity2dRule);
                    }
                    else
                    {            
                        // A Reverse component is measured from its other end, so the position rule
                        // is reversed to keep the same point.
                        if (isOnBackOfElement)
                        {
                            positionRule.Reverse();
                        }
                        modifiedRules.Add(pointEntity.GeometricRule as BasePointEntity2dRule);
                    }
                }
            }

            // Parameters of the rule that reference the target are moved to the entry nearest the
            // connecting end of thisEntity. The entry's direction tells the rule whether to read
            // the element reversed.
            foreach (Entry entry in rule.EntriesAffectedByRule)
            {
                Parameter parameter = entry.ReferencedObject as Parameter;
                if (parameter != null)
                {
                    IParameterReferencingLinearEntity2dRule pRule = parameter.Rule as IParameterReferencingLinearEntity2dRule;
                    if (pRule != null && pRule.ReferenceElement == TargetLinearEntity)
                    {
                        LinearEntity2d replacementElement = null;
                        ComplexRuleEntry closestEntry = GetLinearEntryFromComplexRuleByPoint(connectAtBeginning ? thisEntity.BaseGeometry.StartPoint.Coordinates : thisEntity.BaseGeometry.EndPoint.Coordinates);
                        replacementElement = closestEntry.LinearEntity2d.BaseLinearEntity2d != null ? closestEntry.LinearEntity2d.BaseLinearEntity2d : closestEntry.LinearEntity2d;
                        pRule.ReplaceReferenceElement(replacementElement, closestEntry.Direction == ComplexRuleEntry.DirectionEnum.Reverse);
                        modifiedRules.Add(pRule as BaseGeometricRule);
                    }
                }
            }


            // A horizontal rule whose start or end references the target is moved to the entry
            // nearest its own start or end point. It is added to modifiedRules once if either end
            // changed.
            BaseStartAndEndLinElemRefHorizontalRule hRule = thisEntity.GeometricRule as BaseStartAndEndLinElemRefHorizontalRule;
            if (hRule != null)
            {
                LinearEntity2d replacementElement = null;
                if (hRule.StartReferencedElement == this.TargetLinearEntity)
                {
                    ComplexRuleEntry closestEntry = GetLinearEntryFromComplexRuleByPoint(hRule.TargetLinearEntity.Geometry.StartPoint.Coordinates);
                    replacementElement = closestEntry.LinearEntity2d.BaseLinearEntity2d != null ? closestEntry.LinearEntity2d.BaseLinearEntity2d : closestEntry.LinearEntity2d;
                    hRule.SetStartReferencedElement(replacementElement);
                }
                if (hRule.EndReferencedElement == this.TargetLinearEntity)
                {
                    ComplexRuleEntry closestEntry = GetLinearEntryFromComplexRuleByPoint(hRule.TargetLinearEntity.Geometry.EndPoint.Coordinates);
                    replacementElement = closestEntry.LinearEntity2d.BaseLinearEntity2d != null ? closestEntry.LinearEntity2d.BaseLinearEntity2d : closestEntry.LinearEntity2d;
                    hRule.SetEndReferencedElement(replacementElement);
                }
                if (replacementElement != null)
                {
                    modifiedRules.Add(hRule);
                }
            }
        }

        internal bool IsLinearEntityEmbedded(LinearEntity2d entityToTest)
        {
            // Counts as embedded when the entity is found anywhere in this rule, including in
            // nested complexes.
            return GetComplexRuleEntry(entityToTest) != null;
        }
        /// <summary>
        /// Checks each entry for a direct match on the entity or its base. It then searches the
        /// complex rule driving the entry's entity, and then the complex rule driving that entity's
        /// base. The innermost matching entry is returned, or null.
        /// </summary>
        internal ComplexRuleEntry GetComplexRuleEntry(LinearEntity2d entityToTest)
        {
            foreach (ComplexRuleEntry entry in GetEntries())
            {
                if (entry.LinearEntity2d == entityToTest || entry.LinearEntity2d.BaseLinearEntity2d == entityToTest)
                    return entry;

                // The entry may reference an embedded line( and not the base).
                // Need to check embedded complex too
                IComplexRule compositeRule = entry.LinearEntity2d.GeometricRule as IComplexRule;
                if (compositeRule != null)
                {
                    ComplexRuleEntry entryToReturn = compositeRule.ComplexRuleHelper.GetComplexRuleEntry(entityToTest);
                    // A nested complex with no match skips the base-entity check for this entry
                    // and moves on to the next one.
                    if (entryToReturn == null)
                        continue;
                    return entryToReturn;
                }

                // Sometimes the reference is to the embedded linear entity and 
                // the embedded linear entity is a part of a frame/complex
                // we need to check if the base entity is a composite itself.
                if (entry.LinearEntity2d.BaseLinearEntity2d != null)
                {

                    compositeRule = entry.LinearEntity2d.BaseLinearEntity2d.GeometricRule as IComplexRule;
                    if (compositeRule != null)
                    {
                        ComplexRuleEntry entryToReturn = compositeRule.ComplexRuleHelper.GetComplexRuleEntry(entityToTest);
                        if (entryToReturn != null)
                            return entryToReturn;
                    }

                }
            }
            return null;
        }

        /// <summary>
        /// An entity can be appended only if it is not the target, not an interval of the target,
        /// and not already part of this complex.
        /// </summary>
        internal bool IsLinearEntityEligibleForAppend(LinearEntity2d entityToTest)
        {
            if (TargetLinearEntity == entityToTest)
            {
                return false;
            }
            if (TargetLinearEntity == entityToTest.BaseLinearEntity2d)
            {
                return false;
            }
            if (IsLinearEntityEmbedded(entityToTest))
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// To redefine, an entity must first be one that could be appended, and must then join the
        /// target with a matching tangent at one of its ends.
        /// </summary>
        internal bool IsLinearEntityEligibleForRedefine(LinearEntity2d entityToTest)
        {
            if (!IsLinearEntityEligibleForAppend(entityToTest))
            {
                return false;
            }
            bool undesiredInversion = false;
            return (this.IsLinearEntityConnectedAndTangentAtStart(entityToTest, ref undesiredInversion) ||
                this.IsLinearEntityConnectedAndTangentAtEnd(entityToTest, ref undesiredInversion));
        }

        /// <summary>
        /// Projects the entity's start onto the target. The point must not fall beyond the target
        /// (the extension distance must be exactly 0) and its offset must be close to zero. The
        /// entity's start tangent is then compared with the target's tangent and with its opposite;
        /// a match on the opposite sets isReverse. For example, a target tangent of 0 and an entity
        /// tangent of π match only the opposite, so isReverse becomes true.
        /// </summary>
        internal bool IsLinearEntityConnectedAndTangentAtStart(LinearEntity2d entityToTest, ref bool isReverse)
        {
            isReverse = false;
            LinearPoint checkPointTarget = TargetLinearEntity.BaseGeometry.ProjectPointOnPerpendicular(entityToTest.BaseGeometry.StartPoint.Coordinates);
            bool checkConnected = checkPointTarget.DistanceOnExtension == 0.0;
            if (!checkConnected)
                return false;
            bool isContinuous = false;
            if (checkConnected && ComparisonHelpers.DistancesNearEqual(checkPointTarget.Offset, 0.0))
            {
                double targetAngle = BCMath.NormalizeAngle(checkPointTarget.TangentDirection);
                double targetAngle2 = BCMath.NormalizeAngle(checkPointTarget.TangentDirection + Math.PI);
                double checkAngle = BCMath.NormalizeAngle(entityToTest.BaseGeometry.StartPoint.TangentDirection);
                isContinuous = ComparisonHelpers.NormalizedDirectionsNearEqual(targetAngle, checkAngle);
                if (!isContinuous)
                {
                    isContinuous = ComparisonHelpers.NormalizedDirectionsNearEqual(targetAngle2, checkAngle);
                    if (isContinuous)
                    {
                        isReverse = true;
                    }
                }
            }
            return isContinuous;
        }

        /// <summary>
        /// Same test as the start version, applied to the entity's end point and its tangent there.
        /// </summary>
        internal bool IsLinearEntityConnectedAndTangentAtEnd(LinearEntity2d entityToTest, ref bool isReverse)
        {
            isReverse = false;
            LinearPoint checkPointTarget = TargetLinearEntity.BaseGeometry.ProjectPointOnPerpendicular(entityToTest.BaseGeometry.EndPoint.Coordinates);
            bool checkConnected = checkPointTarget.DistanceOnExtension == 0.0;
            if (!checkConnected)
                return false;
            bool isContinuous = false;
            if (checkConnected && ComparisonHelpers.DistancesNearEqual(checkPointTarget.Offset, 0.0))
            {
                double targetAngle = BCMath.NormalizeAngle(checkPointTarget.TangentDirection);
                double targetAngle2 = BCMath.NormalizeAngle(checkPointTarget.TangentDirection + Math.PI);
                double checkAngle = BCMath.NormalizeAngle(entityToTest.BaseGeometry.EndPoint.TangentDirection);
                isContinuous = ComparisonHelpers.DirectionNearEqual(targetAngle, checkAngle);
                if (!isContinuous)
                {
                    isContinuous = ComparisonHelpers.DirectionNearEqual(targetAngle2, checkAngle);
                    if (isContinuous)
                    {
                        isReverse = true;
                    }
                }
            }
            return isContinuous;
        }

        /// <summary>
        /// Builds a new complex rule over entries startEntryIndex to endEntryIndex, both included,
        /// and wraps it. The bounds are put in order first, so 3 and 1 become 1 to 3 with three
        /// entries. A plan rule gets a geometry aspect factory when its target has a
        /// GeometryAspect, and a profile rule gets a profile complex. Any other rule gives null.
        /// </summary>
        internal ComplexRuleWrapper GetPartial(int startEntryIndex, int endEntryIndex)
        {
            if (startEntryIndex > endEntryIndex)
            {
                int swap = startEntryIndex;
                startEntryIndex = endEntryIndex;
                endEntryIndex = swap;
            }

            List<LinearEntity2d> separatedEntityList = new List<LinearEntity2d>();
            List<ComplexRuleEntry.DirectionEnum> compositionEntityDirectionList = new List<ComplexRuleEntry.DirectionEnum>();
            for (int index = startEntryIndex; index <= endEntryIndex; index++)
            {
                // Indexes refer to the filtered entry list, which is rebuilt on every pass of this
                // loop.
                ComplexRuleEntry singleEntry = GetEntryList()[index];
                separatedEntityList.Add(singleEntry.LinearEntity2d);
                compositionEntityDirectionList.Add(singleEntry.Direction);
            }
            ComplexLinElemToLinearEntity2dRule targetRule = m_parentRule as ComplexLinElemToLinearEntity2dRule;
            if (targetRule != null)
            {
                PlanSpace space = targetRule.TargetTwoDSpace as PlanSpace;
                ILinearEntity2dFactory entity2dFactory;
                if (targetRule.TargetLinearEntity?.GeometryAspect != null)
                {
                    entity2dFactory = new GeometryAspectFactory(space, targetRule.TargetLinearEntity.GeometryAspect);
                }
                else
                {
                    entity2dFactory = space.GetLinearEntity2dFactory();
                }
                return ComplexRuleWrapper.MakeComplexRuleWrapper(
                    new ComplexLinElemToLinearEntity2dRule(targetRule.CivilModel, separatedEntityList, compositionEntityDirectionList, entity2dFactory));
            }

            if (m_parentRule is ComplexProfileToProfilesRule)
            {
                return ComplexRuleWrapper.MakeComplexRuleWrapper( 
                    new ComplexProfileToProfilesRule(m_parentRule.CivilModel, separatedEntityList, compositionEntityDirectionList)
                    );
            }
            return null;

        }

        /// <summary>
        /// Replaces entries startEntryIndex to endEntryIndex, both included, with the given
        /// elements, then merges neighbouring intervals. isReversed swaps the bounds, and a start
        /// of -1 means 0. Each element is inserted at the same start position, so later elements
        /// end up in front of earlier ones: [a, b] becomes b, a.
        /// </summary>
        internal void UpdateComplexComponentList(IObjectTracker objectTracker, int startEntryIndex, int endEntryIndex, IList<System.Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum>> elements, bool isReversed)
        {

            if (isReversed)
            {
                int swap = startEntryIndex;
                startEntryIndex = endEntryIndex;
                endEntryIndex = swap;
            }
            if (startEntryIndex == -1)
            {
                startEntryIndex = 0;
            }
            for (int toDelete = endEntryIndex; toDelete >= startEntryIndex && startEntryIndex != -1; toDelete--)
            {
                // Removes from the highest position down so lower positions do not shift while the
                // loop runs.
                m_parentRule.ComplexEntityListAccessor.RemoveAt(toDelete);
            }

            foreach (Tuple<LinearEntity2d, ComplexRuleEntry.DirectionEnum> entityDirectionPair in elements)
            {
                InsertLinearEntity2d(startEntryIndex, entityDirectionPair.Item1, entityDirectionPair.Item2);
            }
            MergeIntervals(objectTracker);
        }

        private ComplexRuleEntry GetFirstEntry()
        {
            // Throws if there are no entries with a reference, because List indexing past the end
            // throws.
            return GetEntryList()[0];
        }

        internal ComplexRuleEntry GetEntryAtIndex( int index)
        {
            return GetEntryList()[index];
        }

        private ComplexRuleEntry GetLastEntry()
        {
            // Like GetFirstEntry, this throws when no entries have a reference.
            IList<ComplexRuleEntry> entries = GetEntryList();
            return entries[entries.Count - 1];
        }

        /// <summary>
        /// Follows the entry down to its root entity. If that entity is driven by a complex rule,
        /// it goes into that rule's first or last entry, recursing until it reaches a single
        /// element. On a Reverse entry the sides switch and start is inverted. For example, asking
        /// for the start of a Reverse entry goes to the nested rule's last entry and looks at its
        /// end.
        /// </summary>
        internal LinearEntity2d GetRootSingleLinearEntity(ComplexRuleEntry entry, bool start)
        {

            LinearEntity2d lin2d = entry.LinearEntity2d;
            for (; lin2d.BaseLinearEntity2d != null; )
            {
                lin2d = lin2d.BaseLinearEntity2d;
            }
            if (lin2d.GeometricRule is IComplexRule)
            {
                IComplexRule complexRule = lin2d.GeometricRule as IComplexRule;
                ComplexRuleEntry referencedEntry = null;
                if (entry.Direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    referencedEntry = start ? complexRule.ComplexRuleHelper.GetFirstEntry() : complexRule.ComplexRuleHelper.GetLastEntry();
                    return GetRootSingleLinearEntity(referencedEntry, start);
                }
                else
                {
                    referencedEntry = start ? complexRule.ComplexRuleHelper.GetLastEntry() : complexRule.ComplexRuleHelper.GetFirstEntry();
                    return GetRootSingleLinearEntity(referencedEntry, !start);
                }

            }
            return lin2d;

        }

        /// <summary>
        /// Walks up from an entry in a nested rule to the entry in the wrapper's rule that contains
        /// it. At each level it uses the nested rule's target entity to find the entry one level
        /// up. Each level must be found for the recursion to end.
        /// </summary>
        internal ComplexRuleEntry GetRootEntry(ComplexRuleWrapper cplxRuleWrapper, ComplexRuleEntry entry)
        {
            IComplexRule referencedRule = entry.ComplexRuleWrapper.GeometricRule as IComplexRule;
            if (referencedRule == cplxRuleWrapper.GeometricRule)
            {
                return entry;
            }
            else
            {
                LinearEntity2d containerLinearEntity2d = referencedRule.TargetLinearEntity;
                ComplexRuleEntry newEntry = cplxRuleWrapper.GetEntryByLinearEntity(containerLinearEntity2d);
                return GetRootEntry(cplxRuleWrapper, newEntry);
            }

        }


        /// <summary>
        /// Only descends when the root is driven by a ComplexLinElemToLinearEntity2dRule. A Forward
        /// entry goes to the nested first entry. A Reverse entry goes to the nested last entry and
        /// continues from that entry's end.
        /// </summary>
        private ComplexRuleEntry GetLeafComplexEntityAtStart(ComplexRuleEntry entry)
        {
            LinearEntity2d lin2d = entry.LinearEntity2d;
            for (; lin2d.BaseLinearEntity2d != null; )
            {
                lin2d = lin2d.BaseLinearEntity2d;
            }
            if (lin2d.GeometricRule is ComplexLinElemToLinearEntity2dRule)
            {
                IComplexRule complexRule = lin2d.GeometricRule as IComplexRule;
                ComplexRuleEntry referencedEntry = null;
                if (entry.Direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    referencedEntry = complexRule.ComplexRuleHelper.GetFirstEntry();
                    return GetLeafComplexEntityAtStart(referencedEntry);
                }
                else
                {
                    referencedEntry = complexRule.ComplexRuleHelper.GetLastEntry();
                    return GetLeafComplexEntityAtEnd(referencedEntry);
                }

            }
            return entry;

        }

        /// <summary>
        /// Descends through any IComplexRule. A Forward entry goes to the nested last entry, and a
        /// Reverse entry goes to the nested first entry and continues from its start.
        /// </summary>
        private ComplexRuleEntry GetLeafComplexEntityAtEnd(ComplexRuleEntry entry)
        {
            LinearEntity2d lin2d = entry.LinearEntity2d;
            for (; lin2d.BaseLinearEntity2d != null; )
            {
                lin2d = lin2d.BaseLinearEntity2d;
            }
            if (lin2d.GeometricRule is IComplexRule)
            {
                IComplexRule complexRule = lin2d.GeometricRule as IComplexRule;
                ComplexRuleEntry referencedEntry = null;
                if (entry.Direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    referencedEntry = complexRule.ComplexRuleHelper.GetLastEntry();
                    return GetLeafComplexEntityAtEnd(referencedEntry);
                }
                else
                {
                    referencedEntry = complexRule.ComplexRuleHelper.GetFirstEntry();
                    return GetLeafComplexEntityAtStart(referencedEntry);
                }

            }
            return entry;
        }

        private LinearEntity2d TargetLinearEntity
        {
            get { return m_parentRule.TargetLinearEntity; }
        }
        /// <summary>
        /// Null when there is no target, or when the target's space is not a TwoDSpace.
        /// </summary>
        private TwoDSpace TargetTwoDSpace
        {
            get
            {
                if (TargetLinearEntity != null)
                {
                    return TargetLinearEntity.GeometricSpace as TwoDSpace;
                }
                return null;

            }
        }
        #endregion

        #region Static geometry comparison methods
        /// <summary>
        /// Checks if testPiece is part of expectedLargerPiece
        /// </summary>
        /// <param name="testPiece">element to test</param>
        /// <param name="expectedLargerPiece">element to compare to</param>
        /// <returns>is the test element connected at one of its ends to the larger element</returns>
        /// <remarks> also makes sure that the connected end is not an out-of-element projection of the smaller element</remarks>
        internal static bool PartOfGeometryIsPartOf(LinearElement testPiece, LinearElement expectedLargerPiece)
        {
            // Returns true if either end point of the test piece projects onto the larger piece at
            // zero offset, either inside it or just past an end by a distance close to zero. For
            // example, a piece starting exactly at the larger element's end point passes.
            LinearPoint linPoint = expectedLargerPiece.ProjectPointOnPerpendicular(testPiece.StartPoint.Coordinates);
            if (linPoint != null)
            {
                bool isOnExtension = (linPoint.IsOnExtension && !ComparisonHelpers.DistancesNearEqual(linPoint.DistanceOnExtension, 0.0));
                if (ComparisonHelpers.DistancesNearEqual(linPoint.Offset, 0.0) && !isOnExtension)
                {
                    return true;
                }
            }
            linPoint = expectedLargerPiece.ProjectPointOnPerpendicular(testPiece.EndPoint.Coordinates);
            if (linPoint != null)
            {
                bool isOnExtension = (linPoint.IsOnExtension && !ComparisonHelpers.DistancesNearEqual(linPoint.DistanceOnExtension, 0.0));
                if (ComparisonHelpers.DistancesNearEqual(linPoint.Offset, 0.0) && !isOnExtension)
                {
                    return true;
                }
            }
            return false;

        }

        /// <summary>
        /// Check if testPiece is a strict sub portion of expectedLargerPiece
        /// </summary>
        /// <param name="testPiece">element to test</param>
        /// <param name="expectedLargerPiece">element to compare to</param>
        /// <returns>Is test elemet a sub-part of expecter eleemnt</returns>
        /// <remarks>also checks if any of the end points is out of element projection</remarks>
        internal static bool WholeOfGeometryIsPartOf(LinearElement testPiece, LinearElement expectedLargerPiece)
        {
            // Both end points must lie inside the larger piece at zero offset. It passes if the
            // distance along between them equals the test piece's length: on a 0 to 100 line, a
            // piece from 20 to 50 with length 30 gives |50 − 20| = 30. Otherwise a LinearComplex
            // passes if any of its sub-elements wholly contains the piece, and any other element
            // fails.
            LinearPoint linPoint = expectedLargerPiece.ProjectPointOnPerpendicular(testPiece.StartPoint.Coordinates);
            if (linPoint != null && ComparisonHelpers.DistancesNearEqual(linPoint.Offset, 0.0) && !linPoint.IsOnExtension)
            {
                LinearPoint linPoint2 = expectedLargerPiece.ProjectPointOnPerpendicular(testPiece.EndPoint.Coordinates);

                if (linPoint2 != null && ComparisonHelpers.DistancesNearEqual(linPoint2.Offset, 0) && !linPoint2.IsOnExtension)
                {
                    if (linPoint2 != null && ComparisonHelpers.DistancesNearEqual(Math.Abs(linPoint2.DistanceAlong - linPoint.DistanceAlong), testPiece.Length))
                        return true;
                    LinearComplex complexSelection = expectedLargerPiece as LinearComplex;
                    if (complexSelection != null)
                    {
                        foreach (LinearElement complexEntry in complexSelection.GetSubLinearElements())
                        {
                            if (WholeOfGeometryIsPartOf(testPiece, complexEntry))
                            {
                                return true;
                            }
                        }
                        return false;
                    }
                }
            }
            return false;
        }
        #endregion

        #region Overgstock

        /// <summary>
        /// Sets this rule to Activate, then the rule of each direct entry's entity, or of its base
        /// if there is one. Nested complex rules are activated recursively through a new helper.
        /// The entry list is rebuilt on each pass of the loop.
        /// </summary>
        public void Activate()
        {
            m_parentRule.RuleState = RuleState.Activate;
            for (int index = 0; index < GetEntryList().Count; index++)
            {
                ComplexRuleEntry entry = GetEntryList()[index];
                LinearEntity2d nestedEntity = entry.LinearEntity2d.BaseLinearEntity2d;
                BaseGeometricRule nestedBaseGeometricRule;
                if (nestedEntity != null)
                {
                    nestedBaseGeometricRule = nestedEntity.GeometricRule;
                }
                else
                {
                    nestedBaseGeometricRule = entry.LinearEntity2d.GeometricRule;
                }

                if (nestedBaseGeometricRule != null)
                {
                    nestedBaseGeometricRule.RuleState = RuleState.Activate;
                    IComplexRule compositeRule = nestedBaseGeometricRule as IComplexRule;
                    if (compositeRule != null)
                    {
                        ComplexRuleHelper composite = new ComplexRuleHelper(compositeRule);
                        composite.Activate();
                    }
                }


            }
        }
        /// <summary>
        /// Mirrors Activate, setting Deactivate. It recurses only into nested rules that are
        /// ComplexProfileToProfilesRule; other nested rules have only their own state set.
        /// </summary>
        public void Deactivate()
        {
            m_parentRule.RuleState = RuleState.Deactivate;
            for (int index = 0; index < GetEntryList().Count; index++)
            {
                ComplexRuleEntry entry = GetEntryList()[index];
                LinearEntity2d nestedEntity = entry.LinearEntity2d.BaseLinearEntity2d;
                BaseGeometricRule nestedBaseGeometricRule;
                if (nestedEntity != null)
                {
                    nestedBaseGeometricRule = nestedEntity.GeometricRule;
                }
                else
                {
                    nestedBaseGeometricRule = entry.LinearEntity2d.GeometricRule;
                }

                if (nestedBaseGeometricRule != null)
                {
                    nestedBaseGeometricRule.RuleState = RuleState.Deactivate;
                    ComplexProfileToProfilesRule compositeRule = nestedBaseGeometricRule as ComplexProfileToProfilesRule;
                    if (compositeRule != null)
                    {
                        ComplexRuleHelper composite = new ComplexRuleHelper(compositeRule);
                        composite.Deactivate();
                    }
                }


            }
        }


        /// <summary>
        /// Clears earlier complex statuses first. Any entry with a null or invalid entity makes the
        /// result Invalid at once. A non-complex element is Valid exactly when the target has base
        /// geometry. For a complex, every neighbouring pair of sub-elements that do not meet is
        /// checked, and all overlaps are logged before the state is returned.
        /// </summary>
        internal State CheckIntegrity(LinearElement linearElement)
        {
            ClearComplexErrorMessages();
            State integrityState = State.Valid;
            LinearComplex complexEntity = linearElement as LinearComplex;
            foreach (ComplexRuleEntry entry in GetEntries())
            {
                if (entry.LinearEntity2d == null || entry.LinearEntity2d.State == State.Invalid)
                {
                    return State.Invalid;
                }
            }
            if (complexEntity == null)
            {
                if (TargetLinearEntity.BaseGeometry == null)
                {
                    return State.Invalid;
                }
                if (TargetLinearEntity.BaseGeometry != null)
                {
                    return State.Valid;
                }
            }
            LinearElement[] subElements = complexEntity.GetSubLinearElements();
            for (int index = 0; index < subElements.Length; index++)
            {
                if (index < subElements.Length - 1)
                {
                    LinearElement toCheck = subElements[index];
                    LinearElement nextElement = subElements[index + 1];
                    if (!ComparisonHelpers.PointsNearEqual(toCheck.EndPoint.Coordinates, nextElement.StartPoint.Coordinates))
                    {
                        // The next start is projected onto the current element. For example, if
                        // the current element runs from 0 to 100 and the next one starts 80 along
                        // it, the projection falls strictly inside and is logged as an overlap at
                        // that point.
                        LinearPoint projection = toCheck.ProjectPointOnPerpendicular(nextElement.StartPoint.Coordinates);
                        
                        if (!projection.IsOnExtension && 
                            !ComparisonHelpers.DistancesNearEqual(projection.DistanceAlong, 0) &&
                            !ComparisonHelpers.DistancesNearEqual(projection.DistanceAlong, toCheck.Length) &&
                            !ComparisonHelpers.PointsNearEqual(toCheck.EndPoint.Coordinates, nextElement.StartPoint.Coordinates)
                            )
                        {
                            LogIntegrityMessage(ComplexErrorMessages.Overlap, projection.Coordinates);
                            integrityState = State.Invalid;
                        }

                        // A projection before the current element's start, by more than the
                        // tolerance, also counts as an overlap and is logged at the point on the
                        // extension.
                        if (projection.IsOnExtension && projection.DistanceOnExtension < 0 && !ComparisonHelpers.DistancesNearEqual(projection.DistanceOnExtension, 0))
                        {
                            LogIntegrityMessage(ComplexErrorMessages.Overlap, projection.PointOnExtension);
                            integrityState = State.Invalid;
                        }

                    }
                }
            }
            return integrityState;

        }

        /// <summary>
        /// The values are used as status codes on the parent rule. Clearing and logging both go
        /// through this enum, so a new value is picked up by both.
        /// </summary>
        internal enum ComplexErrorMessages
        {
            Overlap = 1
        }

        /// <summary>
        /// Removes every status code this enum defines from the parent rule. The parent rule must
        /// be an EnhancedRule for this to work.
        /// </summary>
        private void ClearComplexErrorMessages()
        {
            Array errorValues = Enum.GetValues(typeof(ComplexErrorMessages));

            for (int i = 0; i < errorValues.Length; i++)
            {
                (m_parentRule as EnhancedRule).RemoveObjectStatus((uint)(ComplexErrorMessages)errorValues.GetValue(i));
            }
        }

        /// <summary>
        /// Builds an error status under the integrity category. Only Overlap gets localized short
        /// and long messages; other codes leave them null. The status is attached at the given
        /// location in the target's space.
        /// </summary>
        private void LogIntegrityMessage(ComplexErrorMessages messageCode, DPoint3d locationPoint)
        {
            string categoryMessage = "Integrity Check";
            string logCode = "Error";
            string longMessage = null;
            string shortMessage = null;
            ObjectStatusCategory.ObjectStatusCategoryType categoryType = ObjectStatusCategory.ObjectStatusCategoryType.Error;

            switch (messageCode)
            {
                case ComplexErrorMessages.Overlap:
                   
                    categoryType = ObjectStatusCategory.ObjectStatusCategoryType.Error;
                    shortMessage = StringLocalizer.Instance.GetLocalizedString("LogIntegrity_ShortMessage");
                    longMessage = StringLocalizer.Instance.GetLocalizedString("LogIntegrity_LongMessage");
                    break;
                default:
                    break;
                
            }
            
            (m_parentRule as BaseGeometricRule)
                .AddGeometricObjectStatus(categoryMessage, categoryType, (uint)messageCode, logCode,
                shortMessage, longMessage, locationPoint, this.TargetLinearEntity.GeometricSpace);
        }

        #endregion
    }
}
