/*
 * Turns the profile entity that a complex rule references into profile elements and curve-set
 * info, and merges two such entries into one. GetElementsAndUpdateNumberInternal and
 * GetTargetCurveSetInfoInternal make the same choice: they walk the entity's intervals when it has
 * no BaseLinearEntity2d and at least one interval, and otherwise use the entity itself. Each
 * usable piece is oriented so its end X is not less than its start X, using GetReversed, and a
 * complex piece is split into its sub-elements. Merge joins this entry's segment with another
 * entry's segment into one span, points a neighbouring transition at the kept segment, removes the
 * other entry from the complex rule, and fills the caller's modified and deleted lists. Splitting
 * is offered only when the geometric rule is a ProfileLineSegmentRule.
 */
using System;
using System.Collections.Generic;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    internal sealed class ComplexProfileToProfilesRuleEntry : ComplexRuleEntry
    {
        internal ComplexProfileToProfilesRuleEntry(IRule rule, DirectionEnum direction, int index, int tag) : base(rule, direction, index, tag) { }

        internal override void DoNotInheritFromComplexRuleEntryInAnOutsideAssembly()
        {
        }

        /// <summary>
        /// Every element goes through SetTagInComplex before it is appended, so each piece this
        /// entry contributes carries the entry's tag.
        /// </summary>
        private void Add(List<ProfileElement> elems, ProfileElement toAdd)
        {
            SetTagInComplex(toAdd);
            elems.Add(toAdd);
        }

        /// <summary>
        /// toAdd is enumerated twice, once to tag and once to append, so it must yield the same
        /// elements both times; the arrays from GetSubProfileElements do.
        /// </summary>
        private void AddRange(List<ProfileElement> elems, IEnumerable<ProfileElement> toAdd)
        {
            foreach (var element in toAdd)
            {
                SetTagInComplex(element);
            }
            elems.AddRange(toAdd);
        }

        /// <summary>
        /// Builds a new element over the same geometry, running from end to start. A line swaps its
        /// endpoints. A parabola keeps its summit and coefficient but swaps its start and end
        /// parameters. An arc swaps its endpoints and negates its sweep angle. A line string
        /// reverses its vertices. A complex reverses each child and also reverses the child order.
        /// Any other element type gives null.
        /// </summary>
        private ProfileElement GetReversed(ProfileElement element)
        {
            ProfileElement retVal = null;
            if (element is ProfileLine)
                retVal = new ProfileLine(element.EndPoint.Coordinates, element.StartPoint.Coordinates);
            else if (element is ProfileParabola p)
                retVal = new ProfileParabola(p.SummitPoint.Coordinates, p.Coefficient, p.EndParameter, p.StartParameter);
            else if (element is ProfileCircularArc c)
                retVal = new ProfileCircularArc(c.EndPoint.Coordinates, c.StartPoint.Coordinates, c.Radius, -c.SweepAngle);
            else if (element is ProfileLineString l)
            {
                List<DPoint3d> points = new List<DPoint3d>(l.LineStringVertices);
                points.Reverse();
                retVal = new ProfileLineString(points.ToArray());
            }
            else if (element is ProfileComplex complex)
            {
                List<ProfileElement> reversedElements = new List<ProfileElement>();
                foreach (ProfileElement element2 in complex)
                {
                    // Inserting at index 0 also reverses the order: for children A, B, C the list
                    // ends as C', B', A'.
                    reversedElements.Insert(0, GetReversed(element2));
                }
                retVal = new ProfileComplex(reversedElements.ToArray());
            }
            return retVal;
        }

        /// <summary>
        /// Returns false and adds nothing when the entity is not Valid, has no base geometry, or is
        /// shorter than TRIMMING_LENGTH_TOLERANCE. For example, a line from X=100 to X=40 has an
        /// end X below its start X, so it is added as a line from X=40 to X=100.
        /// </summary>
        private bool AddElement(List<ProfileElement> elems, ProfileEntity entity)
        {
            ProfileElement element = null;
            if (entity.State == State.Valid)
                element = entity.BaseProfileGeometry;
            if (element == null || element.Length < ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE)
                return false;
            // The list receives elements built from this clone, never the entity's own
            // BaseProfileGeometry object.
            element = element.Clone() as ProfileElement;
            if (element.EndPoint.Coordinates.X < element.StartPoint.Coordinates.X)
            {
                ProfileElement elem = GetReversed(element);
                // A complex result is flattened one level into its sub-elements, so the caller
                // counts and tags each piece separately.
                if (elem is ProfileComplex complex)
                {
                    AddRange(elems, complex.GetSubProfileElements());
                }
                else
                {
                    Add(elems, elem);
                }
            }
            else
            {
                if (element is ProfileComplex complex)
                {
                    AddRange(elems, complex.GetSubProfileElements());
                }
                else
                {
                    Add(elems, element);
                }
            }

            return true;
        }

        /// <summary>
        /// NumberOfLinearElements is reset first, so a null entity or an entity with no usable
        /// piece leaves it at 0. In the interval branch, each interval that adds geometry is marked
        /// as Construction geometry.
        /// </summary>
        protected override List<LinearElement> GetElementsAndUpdateNumberInternal()
        {
            List<ProfileElement> elems = new List<ProfileElement>();
            ProfileEntity pe = ProfileEntity;
            NumberOfLinearElements = 0;

            if (pe == null)
                return new List<LinearElement>();
            if (pe.BaseLinearEntity2d == null && pe.IntervalsCount > 0)
            {
                foreach (var k in pe.Intervals)
                {
                    var entity = k as ProfileEntity;
                    if (AddElement(elems, entity))
                    {
                        entity.GeometryClass = GeometryClass.Construction;
                    }
                }
            }
            else
            {
                // A NonExistent entity contributes nothing; any other state is still filtered by
                // AddElement.
                if (pe.State != State.NonExistent)
                    AddElement(elems, pe);
            }
            if (elems.Count > 0)
            {
                // The count comes from the unnested complex, not from elems, so nested pieces are
                // counted at their leaf level. If unnesting does not give a ProfileComplex, the
                // count is 1. The list returned below is still the flat elems.
                ProfileComplex pc = Helpers.CreateUnnestedProfileElement(new ProfileComplex(elems.ToArray())) as ProfileComplex;
                NumberOfLinearElements = pc != null ? pc.GetSubProfileElements().Length : 1;
            }

            return new List<LinearElement>(elems);
        }

        /// <summary>
        /// Appends one tuple per piece and sets needPerist when the entity asks for it, but never
        /// clears it. When the entity has no curve-set info, one shared tuple (null info, entry
        /// tag) is added as many times as AddElement would add pieces for that entity: one per
        /// sub-element of a complex, one otherwise, and none for an invalid or too-short entity.
        /// </summary>
        private void GetInfo(List<Tuple<CurveSetInfo, string>> elems, ProfileEntity entity, ref bool needPerist)
        {
            ProfileElement element = null;
            bool persist;
            var points = entity.GetCurveSetInfo(out persist);
            if (persist)
                needPerist = true;
            if (points == null)
            {
                var info = new Tuple<CurveSetInfo, string>(null, m_elementTag.ToString());
                points = new List<Tuple<CurveSetInfo, string>>();
                if (entity.State == State.Valid)
                    element = entity.BaseProfileGeometry;
                if (element != null && element.Length >= ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE)
                {
                    element = element.Clone() as ProfileElement;
                    if (element.EndPoint.Coordinates.X < element.StartPoint.Coordinates.X)
                    {
                        // The reversed element is examined only to count its sub-elements. This
                        // mirrors the flattening in AddElement.
                        if (GetReversed(element) is ProfileComplex complex)
                        {
                            for (int i = 0; i < complex.GetSubProfileElements().Length; i++)
                            {
                                points.Add(info);
                            }
                        }
                        else
                        {
                            points.Add(info);
                        }
                    }
                    else
                    {
                        if (element is ProfileComplex complex)
                        {
                            for (int i = 0; i < complex.GetSubProfileElements().Length; i++)
                            {
                                points.Add(info);
                            }
                        }
                        else
                        {
                            points.Add(info);
                        }
                    }
                }

                elems.AddRange(points);
            }
            else
            {
                // Each stored tuple keeps its info, and its tooltip is the entry tag followed by
                // the stored element tag. With an entry tag of 3 and an element tag "a", the
                // tooltip is "3-a"; with an empty element tag it is just "3".
                foreach (Tuple<CurveSetInfo, string> curveSetInfoData in points)
                {
                    string elementTag = curveSetInfoData.Item2;
                    string toolTip = m_elementTag.ToString();
                    if (!string.IsNullOrEmpty(elementTag))
                        toolTip += "-" + elementTag;
                    var info = new Tuple<CurveSetInfo, string>(curveSetInfoData.Item1, toolTip);
                    elems.Add(info);
                }
            }
        }

        /// <summary>
        /// needPersist starts false and becomes true if any visited entity reports that it needs
        /// persisting.
        /// </summary>
        protected override List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfoInternal(out bool needPersist)
        {
            needPersist = false;
            List<Tuple<CurveSetInfo, string>> elems = new List<Tuple<CurveSetInfo, string>>();
            ProfileEntity pe = ProfileEntity;
            if (pe == null)
                return elems;
            if (pe.BaseLinearEntity2d == null && pe.IntervalsCount > 0)
            {
                foreach (var k in pe.Intervals)
                {
                    GetInfo(elems, (k as ProfileEntity), ref needPersist);
                }
            }
            else
            {
                if (pe.State != State.NonExistent)
                    GetInfo(elems, pe, ref needPersist);
            }

            return elems;
        }

        protected override bool CheckIfContainSplitableRule()
        {
            return BaseGeometricRule is ProfileLineSegmentRule;
        }

        /// <summary>
        /// Both out rules are left null and false is returned unless the rule is a
        /// ProfileLineSegmentRule, in which case its Split decides.
        /// </summary>
        protected override bool SplitEntryRule(PointEntry splitPointEntry, out BaseLinearEntity2dRule backRule, out BaseLinearEntity2dRule aheadRule)
        {
            backRule = null;
            aheadRule = null;
            return ((BaseGeometricRule as ProfileLineSegmentRule)?.Split(splitPointEntry, out backRule, out aheadRule) ?? false);
        }

        /// <summary>
        /// Returns false and changes nothing when the other entry's rule is not an IComplexRule or
        /// is DELETED. Each side's segment rule is looked up on the entity first, then on its base
        /// entity. When rule2 comes from the base, target2 becomes that base entity, so the base
        /// entity is the one deleted.
        /// </summary>
        internal override bool Merge(ComplexRuleEntry entry2Merge, TwoDSpace twoDspace, List<object> modifiedRules, List<object> deletedRules)
        {
            LinearEntity2d target1 = LinearEntity2d;
            DirectionEnum direction1 = Direction;
            LinearEntity2d target2 = entry2Merge.LinearEntity2d;
            DirectionEnum direction2 = entry2Merge.Direction;
            IComplexRule complexRule = entry2Merge.GetRule() as IComplexRule;
            if (complexRule == null || complexRule.RuleState == RuleState.DELETED)
                return false;
            ProfileLineSegmentRule rule1 = target1.GeometricRule as ProfileLineSegmentRule;
            if (rule1 == null && target1.BaseLinearEntity2d != null)
                rule1 = target1.BaseLinearEntity2d.GeometricRule as ProfileLineSegmentRule;
            ProfileLineSegmentRule rule2 = target2.GeometricRule as ProfileLineSegmentRule;
            if (rule2 == null && target2.BaseLinearEntity2d != null)
            {
                rule2 = target2.BaseLinearEntity2d.GeometricRule as ProfileLineSegmentRule;
                target2 = target2.BaseLinearEntity2d;
            }
            // Endpoints come from the segment rule's point entities when there is one. Otherwise
            // they are created in twoDspace from the geometry's endpoints.
            PointEntry pStart1;
            PointEntry pEnd1;
            if (rule1 != null)
            {
                pStart1 = new PointEntry(rule1.StartPointEntity2d, true);
                pEnd1 = new PointEntry(rule1.EndPointEntity2d, true);
            }
            else
            {
                pStart1 = PointEntry.CreateInTwoDSpace(twoDspace, target1.BaseGeometry.StartPoint.Coordinates);
                pEnd1 = PointEntry.CreateInTwoDSpace(twoDspace, target1.BaseGeometry.EndPoint.Coordinates);
            }
            PointEntry pStart2;
            PointEntry pEnd2;
            if (rule2 != null)
            {
                pStart2 = new PointEntry(rule2.StartPointEntity2d, true);
                pEnd2 = new PointEntry(rule2.EndPointEntity2d, true);
            }
            else
            {
                pStart2 = PointEntry.CreateInTwoDSpace(twoDspace, target2.BaseGeometry.StartPoint.Coordinates);
                pEnd2 = PointEntry.CreateInTwoDSpace(twoDspace, target2.BaseGeometry.EndPoint.Coordinates);
            }
            PointEntry newStart;
            PointEntry newEnd;
            // The midpoints' X values decide which element lies on the left. The new start is the
            // smaller-X end of the left element, and the new end is the larger-X end of the right
            // element. Example: element1 runs from X=50 to X=10 (mid 30) and element2 from X=60 to
            // X=90 (mid 75), so newStart is pEnd1 (X=10) and newEnd is pEnd2 (X=90).
            double mid1 = (pStart1.Value.X + pEnd1.Value.X) * 0.5;
            double mid2 = (pStart2.Value.X + pEnd2.Value.X) * 0.5;
            if (mid1 < mid2)
            {
                // element1 left, element2 right
                if (pStart1.Value.X < pEnd1.Value.X)
                {
                    newStart = pStart1;
                }
                else
                {
                    newStart = pEnd1;
                }
                if (pStart2.Value.X < pEnd2.Value.X)
                {
                    newEnd = pEnd2;
                }
                else
                {
                    newEnd = pStart2;
                }
            }
            else
            {
                // element2 left, element1 right
                if (pStart2.Value.X < pEnd2.Value.X)
                {
                    newStart = pStart2;
                }
                else
                {
                    newStart = pEnd2;
                }
                if (pStart1.Value.X < pEnd1.Value.X)
                {
                    newEnd = pEnd1;
                }
                else
                {
                    newEnd = pStart1;
                }
            }

            // set geometric rule to new segment
            if (rule1 != null)
            {
                SegmentDefinition linSeg = new SegmentDefinition(newStart, newEnd);
                rule1.SetSegmentDefinition(linSeg);
                ProfileLineByOriginThroughPointRule plrule = new ProfileLineByOriginThroughPointRule(rule1.CivilModel, newStart, newEnd);
                rule1.SetProfileLineRule(plrule);
            }
            ProfileTransitionRule transition = null;
            // change reference in transtion
            int removedIndex = entry2Merge.Index;
            int entryIndex;
            // The neighbour sits one index further on when direction2 equals zero, and one index
            // back otherwise. The range check that follows skips an index outside the entries.
            entryIndex = removedIndex + (direction2 == 0 ? 1 : -1);
            if (entryIndex >= 0 && entryIndex < complexRule.ComplexRuleHelper.LinearEntity2dCount)
            {
                ComplexRuleEntry complexEntry = complexRule.ComplexRuleHelper.GetEntryAtIndex(entryIndex);
                LinearEntity2d complexEntryLinEnt2d = complexRule.ComplexRuleHelper.GetRootSingleLinearEntity(complexEntry, true);
                // A transition is retargeted only when both segment rules and the neighbour's root
                // entity exist.
                if (rule1 != null && rule2 != null && complexEntryLinEnt2d != null)
                {
                    // only for transition we need to transfer reference
                    // the other rules like curver with pi, curver pub, curve and 2 tangents
                    // the reference is exactly the one being deleted
                    if ((transition = complexEntryLinEnt2d.GeometricRule as ProfileTransitionRule) != null)
                    {
                        // The back element is replaced whenever the ahead element is not rule2's
                        // target, whatever the back element was.
                        if (transition.AheadElement == rule2.TargetLinearEntity)
                        {
                            transition.SetAheadElement(rule1.TargetLinearEntity);
                        }
                        else
                        {
                            transition.SetBackElement(rule1.TargetLinearEntity);
                        }
                    }
                }
            }
            // remove from compex rule
            complexRule.ComplexRuleHelper.RemoveLinearEntity2d(removedIndex);

            if (rule1 != null)
                modifiedRules.Add(rule1);
            if (transition != null)
                modifiedRules.Add(transition);
            // The complex rule is reported as deleted once it has no entries left, and as modified
            // otherwise. target2 is always reported as deleted.
            if (complexRule.ComplexRuleHelper.LinearEntity2dCount == 0)
            {
                deletedRules.Add(complexRule);
            }
            else
            {
                modifiedRules.Add(complexRule);
            }

            if (rule2 != null)
                deletedRules.Add(rule2);
            deletedRules.Add(target2);

            return true;
        }

        /// <summary>
        /// Null when the referenced object is not a ProfileEntity, which makes both list-building
        /// methods return empty lists.
        /// </summary>
        public ProfileEntity ProfileEntity { get { return ReferencedObject as ProfileEntity; } }

        public void SetReference(ProfileEntity entity) { this.SetReferencedObject(entity); }


        ComplexProfileToProfilesRuleEntry() { }

        /// <summary>
        /// The parameterless constructor is private, so outside this class an entry is created
        /// without a rule only through Create.
        /// </summary>
        internal static ComplexProfileToProfilesRuleEntry Create()
        {
            return new ComplexProfileToProfilesRuleEntry();
        }
    }
}
