/*
 * Acts as one entry of a complex rule that points at a plan-view linear entity and follows that
 * entry's forward or reverse direction. It supplies the entry's vertical profile, splits or merges
 * line-segment rules, and lists the entry's linear elements and curve-set info in travel order.
 * GetElementsAndUpdateNumberInternal and GetTargetCurveSetInfoInternal pick the same entities: the
 * intervals of an entity with no base that has intervals, otherwise the entity itself. GetInfo
 * mirrors AddElement's direction handling, so the two lists stay aligned one item per element.
 * Merge rewrites this entry's line rule and removes the other entry from its complex rule.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System;
    using System.Collections.Generic;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;

    internal sealed class ComplexLinElemToLinearEntity2dRuleEntry : ComplexRuleEntry
    {
        /// <summary>
        /// Holds the profile entity tied to this entry;
        /// AssociatedProfileEntityInComplexLongSectionSpace reads and writes through it, and
        /// ProfileHolder can swap the whole holder.
        /// </summary>
        private IObjectHolder m_profileEntity = new ObjectHolder();
        private ComplexLinElemToLinearEntity2dRuleEntry() : base()
        {
        }

        internal static ComplexLinElemToLinearEntity2dRuleEntry Create()
        {
            return new ComplexLinElemToLinearEntity2dRuleEntry();
        }

        internal override void DoNotInheritFromComplexRuleEntryInAnOutsideAssembly()
        {
        }

        internal ComplexLinElemToLinearEntity2dRuleEntry(IRule rule, DirectionEnum direction, int index, int tag)
            : base(rule, direction, index, tag)
        { }

        internal ProfileEntity AssociatedProfileEntityInComplexLongSectionSpace
        {
            get
            {
                // A held object of any other type reads back as null.
                return this.m_profileEntity.ObjectReference as ProfileEntity;
            }

            set
            {
                this.m_profileEntity.ObjectReference = value;
            }
        }

        /// <summary>
        /// Get interpretation geometry with segment type alignment elements assigned in plan-view space.
        /// </summary>
        public LinearEntity2dInPlan LinearEntity2dInPlan
        {
            // Null when the referenced entity is not a plan-view entity.
            get { return this.LinearEntity2d as LinearEntity2dInPlan; }
        }

        /// <summary>
        /// SetReference
        /// </summary>
        /// <param name="entity">LinearEntity2dInPlan</param>
        public void SetReference(LinearEntity2dInPlan entity)
        {
            this.SetReferencedObject(entity);
        }

        internal IObjectHolder ProfileHolder
        {
            get
            {
                return this.m_profileEntity;
            }
            set
            {
                this.m_profileEntity = value;
            }
        }

        /// <summary>
        /// Get direction dependent procfile element
        /// </summary>
        /// <returns>ProfileElement</returns>
        public ProfileElement GetProfile()
        {
            // Stays null when the relevant entity has no active profile, and the caller gets null.
            ProfileElement retProfile = null;

            LinearEntity2dInPlan entity = this.LinearEntity2dInPlan;
            ProfileEntity profileEntity = null;

            // With no base entity, the entity's own active profile covers its whole length, so a
            // clone of its geometry is used as it is. The clone keeps the reversal step from
            // changing the stored profile.
            if (null == entity.BaseLinearEntity2d)
            {
                profileEntity = entity.ActiveProfileEntity;
                if (null != profileEntity)
                {
                    retProfile = profileEntity.ProfileGeometry.Clone() as ProfileElement;
                    if (this.Direction == DirectionEnum.Reverse)
                    {
                        // Reversal uses the entity's own geometry length, so a station s measured
                        // forward becomes length minus s.
                        retProfile = retProfile.GetInReverseDirection(entity.BaseGeometry.Length);
                    }
                }
            }
            else
            {
                // With a base entity, the profile belongs to the base, and only the part over this
                // entity's interval is cut out.
                LinearEntity2dInPlan baseEntity = entity.BaseLinearEntity2d as LinearEntity2dInPlan;

                profileEntity = baseEntity.ActiveProfileEntity;
                if (null != profileEntity)
                {
                    retProfile = baseEntity.GetProfileForIntervalExtent(entity, profileEntity, true);
                    // The interval cut can return null, so reversal is skipped in that case.
                    if (null != retProfile && this.Direction == DirectionEnum.Reverse)
                    {
                        retProfile = retProfile.GetInReverseDirection(entity.BaseGeometry.Length);
                    }
                }
            }

            return retProfile;
        }

        protected override bool CheckIfContainSplitableRule()
        {
            // Only entries whose base rule is a line segment take part in splitting.
            return (this.BaseGeometricRule is LineSegmentRule);
        }

        protected override bool SplitEntryRule(PointEntry splitPointEntry, out BaseLinearEntity2dRule backRule, out BaseLinearEntity2dRule aheadRule)
        {
            // The out values are set first so they are null whenever the method returns false.
            backRule = null;
            aheadRule = null;
            LineSegmentRule rule = this.BaseGeometricRule as LineSegmentRule;
            return rule != null ? rule.Split(splitPointEntry, out backRule, out aheadRule) : false;
        }

        /// <summary>
        /// Joins entry2Merge onto this entry by stretching this entry's line segment from its start
        /// to entry2Merge's far end. The method then repoints any neighbouring transition, removes
        /// entry2Merge from its complex rule, and reports what changed. It returns false and
        /// changes nothing when entry2Merge's rule is not a complex rule or is being modified.
        /// </summary>
        internal override bool Merge(ComplexRuleEntry entry2Merge, TwoDSpace twoDspace, List<Object> modifiedRules, List<Object> deletedRules)
        {
            LineSegmentRule rule = null;
            LineSegmentRule rule2Merge = null;

            LinearEntity2d entity = this.LinearEntity2d;
            ComplexRuleEntry.DirectionEnum direction = this.Direction;
            LinearEntity2d entity2Merge = entry2Merge.LinearEntity2d;
            ComplexRuleEntry.DirectionEnum direction2Merge = entry2Merge.Direction;
            IComplexRule complexRule = entry2Merge.GetRule() as IComplexRule;
            if (null == complexRule || complexRule.RuleState == RuleState.Modifying)
            {
                return false;
            }

            // When this entity has no line-segment rule of its own, the rule of its base entity is
            // used.
            rule = entity.GeometricRule as LineSegmentRule;
            if (null == rule && null != entity.BaseLinearEntity2d)
            {
                rule = entity.BaseLinearEntity2d.GeometricRule as LineSegmentRule;
            }

            PointEntry entity1Join;
            // The rule's own point entities are reused when this entry runs forward, or when the
            // line is defined by origin and through-point with a point end. Otherwise a new point
            // is built in twoDspace from the geometry coordinates.
            if (rule != null && (DirectionEnum.Forward == direction ||
                ((rule.LineRule is LineByOriginThroughPointRule) && rule.EndPositionEntry is PointEntry)))
            {
                // In reverse, travel starts at the geometric end, so the end point is the join.
                entity1Join = direction == ComplexRuleEntry.DirectionEnum.Reverse ? (new PointEntry(rule.EndPointEntity2d, true)) : (new PointEntry(rule.StartPointEntity2d, true));
            }
            else
            {
                entity1Join = direction == DirectionEnum.Reverse ?
                    PointEntry.CreateInTwoDSpace(twoDspace, (entity.BaseGeometry.EndPoint.Coordinates)) :
                    PointEntry.CreateInTwoDSpace(twoDspace, (entity.BaseGeometry.StartPoint.Coordinates));
            }

            // Unlike the first entity, entity2Merge itself is replaced by its base here. The base
            // is then what gets deleted at the end.
            rule2Merge = entity2Merge.GeometricRule as LineSegmentRule;
            if (null == rule2Merge && null != entity2Merge.BaseLinearEntity2d)
            {
                rule2Merge = entity2Merge.BaseLinearEntity2d.GeometricRule as LineSegmentRule;
                entity2Merge = entity2Merge.BaseLinearEntity2d;
            }

            PointEntry entity2Join;
            if (rule2Merge != null &&
                (DirectionEnum.Reverse == direction2Merge ||
                ((rule2Merge.LineRule is LineByOriginThroughPointRule) && rule2Merge.EndPositionEntry is PointEntry)))
            {
                // This is the far end of entity2Merge in travel order: its end point going forward
                // and its start point in reverse.
                entity2Join = direction2Merge == DirectionEnum.Reverse ? (new PointEntry(rule2Merge.StartPointEntity2d, true)) : (new PointEntry(rule2Merge.EndPointEntity2d, true));
            }
            else
            {
                entity2Join = (direction2Merge == DirectionEnum.Reverse ?
                    PointEntry.CreateInTwoDSpace(twoDspace, (entity2Merge.BaseGeometry.StartPoint.Coordinates)) :
                    PointEntry.CreateInTwoDSpace(twoDspace, (entity2Merge.BaseGeometry.EndPoint.Coordinates)));
            }

            // entity2Merge: entity1Join -> entity2Join
            // entity: entity1Join <- entity2Join
            if (this.Direction == ComplexRuleEntry.DirectionEnum.Reverse)
            {
                // The join points are in travel order. For a reversed entry, they are swapped so
                // the rebuilt segment follows the rule's own geometric orientation.
                PointEntry tmpEntity = entity2Join;
                entity2Join = entity1Join;
                entity1Join = tmpEntity;
            }

            if (rule != null)
            {
                // The segment definition and the origin-through-point line both run from
                // entity1Join to entity2Join, so the line and its extent agree.
                SegmentDefinition segDef = new SegmentDefinition(entity1Join, entity2Join);
                rule.SetSegmentDefinition(segDef);
                LineByOriginThroughPointRule lineRule =
                    new LineByOriginThroughPointRule(rule.CivilModel, entity1Join, entity2Join);
                rule.SetLineRule(lineRule);
            }

            TransitionRule transition = null;
            int entryIndex = entry2Merge.Index;
            // The neighbour past entry2Merge in its own travel direction. For example, index 3
            // gives 4 going forward and 2 in reverse.
            int delIndex = entryIndex + (DirectionEnum.Forward == direction2Merge ? 1 : (-1));
            if (delIndex < complexRule.ComplexRuleHelper.LinearEntity2dCount)
            {
                ComplexRuleEntry nextEntry = complexRule.ComplexRuleHelper.GetEntryAtIndex(delIndex);
                LinearEntity2d nextEntity = complexRule.ComplexRuleHelper.GetRootSingleLinearEntity(nextEntry, true);
                if (null != rule && null != rule2Merge && null != nextEntity)
                {
                    transition = nextEntity.GeometricRule as TransitionRule;
                    if (null != transition)
                    {
                        // A transition that was bound to the merged-away element is repointed to
                        // the surviving rule's target on whichever side held it.
                        if (transition.AheadElement == rule2Merge.TargetLinearEntity)
                        {
                            transition.SetAheadElement(rule.TargetLinearEntity);
                        }
                        else
                        {
                            transition.SetBackElement(rule.TargetLinearEntity);
                        }
                    }
                }
            }

            // Removal happens after the neighbour lookup, because removing first would shift the
            // indexes.
            complexRule.ComplexRuleHelper.RemoveLinearEntity2d(entryIndex);

            if (rule != null)
            {
                modifiedRules.Add(rule);
            }

            if (transition != null)
            {
                modifiedRules.Add(transition);
            }

            // A complex rule left with no entities is reported as deleted rather than modified.
            if (complexRule.ComplexRuleHelper.LinearEntity2dCount == 0)
            {
                deletedRules.Add(complexRule);
            }
            else
            {
                modifiedRules.Add(complexRule);
            }

            if (rule2Merge != null)
            {
                deletedRules.Add(rule2Merge);
            }
            // entity2Merge is always reported deleted, even when no line-segment rule was found
            // for it.
            deletedRules.Add(entity2Merge);

            return true;
        }

        /// <summary>
        /// Each element is tagged with this entry before it is added, so it can be traced back to
        /// the entry inside the complex.
        /// </summary>
        private void Add(List<LinearElement> elems, LinearElement toAdd)
        {
            this.SetTagInComplex(toAdd);
            elems.Add(toAdd);
        }

        private void AddRange(List<LinearElement> elems, IEnumerable<LinearElement> toAdd)
        {
            foreach (var item in toAdd)
            {
                this.SetTagInComplex(item);
            }
            elems.AddRange(toAdd);
        }

        /// <summary>
        /// Adds the entity's geometry in travel order. Invalid entities and geometry shorter than
        /// POINT_TOLERANCE add nothing.
        /// </summary>
        private void AddElement(List<LinearElement> elems, LinearEntity2d entity)
        {
            LinearElement elem = null;
            if (entity.State == State.Valid)
            {
                elem = entity.BaseGeometry;
            }

            if (elem == null || elem.Length < ComparisonHelpers.POINT_TOLERANCE)
            {
                return;
            }
            // clone
            elem = elem.Clone();

            if (this.Direction == ComplexRuleEntry.DirectionEnum.Forward)
            {
                // Going forward, a complex geometry is flattened one level so its parts are added
                // one by one.
                LinearComplex c = elem as LinearComplex;
                if (c != null)
                {
                    this.AddRange(elems, c.GetSubLinearElements());
                }
                else
                {
                    this.Add(elems, elem);
                }
            }
            else
            {
                // Wrapping in a complex lets Reverse flip both the order and the direction of the
                // parts. If the single wrapped item comes back as a complex, it is unwrapped so
                // the parts are added flat, as in the forward case.
                LinearComplex c = new LinearComplex(new LinearElement[] { elem });
                c.Reverse();
                LinearComplex c1 = c.GetSubLinearElements()[0] as LinearComplex;
                if (c1 != null)
                {
                    this.AddRange(elems, c1.GetSubLinearElements());
                }
                else
                {
                    this.AddRange(elems, c.GetSubLinearElements());
                }
            }
        }

        protected override List<LinearElement> GetElementsAndUpdateNumberInternal()
        {
            List<LinearElement> elems = new List<LinearElement>();
            // The count is reset first so it reads 0 when no element is collected.
            this.NumberOfLinearElements = 0;

            LinearEntity2d entity = this.LinearEntity2d;
            if (null == entity.BaseLinearEntity2d)
            {
                if (entity.IntervalsCount > 0)
                {
                    // Intervals stand in for the entity itself and are marked as construction
                    // geometry as they are added.
                    foreach (LinearEntity2dInPlan entityInterval in entity.Intervals)
                    {
                        entityInterval.GeometryClass = GeometryClass.Construction;
                        this.AddElement(elems, entityInterval);
                    }
                }
                else
                {
                    this.AddElement(elems, entity);
                }
            }
            else
            {
                this.AddElement(elems, entity);
            }

            if (elems.Count > 0)
            {
                LinearComplex c = new LinearComplex(elems.ToArray());
                // The count is the number of sub-elements of a LinearComplex built from the
                // collected list.
                this.NumberOfLinearElements = c.GetSubLinearElements().Length;
            }

            return elems;
        }

        /// <summary>
        /// Appends curve-set info for one entity. needPerist is only ever set to true here, so over
        /// several calls it ends true if any entity asked for it.
        /// </summary>
        private void GetInfo(List<Tuple<CurveSetInfo, string>> elems, LinearEntity2d entity, ref bool needPerist)
        {
            LinearElement elem = null;
            bool perist = false;
            List<Tuple<CurveSetInfo, string>> res = entity.GetCurveSetInfo(out perist);
            if (perist)
            {
                needPerist = true;
            }
            // The entity gave no curve-set info, so one placeholder is added for each element that
            // AddElement would emit. Each placeholder holds null info and this entry's tag, which
            // keeps the info list aligned with the element list.
            if (res == null)
            {
                Tuple<CurveSetInfo, string> item = new Tuple<CurveSetInfo, string>(null, this.m_elementTag.ToString());
                res = new List<Tuple<CurveSetInfo, string>>();
                if (entity.State == State.Valid)
                {
                    elem = entity.BaseGeometry;
                }
                // The same validity and length checks as AddElement apply, so an entity skipped
                // there adds no placeholders here.
                if (null != elem && elem.Length >= ComparisonHelpers.POINT_TOLERANCE)
                {
                    elem = elem.Clone();
                    if (this.Direction == ComplexRuleEntry.DirectionEnum.Forward)
                    {
                        LinearComplex c = elem as LinearComplex;
                        if (c != null)
                        {
                            // One placeholder for each part, matching the forward flattening in
                            // AddElement.
                            for (int i = 0; i < c.SubLinearElementsCount; i++)
                            {
                                res.Add(item);
                            }
                        }
                        else
                        {
                            res.Add(item);
                        }
                    }
                    else
                    {
                        // The same wrap, reverse and unwrap steps as AddElement, used only to
                        // count the parts in reverse order.
                        LinearComplex c = new LinearComplex(new LinearElement[] { elem });
                        c.Reverse();
                        LinearComplex c1 = c.GetSubLinearElements()[0] as LinearComplex;
                        if (c1 != null)
                        {
                            for (int i = 0; i < c1.SubLinearElementsCount; i++)
                            {
                                res.Add(item);
                            }
                        }
                        else
                        {
                            res.Add(item);
                        }
                    }
                }
                elems.AddRange(res);
            }
            else
            {
                foreach (var item in res)
                {
                    // Each entity item gets this entry's tag, followed by "-" and the profile
                    // string when one is present. For example, tag 12 with profile "A" gives
                    // "12-A", and an empty profile gives "12".
                    string profile = item.Item2;
                    string tags = this.m_elementTag.ToString();
                    if (!string.IsNullOrEmpty(profile))
                    {
                        tags += "-" + profile;
                    }
                    Tuple<CurveSetInfo, string> localItem = new Tuple<CurveSetInfo, string>(item.Item1, tags);
                    elems.Add(localItem);
                }
            }
        }

        protected override List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfoInternal(out bool needPersist)
        {
            // Entities are chosen the same way as in GetElementsAndUpdateNumberInternal, but
            // GeometryClass is not changed here.
            needPersist = false;
            List<Tuple<CurveSetInfo, string>> res = new List<Tuple<CurveSetInfo, string>>();
            LinearEntity2d entity = this.LinearEntity2d;
            if (null == entity.BaseLinearEntity2d)
            {
                if (entity.IntervalsCount > 0)
                {
                    foreach (LinearEntity2dInPlan entityInterval in entity.Intervals)
                    {
                        this.GetInfo(res, entityInterval, ref needPersist);
                    }
                }
                else
                {
                    this.GetInfo(res, entity, ref needPersist);
                }
            }
            else
            {
                this.GetInfo(res, entity, ref needPersist);
            }
            return res;
        }
    }
}
