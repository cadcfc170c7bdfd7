using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects.Schema;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.EC.Persistence;
using Bentley.Logging;
using Bentley.ECSystem.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A rule that connects a complex LinearEntity2d to some complex LinearEntity2d.
    /// </summary>
    public class ComplexLinElemToLinearEntity2dRule : BaseLinElemHorizontalRule, IGeometryTagProvider, IComplexRule
    {
        private List<GeometryTagBucket> m_tags;
        private bool m_impactOnProfileGeometryOnly;
        [DoNotCopy]
        private ComplexRuleHelper m_internalComplexRule;
        private ILogger m_logger;

        public static readonly Guid TAG_ComplexForGroupProfile = new Guid("{A24CF949-07F2-4d76-93D3-3B3A40795C51}");

        CivilModel IComplexRule.CivilModel
        {
            get { return CivilModel; }
        }

        /// <summary>
        /// A code generator workaround method.
        /// </summary>
        /// <returns></returns>
        internal static ComplexLinElemToLinearEntity2dRule Create()
        {
            return new ComplexLinElemToLinearEntity2dRule();
        }

        /// <summary>
        /// A code generator workaround constructor.
        /// </summary>
        protected ComplexLinElemToLinearEntity2dRule()
        {
            // The helper is built in every constructor, and the property also builds it lazily
            // because the field is not copied.
            m_internalComplexRule = new ComplexRuleHelper(this);
        }

        public ComplexLinElemToLinearEntity2dRule(CivilModel civilModel, LinearEntity2dInPlan[] linearEntities2dInPlan, ComplexRuleEntry.DirectionEnum[] directions, ILinearEntity2dFactory factory) :
            this(civilModel, new List<LinearEntity2dInPlan>(linearEntities2dInPlan), new List<ComplexRuleEntry.DirectionEnum>(directions), factory)
        { }

        public ComplexLinElemToLinearEntity2dRule(CivilModel civilModel, IList<LinearEntity2dInPlan> linearEntities2dInPlan, IList<ComplexRuleEntry.DirectionEnum> directions, ILinearEntity2dFactory factory) : base(civilModel)
        {
            Initialize(DirectionLinearEntityPairSet.FromLists(linearEntities2dInPlan, directions));
            CreateGeometry(factory, true);
        }

        internal ComplexLinElemToLinearEntity2dRule(CivilModel civilModel, IList<LinearEntity2d> linearEntities2dInPlan, IList<ComplexRuleEntry.DirectionEnum> directions, ILinearEntity2dFactory factory) : base(civilModel)
        {
            Initialize(DirectionLinearEntityPairSet.FromLists(linearEntities2dInPlan, directions));
            CreateGeometry(factory, true);
        }

        internal ComplexLinElemToLinearEntity2dRule(CivilModel civilModel, DirectionLinearEntityPairSet pairs, ILinearEntity2dFactory factory) : base(civilModel)
        {
            Initialize(pairs);
            CreateGeometry(factory, true);
        }

        public ComplexLinElemToLinearEntity2dRule(CivilModel civilModel, IList<LinearEntity2dInPlan> linearEntities2dInPlan, IList<ComplexRuleEntry.DirectionEnum> directions, LinearEntity2d target) : base(civilModel, target)
        {
            Initialize(DirectionLinearEntityPairSet.FromLists(linearEntities2dInPlan, directions));
            UpdateGeometry();
        }

        public ComplexLinElemToLinearEntity2dRule(CivilModel civilModel) : base(civilModel)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
        }

        #region Construction initialization

        /// <summary>
        /// Initializes the object that keeps the reference list.
        /// </summary>
        /// <param name="pairs"></param>
        private void Initialize(DirectionLinearEntityPairSet pairs)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
            for (int i = 0; i < pairs.Count; i++)
            {
                DirectionLinearEntityPair pair = pairs[i];
                RuleReferenceList.Add(this, pair.Direction, i, pair.Entity);
            }
        }

        #endregion

        #region Reference access

        public ComplexRuleHelper ComplexRuleHelper
        {
            get
            {
                if (m_internalComplexRule == null)
                {
                    m_internalComplexRule = new ComplexRuleHelper(this);
                }
                return m_internalComplexRule;
            }
        }

        public IEnumerable<LinearEntity2dInPlan> LinearEntity2dInPlanList
        {
            get
            {
                foreach (var reference in GetEntries())
                {
                    yield return reference.ReferencedObject as LinearEntity2dInPlan;
                }
            }
        }

        public int LinearEntity2dInPlanCount
        {
            get
            {
                return ComplexRuleHelper.LinearEntity2dCount;
            }
        }

        /// <summary>
        /// Gets the reference list to access for modifications.
        /// </summary>
        private RuleInterestAccessor<ComplexLinElemToLinearEntity2dRuleEntry> ComplexEntityList
        {
            get
            {
                return RuleReferenceList;
            }
        }

        #endregion

        #region IComplexRule

        /// <summary>
        /// All enries in this rule.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ComplexRuleEntry> GetEntries()
        {
            return ComplexRuleHelper.GetEntries();
        }

        /// <summary>
        /// All enries in this rule.
        /// </summary>
        /// <returns></returns>
        public IList<ComplexRuleEntry> GetNestedEntryList()
        {
            return ComplexRuleHelper.GetNestedEntryList();
        }

        /// <summary>
        /// All enries in this rule.
        /// </summary>
        /// <returns></returns>
        public IList<ComplexRuleEntry> GetEntryList()
        {
            return ComplexRuleHelper.GetEntryList();
        }

        /// <summary>
        /// All enries in this rule at the tested location.
        /// </summary>
        /// <param name="direction">The direction to be tested. <see cref="ComplexRuleEntry.DirectionEnum"/></param>
        /// <param name="testedGeometry">The location of the tested geometry.</param>
        /// <returns></returns>
        public IList<ComplexRuleEntry> GetNestedEntryList(ComplexRuleEntry.DirectionEnum direction, LinearElement testedGeometry)
        {
            return new List<ComplexRuleEntry>(GetNestedEntries(direction, testedGeometry));
        }

        internal IEnumerable<ComplexRuleEntry> GetNestedEntries(ComplexRuleEntry.DirectionEnum direction, LinearElement testGeometry)
        {
            return ComplexRuleHelper.GetNestedEntries(direction, testGeometry);
        }

        /// <summary>
        /// Tests if a linear entity is already a child of this complex rule.
        /// </summary>
        /// <param name="entityToTest">The linear entity to test.</param>
        /// <returns>True, if this linear entity is already in the complex rule.</returns>
        public bool IsLinearEntityEmbedded(LinearEntity2d entityToTest)
        {
            return ComplexRuleHelper.IsLinearEntityEmbedded(entityToTest);
        }

        /// <summary>
        /// Tests if a linear entity is a valid entity, that can be added to this complex rule.
        /// </summary>
        /// <param name="entityToTest">The linear entity to test.</param>
        /// <returns>True, if this linear entity could be added.</returns>
        public bool IsLinearEntityEligibleForAppend(LinearEntity2d entityToTest)
        {
            // An entity is not eligible when it is the target or derives from the target, since
            // that would make the alignment contain itself.
            if (TargetGeometricEntity == entityToTest)
            {
                return false;
            }
            if (TargetGeometricEntity == entityToTest.BaseLinearEntity2d)
            {
                return false;
            }
            return !IsLinearEntityEmbedded(entityToTest);
        }

        /// <summary>
        /// Tests if a linear entity is a valid entity, that could substitute a already embedded 
        /// entity in the complex rule (for example when splitting)
        /// </summary>
        /// <param name="entityToTest">The linear entity to test.</param>
        /// <returns>True, if this linear entity could substitute.</returns>
        public bool IsLinearEntityEligibleForRedefine(LinearEntity2d entityToTest)
        {
            return ComplexRuleHelper.IsLinearEntityEligibleForRedefine(entityToTest);
        }

        /// <summary>
        /// Tests the entity if the starting point of this entity is connected to the target entity. This method takes the 
        /// direction of the tested linear entity into account.
        /// </summary>
        /// <param name="entityToTest">The linear entity to test.</param>
        /// <param name="isReverse">True if the tested entity must be reversed in order to be connected.</param>
        /// <returns>True, if this linear entity is tangent and connected to the target entity.</returns>
        public bool IsLinearEntityConnectedAndTangentAtStart(LinearEntity2d entityToTest, ref bool isReverse)
        {
            return ComplexRuleHelper.IsLinearEntityConnectedAndTangentAtStart(entityToTest, ref isReverse);
        }

        /// <summary>
        /// Tests the entity if the ending point of this entity is connected to the target entity. This method takes the 
        /// direction of the tested linear entity into account.
        /// </summary>
        /// <param name="entityToTest">The linear entity to test.</param>
        /// <param name="isReverse">True if the tested entity must be reversed in order to be connected.</param>
        /// <returns>True, if this linear entity is tangent and connected to the target entity.</returns>
        public bool IsLinearEntityConnectedAndTangentAtEnd(LinearEntity2d entityToTest, ref bool isReverse)
        {
            return ComplexRuleHelper.IsLinearEntityConnectedAndTangentAtEnd(entityToTest, ref isReverse);
        }

        /// <summary>
        /// Test whether a point can be inserted.
        /// </summary>
        /// <param name="insertPoint">The point to be inserted.</param>
        /// <returns>True, if this point is a valid vertex to be inserted.</returns>
        public bool CheckIfValidForInsertVertex(DPoint3d insertPoint)
        {
            return ComplexRuleHelper.CheckIfValidForInsertVertex(insertPoint);
        }

        /// <summary>
        /// Gets a linear entity that is embedded by this complex rule.
        /// </summary>
        /// <param name="index">The index in this complex rule starting from 0.</param>
        /// <returns>The LinEntity from this rule. Otherwise null.</returns>
        public LinearEntity2dInPlan GetLinearEntity2dInPlanAt(int index)
        {
            if (index >= 0 && index < ComplexEntityList.Count)
				return ComplexEntityList[index].ReferencedObject as LinearEntity2dInPlan;
			else
				return null;
        }

        /// <summary>
        /// Gets the (not modified) original linear entity, if the requested linear entity
        /// is a base linear entity of a protected linear entity.
        /// </summary>
        /// <param name="linEntity">The linear entity to test.</param>
        /// <param name="index">The index of this linear entity in this complex rule.</param>
        /// <returns>Returns the base LinearEntity, if the tested entity
        /// is a base entity of a protected entity.</returns>
        public LinearEntity2d GetOriginalLinearEntity(LinearEntity2d linEntity, out int index)
        {
            return ComplexRuleHelper.GetOriginalLinearEntity(linEntity, out index);
        }

        /// <summary>
        /// Gets the direction of a single entity by the Nth place in the complex reference list.
        /// </summary>
        /// <param name="index">The index in the complex reference list starting from 0.</param>
        /// <returns>The direction. For example <see cref="ComplexRuleEntry.DirectionEnum.Reverse"/>.</returns>
        public ComplexRuleEntry.DirectionEnum GetDirectionAt(int index)
        {
            if (index >= 0 && index < ComplexEntityList.Count)
				return ComplexEntityList[index].Direction;
			else
            	return ComplexRuleEntry.DirectionEnum.Forward;
        }

        /// <summary>
        /// Appends a linear entity to this complex rule.
        /// <code>
        /// ComplexLinElemToLinearEntity2dRule rule = ComplexLinElemToLinearEntity2dRule.Create();
        /// rule.AddLinearEntity(element, ComplexRuleEntry.DirectionEnum.Forward);
        /// </code>
        /// </summary>
        /// <param name="entity">The linearEntity to be added.</param>
        /// <param name="direction">The direction with wich it should be added.</param>
        /// <returns>The new added entry.</returns>
        public ComplexRuleEntry AddLinearEntity(LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            // Appending uses the current count as the entry index, so the new entry goes after the
            // last piece.
            return RuleReferenceList.Add(this, direction, LinearEntity2dInPlanCount, entity);
        }

        /// <summary>
        /// Gets a LinerarEntity from the complex rule by a end point. DeepSearch is enabled.
        /// </summary>
        /// <param name="nearPnt">The end point.</param>
        /// <returns>The LinEntity. Otherwise null.</returns>
        public ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt)
        {
            return GetLinearEntryFromComplexRuleByPoint(nearPnt, true, false);
        }

        /// <summary>
        /// Gets an entry from the complex rule by two about 3D points. DeepSearch is enabled.
        /// </summary>
        /// <param name="startPnt">The start point.</param>
        /// <param name="endPnt">The end point.</param>
        /// <returns>The entry. Otherwise null.</returns>
        public ComplexRuleEntry GetEntryBy2Points(DPoint3d startPnt, DPoint3d endPnt)
        {
            return ComplexRuleHelper.GetEntryBy2Points(startPnt, endPnt);
        }

        /// <summary>
        /// Gets a LinerarEntity from the complex rule by a point.
        /// </summary>
        /// <param name="nearPnt">The point.</param>
        /// <param name="deepSearch">True if this function should search neasted rules.</param>
        /// <returns>The LinEntity. Otherwise null.</returns>
        public ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt, bool deepSearch)
        {
            return GetLinearEntryFromComplexRuleByPoint(nearPnt, deepSearch, false);
        }

        /// <summary>
        /// Gets a LinerarEntity from the complex rule by a point.
        /// </summary>
        /// <param name="nearPnt">The point.</param>
        /// <param name="deepSearch">True if this function should search neasted rules.</param>
        /// <param name="priorityToBack">True, if the first hit is been prefered. When priorityToBack is not set the last hit is returned.</param>
        /// <returns>The LinEntity. Otherwise null.</returns>
        public ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt, bool deepSearch, bool priorityToBack)
        {
            return ComplexRuleHelper.GetLinearEntryByPoint(nearPnt, deepSearch, priorityToBack);
        }

        private IEnumerable<PointEntity2d> GetPointEntitiesAffectedByRule(LinearEntity2d thisEntity, bool atBeginningOfEntity)
        {
            BaseLinearEntity2dRule baseRule = thisEntity.GeometricRule as BaseLinearEntity2dRule;
            if (baseRule == null)
            {
                yield break;
            }
            IEnumerable<PointEntity2d> affectedPointEntities = baseRule.PointEntitiesAffectedByRule;
            foreach (PointEntity2d pointEntity in affectedPointEntities)
            {
                BasePointEntity2dRule pointEntityRule = pointEntity.GeometricRule as BasePointEntity2dRule;
                if (pointEntityRule == null)
                {
                    continue;
                }
                IEnumerable<GeometricEntity> referencedEntities = pointEntityRule.ReferencedGeometricEntities;
                foreach (GeometricEntity entity in referencedEntities)
                {
                    if ((entity as LinearEntity2d) == TargetLinearEntity)
                    {
                        yield return pointEntity;
                    }
                }
            } 
        }

        /// <summary>
        /// Swaps all referens from anohter entity to this entity.
        /// </summary>
        /// <param name="thisEntity">The entity that should be swapped with the targetentity.</param>
        /// <param name="connectAtBeginning">True if the targetEntity connects to the start of this Entity.</param>
        /// <param name="rulesToDelete">A list where this should add all unnecessary rules (sames rules like SameRule, AngleBasedDivisionRule...).</param>
        /// <param name="modifiedRules">A list where this should add the modified rules.</param>
        public void SwapSnapPointAndReferencesForInsert(LinearEntity2d thisEntity, bool connectAtBeginning, bool removeUnswitchableSnapPoint,
            IList<BaseGeometricRule> rulesToDelete, IList<BaseGeometricRule> modifiedRules)
        {
            ComplexRuleHelper.SwapSnapPointAndReferencesForInsert(thisEntity, connectAtBeginning, removeUnswitchableSnapPoint, rulesToDelete, modifiedRules);
        }

        /// <summary>
        /// Inserts or appends an entity to the complex rule.
        /// </summary>
        /// <param name="thisEntity">The entity to be inserted.</param>
        /// <param name="insertAtBeginning">True, if the entity is connected at the start of the complex rule, otherwise at the end of the complex rule.</param>
        /// <param name="objectTracker"></param>
        public void InsertAppendEntity(LinearEntity2dInPlan thisEntity, bool insertAtBeginning, IObjectTracker objectTracker)
        {
            ComplexRuleHelper.InsertAppendEntity(thisEntity, insertAtBeginning, objectTracker);
        }

        /// <summary>
        /// Inserts an linear entity at a specific position in the complex rule.
        /// </summary>
        /// <param name="index">The position in the complex rule from 0.</param>
        /// <param name="entity">The entity.</param>
        /// <param name="direction">The direction.</param>
        public void InsertLinearEntity2dInPlan(int index, LinearEntity2dInPlan entity, ComplexRuleEntry.DirectionEnum direction)
        {
            InsertLinearEntity(index, entity, direction);
            ComplexRuleHelper.UpdateEntries();
        }

        public ComplexRuleEntry InsertLinearEntity(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            return RuleReferenceList.Insert(this, direction, index, entity);
        }

        /// <summary>
        /// Removes an entity from the complex rule.
        /// After removing PersistChanges is needed.
        /// </summary>
        /// <param name="index">The position in the complex rule starting from 0.</param>
        public void RemoveLinearEntity2d(int index)
        {
            ComplexRuleHelper.RemoveLinearEntity2d(index);
        }

        /// <summary>
        /// Updates the appearance of all LinearEntity2dInPlan in this Complex Rule in their LongSections
        /// and updates the LongSectionSection Nesting.
        /// </summary>
        public void UpdateLinearEntity2dInPlan()
        {
            ComplexRuleHelper.UpdateEntries();
        }

        /// <summary>
        /// Sets an entity to this rule.
        /// </summary>
        /// <param name="index">The position in the complex rule starting from 0.</param>
        /// <param name="entity">The entity.</param>
        /// <param name="direction">The entity direction. Forward by default.</param>
        public void SetLinearEntity2dInPlan(int index, LinearEntity2dInPlan entity, ComplexRuleEntry.DirectionEnum direction)
        {
            ComplexRuleHelper.SetLinearEntity(index, entity, direction);
        }

        /// <summary>
        /// Sets an entity to this rule.
        /// </summary>
        /// <param name="index">The position in the complex rule starting from 0.</param>
        /// <param name="entity">The entity.</param>
        /// <param name="direction">The entity direction. Forward by default.</param>
        public void SetLinearEntity2dInPlanNoReplacementChange(int index, LinearEntity2dInPlan entity, ComplexRuleEntry.DirectionEnum direction)
        {
            ComplexRuleHelper.SetLinearEntityNoReplacementChange(index, entity, direction);
        }

        private MyRuleReferenceListFactory RuleReferenceList
        {
            get
            {
                return new MyRuleReferenceListFactory(this);
            }
        }

        /// <summary>
        /// Sets the reference list of this complex rule.
        /// </summary>
        /// <param name="listOfEntities"></param>
        /// <param name="listOfDirections"></param>
        public void SetLinearEntity2dInPlan(
            IList<LinearEntity2dInPlan> listOfEntities, IList<ComplexRuleEntry.DirectionEnum> listOfDirections)
        {
            SetLinearEntity2dInPlan(DirectionLinearEntityPairSet.FromLists(listOfEntities, listOfDirections));
        }

        /// <summary>
        /// Sets the reference list of this complex rule.
        /// </summary>
        /// <param name="pairs">All linear entities in this rule with their directions.</param>
        internal void SetLinearEntity2dInPlan(DirectionLinearEntityPairSet pairs)
        {
            int i = 0;
            bool add = true;
            // The set is left as it is when the current entries are an unchanged prefix of the new
            // pairs; in that case only the extra pairs are appended, so existing entries keep
            // their tags. When pairs holds fewer items than there are entries, this counts as a
            // mismatch.
            foreach (ComplexLinElemToLinearEntity2dRuleEntry entry in RuleReferenceList)
            {
                if (i >= pairs.Count || !pairs[i].Equals(new DirectionLinearEntityPair(entry)))
                {
                    add = false;
                    break;
                }
                i++;
            }
            // On any mismatch every current piece is reset to normal class before the list is
            // cleared, then all pairs are added again, so the entries get new, higher tags from
            // the counter.
            if (!add)
            {

                foreach (ComplexLinElemToLinearEntity2dRuleEntry entry in RuleReferenceList)
                {
                    entry.LinearEntity2d.GeometryClass = GeometryClass.Normal;
                }

                RuleReferenceList.Clear();
                for (int j = 0; j < pairs.Count; j++)
                {
                    DirectionLinearEntityPair pair = pairs[j];
                    RuleReferenceList.Add(this, pair.Direction, j, pair.Entity);
                }
            }
            else
            {
                for (int j = RuleReferenceList.Count; j < pairs.Count; j++)
                {
                    DirectionLinearEntityPair pair = pairs[j];
                    RuleReferenceList.Add(this, pair.Direction, j, pair.Entity);
                }
            }
        }

        /// <summary>
        /// Sets the last entity of this rule.
        /// </summary>
        /// <param name="entity">The entity.</param>
        /// <param name="direction">The entity direction. Forward by default.</param>
        public void SetLastLinearEntity2dInPlan(LinearEntity2dInPlan entity, ComplexRuleEntry.DirectionEnum direction)
        {
            // With no pieces, nothing is changed.
            if (LinearEntity2dInPlanCount > 0)
            {
                SetLinearEntity2dInPlan(LinearEntity2dInPlanCount - 1, entity, direction);
            }
        }

        public bool DeleteVertex(DPoint3d hitPoint, List<object> modifiedRules, List<object> deletedRules)
        {
            return ComplexRuleHelper.DeleteVertex(hitPoint, modifiedRules, deletedRules, null, null, null);
        }

        public static ComplexLinElemToLinearEntity2dRule CreateFromLineSegmentRuleSplit(
            LineSegmentRule lineRule, PointEntry splitPointEntry,
            List<object> addOrModifiedObjects, List<object> deletedObjects)
        {
            BaseLinearEntity2dRule newLineRule, oldLineRule;
            // The line is split into two forward pieces that are joined under the original line's
            // target entity, so references to that entity stay valid. Returns null when the split
            // fails.
            if (lineRule.Split(splitPointEntry, out newLineRule, out oldLineRule))
            {
                deletedObjects.Add(lineRule);
                addOrModifiedObjects.Add(newLineRule);
                addOrModifiedObjects.Add(oldLineRule);

                LinearEntity2d referenceLinearEntity = lineRule.TargetLinearEntity;
                CivilModel civilModel = lineRule.CivilModel;
                List<LinearEntity2dInPlan> linearEntities = new List<LinearEntity2dInPlan>(2);
                linearEntities.Add((newLineRule.TargetLinearEntity) as LinearEntity2dInPlan);
                linearEntities.Add((oldLineRule.TargetLinearEntity) as LinearEntity2dInPlan);
                List<ComplexRuleEntry.DirectionEnum> directions = new List<ComplexRuleEntry.DirectionEnum>(2);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);
                return new ComplexLinElemToLinearEntity2dRule(civilModel, linearEntities, directions, referenceLinearEntity);
            }
            return null;
        }

        public ComplexRuleEntry SplitEntryUsingIntervals(ComplexRuleEntry entryToSplit, PointEntity2d splitPointEntity, IList<BaseGeometricRule> ruleToDelete)
        {
            return ComplexRuleHelper.SplitEntryUsingIntervals(entryToSplit, splitPointEntity, ruleToDelete);
        }

        public ComplexLinElemToLinearEntity2dRule GetPartial(int startEntryIndex, int endEntryIndex)
        {
            return ComplexRuleHelper.GetPartial(startEntryIndex, endEntryIndex).GeometricRule as ComplexLinElemToLinearEntity2dRule;
        }

        public void ReplacePartial(int startEntryIndex, int endEntryIndex, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction, IList<Object> removedEntityList)
        {
            // The indexes are swapped only for a reverse replacement given from high to low; a
            // forward call with start greater than end removes nothing in the loop below.
            if (startEntryIndex > endEntryIndex && direction == ComplexRuleEntry.DirectionEnum.Reverse)
            {
                int i = startEntryIndex;
                startEntryIndex = endEntryIndex;
                endEntryIndex = i;
            }

            // Entries are removed from the highest index down so the lower indexes stay valid
            // while removing. A start index of -1 skips all removal and then inserts at the front.
            for (int index = endEntryIndex; index >= startEntryIndex && startEntryIndex != -1; index--)
            {
                ComplexEntityList.RemoveAt(index);
            }
            if (startEntryIndex == -1)
            {
                startEntryIndex = 0;
            }

            // If the replacing entity is itself a combined alignment, its pieces are spliced in
            // one by one and the wrapper entity is reported in removedEntityList, instead of
            // nesting it as a single piece.
            ComplexLinElemToLinearEntity2dRule complexRule = entity.GeometricRule as ComplexLinElemToLinearEntity2dRule;
            if (complexRule == null)
            {
                InsertLinearEntity(startEntryIndex, entity, direction);
            }
            else
            {
                if (direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    // Forward: inserting each piece at the same index from last to first leaves
                    // them in their original order. For pieces A, B, C the result reads A, B, C.
                    for (int i = complexRule.ComplexEntityList.Count - 1; i >= 0; i--)
                    {
                        ComplexRuleEntry entry = complexRule.ComplexEntityList[i];
                        InsertLinearEntity(startEntryIndex, entry.LinearEntity2d, entry.Direction);
                    }
                }
                else
                {
                    // Reverse: inserting from first to last at the same index gives the reversed
                    // order, and each piece's direction is flipped. A forward, B reverse becomes B
                    // forward, A reverse.
                    for (int i = 0; i < complexRule.ComplexEntityList.Count; i++)
                    {
                        ComplexRuleEntry entry = complexRule.ComplexEntityList[i];
                        ComplexRuleEntry.DirectionEnum direc = entry.Direction == ComplexRuleEntry.DirectionEnum.Forward ? ComplexRuleEntry.DirectionEnum.Reverse : ComplexRuleEntry.DirectionEnum.Forward;
                        InsertLinearEntity(startEntryIndex, entry.LinearEntity2d, direc);
                    }
                }
                removedEntityList.Add(entity);
            }
            // Entry numbering and section nesting are refreshed only once, after all insertions.
            ComplexRuleHelper.UpdateEntries();
        }

        public bool SplitEntry(IObjectSpace objectSpace, ComplexRuleEntry entryToSplit, PointEntry splitPointEntry)
        {
            return ComplexRuleHelper.SplitEntry(objectSpace, entryToSplit, splitPointEntry);
        } 
        #endregion

        #region Overriding LinearEntity2dGeometricRule

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (TargetLinearEntity == null)
            {
                report.AddLog(true, this, " : Missing TargetLinearEntity.");
                return;
            }
            LinearComplex complex = TargetLinearEntity.BaseGeometry as LinearComplex;

            foreach (ComplexLinElemToLinearEntity2dRuleEntry entry in ComplexEntityList)
            {
                if (entry.LinearEntity2d == null || entry.LinearEntity2d.State == State.Invalid)
                {
                    report.AddLog(true, this, entry.LinearEntity2d?.DebugID + " : cmplxToLin.LinearEntity2dInPlan is Invalid.");
                }
            }

            // The second check repeats the first, so the message about a wrong geometry type
            // cannot be logged.
            if (complex == null)
            {
                if (TargetLinearEntity.BaseGeometry == null)
                {
                    report.AddLog(true, this, " : Missing TargetLinearEntity.BaseGeometry.");
                }
                else if (TargetLinearEntity.BaseGeometry == null)
                {
                    report.AddLog(true, this, " : TargetLinearEntity.BaseGeometry isn't " + nameof(LinearElement) + ".");
                }
                return;
            }
            LinearElement[] elements = complex.GetSubLinearElements();

            for (int i = 0; i < elements.Length; i++)
            {
                if (i < elements.Length - 1)
                {
                    LinearElement backElement = elements[i];
                    LinearElement aheadElement = elements[i + 1];

                    if (!ComparisonHelpers.PointsNearEqual(backElement.EndPoint.Coordinates, aheadElement.StartPoint.Coordinates))
                    {
                        // Test if One Point are next someone else.
                        LinearPoint startLocation = backElement.ProjectPointOnPerpendicular(aheadElement.StartPoint.Coordinates);
                        // Sub elements whose ends do not meet are only reported as warnings. A gap
                        // is reported when the next start point projects inside the previous
                        // element, away from both of its ends, or before the previous element's
                        // start on its extension.
                        if (startLocation != null)
                        {
                            if (!startLocation.IsOnExtension
                                && !ComparisonHelpers.DistancesNearEqual(startLocation.DistanceOnExtension, 0)
                                && !ComparisonHelpers.DistancesNearEqual(startLocation.DistanceOnExtension, backElement.Length)
                                && !ComparisonHelpers.PointsNearEqual(backElement.EndPoint.Coordinates, aheadElement.StartPoint.Coordinates))
                            {
                                report.AddLog(false, this, " : !ComparisonHelpers.PointsNearEqual (backElement.EndPoint.Coordinates, aheadElement.StartPoint.Coordinates).");
                            }
                            if (startLocation.IsOnExtension && startLocation.DistanceOnExtension < 0 && !ComparisonHelpers.DistancesNearEqual(startLocation.DistanceOnExtension, 0))
                            {
                                report.AddLog(false, this, " : startLocation.IsOnExtension && startLocation.DistanceOnExtension < 0 && !ComparisonHelpers.DistancesNearEqual (startLocation.DistanceOnExtension, 0).");
                            }
                        }
                        else
                        {
                            report.AddLog(false, this, " : startLocation == null");
                        }
                    }
                }
            }
        }

        protected override ReparationStatus Repair()
        {
            // A rule without a target is reported as repaired without further work.
            if (TargetLinearEntity == null)
            {
                return ReparationStatus.Success;
            }
            return base.Repair();
        }

        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());

                }
                return m_logger;
            }
        }

        protected override bool WantToOverrideGeommetryClass
        {
            get
            {
                return true;
            }
        }

        public override GeometryClass GeometryClass
        {
            get
            {
                return GeometryClass.Normal;
            }
        }

        protected override void RemoveReferenceEntityInternal(Entity referencedEntity)
        {
            LinearEntity2d linEntity = referencedEntity as LinearEntity2d;
            if (linEntity != null)
            {
                linEntity.GeometryClass = GeometryClass.Normal;
            }
            base.RemoveReferenceEntityInternal(referencedEntity);
        }

        /// <summary>
        /// The tag cache is dropped first so tags are computed again against the new geometry the
        /// next time they are asked for.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            m_tags = null;
            List<LinearElement> elements = new List<LinearElement>();

            foreach (ComplexRuleEntry complexRuleEntry in ComplexEntityList)
            {
                if (complexRuleEntry.LinearEntity2d != null)
                {
                    LinearEntity2d entityInPlan = complexRuleEntry.LinearEntity2d;
                    // A valid piece that is not exactly one interval is drawn as construction; an
                    // invalid piece, or one with exactly one interval, is set back to normal.
                    if (entityInPlan.IntervalsCount != 1 && entityInPlan.State == State.Valid)
                    {
                        entityInPlan.GeometryClass = GeometryClass.Construction;
                    }
                    else
                    {
                        entityInPlan.GeometryClass = GeometryClass.Normal;
                    }
                    elements.AddRange(complexRuleEntry.GetElementsAndUpdateNumber());
                }
            }

            // With no usable pieces the caller gets null, and EvaluateTarget marks the target
            // invalid.
            if (elements.Count == 0)
            {
                return null;
            }

            LinearComplex totalComplex = new LinearComplex(elements.ToArray());   
            // The pieces may be combined alignments themselves, so the joined result is flattened
            // into one level of sub elements.
            return Helpers.CreateUnnestedLinearElement(totalComplex);
        }

        private void GetValidGeometryTags(out List<GeometryTagBucket> tags, LinearElement testGeometry)
        {
            Log.debug(this.GetType().ToString() + "GetValidGeometryTags");
            tags = new List<GeometryTagBucket>();
            int index = 0;

            foreach (ComplexRuleEntry entry in ComplexEntityList)
            {
                LinearEntity2d entity = entry.ReferencedObject as LinearEntity2d;

                LinearComplex complex = null;
                if (entity != null)
                {
                    complex = entity.Geometry as LinearComplex;
                }

                if (complex != null)
                {
                    ComplexLinElemToLinearEntity2dRule rule = null;
                    // A piece derived from a combined alignment takes its tags from the base
                    // entity, so the tags follow the base pieces.
                    if (entity.BaseLinearEntity2d != null)
                    {
                        rule = entity.BaseLinearEntity2d.GeometricRule as ComplexLinElemToLinearEntity2dRule;
                    }
                    if (rule != null)
                    {
                        AddGeometryTagsForEntity(tags, entry, ref index, entry.Direction, entity.BaseLinearEntity2d, complex);
                    }
                    else
                    {
                        AddGeometryTagsForEntity(tags, entry, ref index, entry.Direction, entity, testGeometry);
                    }
                }
                else
                {
                    AddGeometryTagsForEntity(tags, entry, ref index, entry.Direction, entity, testGeometry);
                }
            }
        }

        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            if (m_tags == null)
            {
                GetValidGeometryTags(out m_tags, TargetLinearEntity.BaseGeometry);
            }

            // An empty tag list is stored as null, so every later call computes the tags again and
            // callers must allow for null.
            if (m_tags.Count == 0)
            {
                m_tags = null;
            }
            return m_tags;
        }
        
        public LinearEntity2dInPlan GetLinearEntity2dRepresentedBy(LinearElement subElement)
        {
            foreach(LinearEntity2dInPlan linEntity2dInPlan in LinearEntity2dInPlanList)
            {
                if(ComplexRuleHelper.WholeOfGeometryIsPartOf(subElement, linEntity2dInPlan.BaseGeometry))
                {
                    return linEntity2dInPlan;
                }
            }
            return null;
        }

        public IList<GeometryTagBucket> GetGeometryTagsForSubLinearComponent(LinearEntity2dInPlan subObject)
        {
            List<GeometryTagBucket> buckets = new List<GeometryTagBucket>();

            ComplexRuleEntry currentEntry = ComplexRuleHelper.GetEntryByLinearEntity(subObject);
            
            if(currentEntry != null)
            {
                // The entry tag names the piece when it is set; otherwise the entity ID is used.
                // AddGeometryTagsForEntity uses the same rule, so the names match and IsRelatedTo
                // can compare them.
                string entryName = (currentEntry.ElementTag != -1) ? currentEntry.ElementTag.ToString() : subObject.EntityID;

                if (subObject.Geometry is LinearComplex)
                {
                    List<GeometryTagBucket> tagsForEntity = subObject.GetValidGeometryTags(subObject.Geometry);
                    if (tagsForEntity == null)
                    {
                        return buckets;
                    }
                    foreach (GeometryTagBucket bucket in tagsForEntity)
                    {
                        GeometryTag tag = new GeometryTag(entryName, entryName, bucket.GeometryTag);
                        buckets.Add(new GeometryTagBucket(bucket.SourceIndex, tag));
                    }
                }
                else
                {
                    GeometryTag tag = new GeometryTag(entryName, entryName);
                    buckets.Add(new GeometryTagBucket(1, tag));
                }
            }
            
            // GetValidGeometryTags returns null when no tags exist, so an empty list is used in
            // that case.
            List<GeometryTagBucket> tags = GetValidGeometryTags() ?? new List<GeometryTagBucket>();
            List<GeometryTagBucket> removeObjs = new List<GeometryTagBucket>();
            foreach (GeometryTagBucket bucket in tags)
            {
                foreach (GeometryTagBucket refTag in buckets)
                {
                    if (bucket.GeometryTag.IsRelatedTo(refTag.GeometryTag))
                    {
                        removeObjs.Add(bucket);
                    }
                }
            }

            // When every combined tag belongs to the requested piece, an empty list is returned
            // instead of all tags.
            if (tags.Count == removeObjs.Count)
            {
                removeObjs = new List<GeometryTagBucket>();
            }
            return removeObjs;
        }

        private void AddGeometryTagsForEntity(List<GeometryTagBucket> tags, ComplexRuleEntry entry, ref int index, ComplexRuleEntry.DirectionEnum direction,
            LinearEntity2d entity, LinearElement testGeometry)
        {

            LinearComplex complex = entity.Geometry as LinearComplex;
            IGeometryTagProvider entityProvider = entity.GeometricRule as IGeometryTagProvider;
            string entryName = (entry.ElementTag != -1) ? entry.ElementTag.ToString() : entry.LinearEntity2d.EntityID;

            if (entityProvider != null)
            {
                List<GeometryTagBucket> tagsForEntity = entityProvider.GetValidGeometryTags();
                if (tagsForEntity != null)
                {
                    // Reversed pieces have their tag list copied before reversing, so the
                    // provider's cached list stays unchanged.
                    if (direction == ComplexRuleEntry.DirectionEnum.Reverse)
                    {
                        tagsForEntity = new List<GeometryTagBucket>(tagsForEntity);
                        tagsForEntity.Reverse();
                    }

                    foreach (GeometryTagBucket bucket in tagsForEntity)
                    {
                        LinearElement entityChild = entityProvider.GetGeometryFromTag(bucket.GeometryTag);
                        if (entityChild != null && ComplexRuleHelper.PartOfGeometryIsPartOf(entityChild, testGeometry))
                        {
                            GeometryTag tag = new GeometryTag(entryName, entryName, bucket.GeometryTag);
                            // index counts across all pieces, so source indexes run 1, 2, 3 …
                            // along the whole combined alignment in drive direction.
                            tags.Add(new GeometryTagBucket(++index, tag));
                        }
                    }
                }
            }
            else if (complex != null)
            {
                LinearElement[] subElements = complex.GetNestedSubLinearElements();

                if (direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    for (int i = 0; i < subElements.Length; i++)
                    {
                        if (ComplexRuleHelper.PartOfGeometryIsPartOf(subElements[i], testGeometry))
                        {
                            // The sub element index stays the piece's own index, so a reversed
                            // piece with three sub elements is tagged 2, 1, 0 while its source
                            // indexes still rise.
                            GeometryTag tag = new GeometryTag(entryName, entryName, GeometryTag.CreateForIndex(i));
                            tags.Add(new GeometryTagBucket(++index, tag));
                        }
                    }
                }
                else
                {
                    for (int i = subElements.Length - 1; i >= 0; i--)
                    {
                        if (ComplexRuleHelper.PartOfGeometryIsPartOf(subElements[i], testGeometry))
                        {
                            GeometryTag tag = new GeometryTag(entryName, entryName, GeometryTag.CreateForIndex(i));
                            tags.Add(new GeometryTagBucket(++index, tag));
                        }
                    }
                }
            }
            else
            {
                if (ComplexRuleHelper.PartOfGeometryIsPartOf(entity.Geometry, testGeometry))
                {
                    GeometryTag tag = new GeometryTag(entryName, entryName);
                    tags.Add(new GeometryTagBucket(++index, tag));
                }
            }
        }

        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            return Linear2dReferenceInterest.IntervalGeometry;
        }

        /// <summary>
        /// Builds the Profile of this complex rule.
        /// </summary>
        private void BuildComplexProfile(IObjectTracker objectTracker)
        {
            // This method should only applied to complex LongSectionSpaces
            if (!(TargetLinearEntity is LinearEntity2dInPlan))
                return;
            LinearEntity2dInPlan targetLinEntity = TargetLinearEntity as LinearEntity2dInPlan;

            if (targetLinEntity.LongSectionSpace == null)
                return;

            // The profile pass is skipped entirely when no piece has an active profile or an
            // earlier associated profile.
            int validCount = 0;
            foreach (ComplexLinElemToLinearEntity2dRuleEntry rule in ComplexEntityList)
            {
                if (rule.LinearEntity2d != null)
                {
                    LinearEntity2dInPlan linEntity = rule.LinearEntity2dInPlan;
                    if (linEntity.BaseLinearEntity2d != null)
                    {
                        linEntity = linEntity.BaseLinearEntity2d as LinearEntity2dInPlan;
                    }
                    ProfileEntity profileEntity = linEntity.ActiveProfileEntity;
                    if (profileEntity != null || rule.AssociatedProfileEntityInComplexLongSectionSpace != null)
                    {
                        validCount++;
                    }
                }
            }
            if (validCount == 0)
            {
                return;
            }

            // shift is the station where the current piece begins along the combined alignment.
            // For pieces 120 and 80 long, the second profile is moved 120 along X and a third
            // would be moved 200.
            double shift = 0;


            foreach (ComplexLinElemToLinearEntity2dRuleEntry rule in ComplexEntityList)
            {
                bool evaluated = false;

                if (rule.LinearEntity2d != null)
                {
                    LinearEntity2dInPlan linEntity = rule.LinearEntity2dInPlan;
                    Bentley.RalmeNo.LinearGeometry.ProfileElement profLinear = rule.GetProfile();
                    if (profLinear != null)
                    {
                        profLinear = profLinear.GetShiftedProfileAlongX(shift);
                    }

                    // A piece without a profile makes its earlier associated profile in the
                    // combined section invalid and construction, instead of deleting it.
                    if (profLinear == null)
                    {
                        if (rule.AssociatedProfileEntityInComplexLongSectionSpace != null)
                        {
                            rule.AssociatedProfileEntityInComplexLongSectionSpace.State = Bentley.RalmeNo.GeometryModel.State.Invalid;
                            rule.AssociatedProfileEntityInComplexLongSectionSpace.GeometryClass = GeometryClass.Construction;
                            evaluated = true;
                        }
                    }
                    else
                    {
                        evaluated = true;

                        ProfileEntity complexProfEntity = null;
                        if (linEntity.BaseLinearEntity2d == null)
                        {
                            complexProfEntity = linEntity.ActiveProfileEntity;
                        }
                        else
                        {
                            complexProfEntity = (linEntity.BaseLinearEntity2d as LinearEntity2dInPlan).ActiveProfileEntity;
                        }


                        if (rule.AssociatedProfileEntityInComplexLongSectionSpace != null)
                        {
                            rule.AssociatedProfileEntityInComplexLongSectionSpace.AssignGeometry(profLinear);
                        }
                        else
                        {
                            rule.AssociatedProfileEntityInComplexLongSectionSpace = targetLinEntity.LongSectionSpace.AssignProfileOfComponents(profLinear);
                        }

                        // The associated profile copies the state and class of the piece's active
                        // profile, taken from the base entity when one exists.
                        if (complexProfEntity != null)
                        {
                            rule.AssociatedProfileEntityInComplexLongSectionSpace.State = complexProfEntity.State;
                            rule.AssociatedProfileEntityInComplexLongSectionSpace.GeometryClass = complexProfEntity.GeometryClass;
                        }
                    }
                    if (objectTracker != null && evaluated)
                    {
                        // Persist the rule to be sure that the reference was set into database.
                        objectTracker.PersistChanges(rule);
                    }
                    // The shift grows even for pieces without a profile, so later profiles stay at
                    // their true position along the combined alignment.
                    shift += linEntity.BaseGeometry.Length;
                }
            }
        }

        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // A change batch is treated as profile-only until some change touches the plan
            // geometry; EvaluateTarget then skips rebuilding the plan geometry and only rebuilds
            // the profile.
            m_impactOnProfileGeometryOnly = true;
            foreach (ObjectChangeInfo changeInfo in changeEvents)
            {
                if (HasImpactOnPlanGeometry(changeInfo))
                {
                    m_impactOnProfileGeometryOnly = false;
                    break;
                }
            }
            return TargetEvaluationStatus.Accepted;
        }

        private bool HasImpactOnPlanGeometry(ObjectChangeInfo changeInfo)
        {
            return base.HasImpact(changeInfo);
        }

        private bool HasImpactOnProfileGeometry(ObjectChangeInfo changeInfo)
        {
            LinearEntity2dInPlan linEntity = changeInfo.CLRObject as LinearEntity2dInPlan;
            if (linEntity != null)
            {
                if (linEntity != this.TargetLinearEntity)
                {
                    // Changes to a piece's active 3D entity, or to its plan and profile
                    // relationship, count as profile changes. For the target itself, only a new
                    // link to its long section space counts.
                    if (changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.CLRObject == linEntity.ActiveLinearEntity3d)
                    {
                        return true;
                    }
                    if (changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.RelationClass.Name.Equals("LinearEntity2dInPlan__Active3dByPlanProfileRule"))
                    {
                        return true;
                    }
                }
                if (linEntity == this.TargetLinearEntity && changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.Action == ChangeSetElementState.New && changeInfo.RelationshipChangeInfo.TargetCLRObject == linEntity.LongSectionSpace)
                {
                    return true;
                }
            }
            return false;
        }

        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            return HasImpactOnPlanGeometry(changeInfo) || HasImpactOnProfileGeometry(changeInfo);
        }

        private IEnumerable<RuleImpactOnTarget> GetBaseTargetChangesInternal()
        {
            return base.GetTargetChangesInternal();
        }

        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            foreach (RuleImpactOnTarget ro in GetBaseTargetChangesInternal())
            {
                yield return ro;
            }
            foreach (ComplexLinElemToLinearEntity2dRuleEntry refInt in ComplexEntityList)
            {
                if (refInt.AssociatedProfileEntityInComplexLongSectionSpace != null)
                {
                    yield return new RuleImpactOnTarget(ChangeSetElementState.Modified,
                        refInt.AssociatedProfileEntityInComplexLongSectionSpace, false, false);
                }
            }
        }

        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // The plan geometry is rebuilt only when a plan-affecting change was seen in
            // OnPreEvaluation; the profile is always rebuilt.
            if (!m_impactOnProfileGeometryOnly)
            {
                LinearElement linear = ConstructTarget();
                if (linear == null)
                {
                    TargetLinearEntity.State = State.Invalid; //May be because of an exception behind this point
                }
                else
                {
                    // The result of the integrity check is always overwritten with Valid whenever
                    // geometry was built, so only a null construction leaves the target invalid.
                    TargetLinearEntity.State = ComplexRuleHelper.CheckIntegrity(linear);
                    
                    if(TargetLinearEntity.State != State.Valid)
                    {
                        TargetLinearEntity.State = State.Valid;
                    }
                    // Check Geometry again for changes.
                    if (!TargetLinearEntity.BaseGeometry.Equals(linear))
                    {
                        TargetLinearEntity.AssignGeometryNoClone(linear);
                    }
                }
            }
            // The profile is built after the plan geometry because each piece's profile is shifted
            // by the running plan lengths of the pieces before it.
            BuildComplexProfile(objectSpace);
            if (objectSpace != null)
            {
                objectSpace.PersistChanges(this);
            }
        }

        public override void CascadeDelete(IObjectTracker objectSpace)
        {
            foreach (ComplexLinElemToLinearEntity2dRuleEntry cle in ComplexEntityList)
            {
                if (cle.LinearEntity2d != null)
                {

                    // Each piece is deleted through its base entity when it has one, together with
                    // the base entity's rule, before the combined rule itself is marked.
                    LinearEntity2d entityInPlan = cle.LinearEntity2d.BaseLinearEntity2d != null ? cle.LinearEntity2d.BaseLinearEntity2d : cle.LinearEntity2d;
                    BaseLinearEntity2dRule rule = entityInPlan.GeometricRule as BaseLinearEntity2dRule;
                    if (rule != null)
                    {
                        rule.CascadeDelete(objectSpace);
                    }
                    objectSpace.MarkForDeletion(entityInPlan);
                }
            }

            objectSpace.MarkForDeletion(this);
        }

        #endregion

        #region IGeometryTagProvider implementation

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            return GeometryTag.GetGeometryFromTag(tag,
                GetValidGeometryTags(), TargetLinearEntity.BaseGeometry as LinearComplex);
        }

        #endregion

        #region This rule is not directly referenced by others

        private IEnumerable<GeometricEntity> BaseGetAdditionalRoots()
        {
            return base.GetAdditionalRoots();
        }

        internal override IEnumerable<GeometricEntity> GetAdditionalRoots()
        {
            foreach (GeometricEntity entity in BaseGetAdditionalRoots())
            {
                yield return entity;
            }

            foreach (LinearEntity2dInPlan linEnt in this.LinearEntity2dInPlanList)
            {
                yield return linEnt;
            }
        }

        #endregion

        #region Overriding base members for things

        private IEnumerable<Entity> BaseInternalReferencedEntities
        {
            get { return base.InternalReferencedEntities; }
        }

        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity referencedEntity in BaseInternalReferencedEntities)
                {
                    yield return referencedEntity;
                }

                // All links
                foreach (LinearEntity2dInPlan entity in LinearEntity2dInPlanList)
                {
                    // Only pieces that are not derived from a base entity and have exactly one
                    // interval are referenced by their interval; other pieces add nothing here.
                    if (entity != null && entity.BaseLinearEntity2d == null && entity.IntervalsCount == 1)
                        yield return entity.GetIntervalAt(0);
                }
            }
        }
        #endregion

        public bool InsertLinearElement(LinearEntity2d backElement, int intervalMarkerBack, 
            LinearEntity2d toInsertElement, LinearEntity2d aheadElement, int intervalMarkerAhead)
        {
            return ComplexRuleHelper.InsertLinearElement(backElement, intervalMarkerBack, toInsertElement, aheadElement, intervalMarkerAhead);
        }

        ComplexListAccessor IComplexRule.ComplexEntityListAccessor
        {
            get
            {
                return RuleReferenceList;
            }
        }

        protected override List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfoInternal(out bool needPersist)
        {
            needPersist = false;
            List<Tuple<CurveSetInfo, string>> curveSetInfos = new List<Tuple<CurveSetInfo, string>>();

            foreach (ComplexRuleEntry entry in GetEntries())
            {
                // An entry without a tag gets its position plus one, so the entry at index 0 gets
                // tag 1; the caller must persist when needPersist comes back true.
                if (entry.ElementTag == -1)
                {
                    entry.ElementTag = entry.Index + 1;
                    needPersist = true;
                }

                bool persist = false;
                curveSetInfos.AddRange(entry.GetTargetCurveSetInfo(out persist));
                if (persist)
                {
                    needPersist = true;
                }
            }

            return curveSetInfos;
        }

        /// <summary>
        /// Each access to RuleReferenceList builds a fresh accessor, so its tag counter is
        /// recomputed from the stored entries every time: with entries tagged 3, 7 and 5 the next
        /// new entry gets tag 8. Tags therefore stay unique within one rule as long as entries are
        /// only added through this accessor.
        /// </summary>
        private class MyRuleReferenceListFactory : OrderedNotMandatoryReferencesAccessor<ComplexLinElemToLinearEntity2dRuleEntry>
        {
            private ComplexRuleEntry.DirectionEnum m_direction;
            private int m_index;
            private int m_nextElementTag;

            /// <summary>
            /// The constructor scans the existing entries to seed the tag counter; on an empty list
            /// the maximum stays 0 and the first new entry is tagged 1.
            /// </summary>
            public MyRuleReferenceListFactory(ComplexLinElemToLinearEntity2dRule rule) : base(rule)
            {
                foreach (ComplexRuleEntry entry in this)
                {
                    m_nextElementTag = Math.Max(entry.ElementTag, m_nextElementTag);
                }
                m_nextElementTag++;
            }

            /// <summary>
            /// Create reads the direction and index stored by the last Add or Insert call, so those
            /// fields must be set before AddNew or InsertNew runs, which is the order both callers
            /// keep.
            /// </summary>
            protected override ComplexLinElemToLinearEntity2dRuleEntry Create()
            {
                return new ComplexLinElemToLinearEntity2dRuleEntry(m_rule, m_direction, m_index, m_nextElementTag++);
            }

            public ComplexLinElemToLinearEntity2dRuleEntry Add(IRule rule, ComplexRuleEntry.DirectionEnum direction, int index, LinearEntity2d entity)
            {
                m_direction = direction;
                m_index = index;
                // An entity added as a piece is switched to construction class so it is drawn as
                // part of the combined alignment rather than on its own; removal and a full reset
                // set it back to normal.
                entity.GeometryClass = GeometryClass.Construction;
                return AddNew(ComplexRuleEntry.ReferenceTag, entity);
            }

            public ComplexLinElemToLinearEntity2dRuleEntry Insert(IRule rule, ComplexRuleEntry.DirectionEnum direction, int index, LinearEntity2d entity)
            {
                m_direction = direction;
                m_index = index;
                // Insert goes through the entity's own InsertInComplex instead of setting the
                // geometry class directly as Add does.
                entity.InsertInComplex();
                return InsertNew(index, ComplexRuleEntry.ReferenceTag, entity);
            }
        }
    }
}
