/*
 * Defines a rule whose target profile joins an ordered list of component profile entities, each
 * followed forward or in reverse. Constructors record the components as entries, then create or
 * update the target geometry; later edits go through the shared ComplexRuleHelper, which wraps
 * this instance and works on the same entry list. Evaluation runs through ConstructTarget, which
 * gathers each entry's elements into one ProfileComplex, and then PostEvaluateTarget, which stores
 * that geometry on the target entity. Geometry tags name each part of the result by its entry's
 * element tag, so callers can map sub-pieces back to components. Binder registers the class with a
 * schema, using the private parameterless constructor as its factory.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using static Bentley.RalmeNo.Model.EnhancedRule;
using System;
using Bentley.ECSystem;
using System.Linq;
namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// The instances of this class are rules referencing a list of other profile rules
    /// </summary>
    public sealed class ComplexProfileToProfilesRule : BaseProfileEntityRule, IGeometryTagProvider, IComplexRule
    {
        #region Instance Fields

        /// <summary>
        /// Created in every constructor with this instance, so the helper's editing methods act on
        /// this rule's own entry list.
        /// </summary>
        [DoNotCopy]
        private readonly ComplexRuleHelper m_internalComplexRule;

        /// <summary>
        /// Left null until the Log property first needs it.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;
        #endregion Instance Fields

        /// <summary>
        /// Entries are built from two parallel lists, one direction for each entity, and then the
        /// target geometry is created through the factory.
        /// </summary>
        public ComplexProfileToProfilesRule(CivilModel civilModel, IList<ProfileEntity> profileEntities, IList<ComplexRuleEntry.DirectionEnum> directions,
            BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
            Initialize(DirectionLinearEntityPairSet.FromLists(profileEntities, directions));
            CreateGeometry(factory, true);
        }

        internal ComplexProfileToProfilesRule(CivilModel civilModel, DirectionLinearEntityPairSet pairs,
            BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
            Initialize(pairs);
            CreateGeometry(factory, true);
        }

        /// <summary>
        /// The first list item, cast to ProfileEntity, is passed to CreateGeometry, so the list
        /// must not be empty.
        /// </summary>
        internal ComplexProfileToProfilesRule(CivilModel civilModel, IList<LinearEntity2d> profileEntities, IList<ComplexRuleEntry.DirectionEnum> directions)
            : base(civilModel)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
            Initialize(DirectionLinearEntityPairSet.FromLists(profileEntities, directions));
            CreateGeometry(profileEntities[0] as ProfileEntity, true);
        }

        /// <summary>
        /// The target entity already exists here, so geometry is updated rather than created. The
        /// split factory below uses this to take over the split line's target.
        /// </summary>
        internal ComplexProfileToProfilesRule(CivilModel civilModel, IList<ProfileEntity> profileEntities, IList<ComplexRuleEntry.DirectionEnum> directions, ProfileEntity target)
            : base(civilModel, target)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
            Initialize(DirectionLinearEntityPairSet.FromLists(profileEntities, directions));
            UpdateGeometry();
        }

        /// <summary>
        /// No entries are added and no geometry is built; the helper is still created so later
        /// edits can work.
        /// </summary>
        public ComplexProfileToProfilesRule(CivilModel civilModel)
            : base(civilModel)
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
        }

        /// <summary>
        /// Each pair becomes one entry, with its position recorded as the entry index. The entity
        /// must be a ProfileEntity, because Add sets a property on the cast result.
        /// </summary>
        private void Initialize(DirectionLinearEntityPairSet pairs)
        {
            for (int i = 0; i < pairs.Count; ++i)
            {
                DirectionLinearEntityPair p = pairs[i];
                RuleReferenceList.Add(this, p.Direction, i, p.Entity as ProfileEntity);
            }
        }

        /// <summary>
        /// <see cref="ComplexRuleHelper"/>
        /// </summary>
        public ComplexRuleHelper ComplexRuleHelper
        {
            get { return m_internalComplexRule; }
        }

        /// <summary>
        /// Entities are yielded in entry order, and an entry whose referenced object is not a
        /// ProfileEntity yields null.
        /// </summary>
        public IEnumerable<ProfileEntity> ProfileEntityList
        {
            get
            {
                foreach (var entry in ComplexEntityList)
                {
                    yield return entry.ReferencedObject as ProfileEntity;
                }
            }
        }

        public int ProfileEntityCount
        {
            get { return ComplexEntityList.Count; }
        }

        /// <summary>
        /// Each read returns a typed view over a freshly built reference accessor.
        /// </summary>
        private RuleInterestAccessor<ComplexProfileToProfilesRuleEntry> ComplexEntityList
        {
            get { return RuleReferenceList; }
        }

        public IEnumerable<ComplexRuleEntry> GetEntries()
        {
            return ComplexRuleHelper.GetEntries();
        }

        public IList<ComplexRuleEntry> GetEntryList()
        {
            return ComplexRuleHelper.GetEntryList();
        }

        public IList<ComplexRuleEntry> GetNestedEntryList()
        {
            return ComplexRuleHelper.GetNestedEntryList();
        }

        /// <summary>
        /// The helper's three trailing arguments are passed as null.
        /// </summary>
        public bool DeleteVertex(DPoint3d hitPoint, List<object> modifiedRules, List<object> deletedRules)
        {
            return ComplexRuleHelper.DeleteVertex(hitPoint, modifiedRules, deletedRules, null, null, null);
        }

        /// <summary>
        /// On a successful split, the old line rule is recorded as deleted and both halves as
        /// added. The returned rule holds the two halves as forward entries and reuses the original
        /// line's target entity. When Split fails, null is returned and neither list changes.
        /// </summary>
        public static ComplexProfileToProfilesRule CreateFromProfileLineSegmentRuleSplit(ProfileLineSegmentRule lineRule, PointEntry splitPointEntry, List<object> addOrModifiedObjects, List<object> deletedObjects)
        {
            BaseLinearEntity2dRule seg1, seg2;
            if (lineRule.Split(splitPointEntry, out seg1, out seg2))
            {
                // First thing is to delete the lineRule from the stream and add the two new lineRules to the stream
                deletedObjects.Add(lineRule);
                addOrModifiedObjects.Add(seg1);
                addOrModifiedObjects.Add(seg2);

                ProfileEntity targetEntity = lineRule.TargetLinearEntity as ProfileEntity;
                var civil = lineRule.CivilModel;
                var entities = new List<ProfileEntity>(2);
                entities.Add(seg1.TargetLinearEntity as ProfileEntity);
                entities.Add(seg2.TargetLinearEntity as ProfileEntity);
                var directions = new List<ComplexRuleEntry.DirectionEnum>(2);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);
                directions.Add(ComplexRuleEntry.DirectionEnum.Forward);
                return new ComplexProfileToProfilesRule(civil, entities, directions, targetEntity);
            }
            return null;
        }

        /// <summary>
        /// <see cref="ComplexRuleHelper.CheckIfValidForInsertVertex(DPoint3d)"/>
        /// </summary>
        public bool CheckIfValidForInsertVertex(DPoint3d insertPoint)
        {
            return this.ComplexRuleHelper.CheckIfValidForInsertVertex(insertPoint);
        }

        public ComplexRuleEntry GetProfileEntryFromComplexRuleByPoint(DPoint3d nearPnt)
        {
            return this.ComplexRuleHelper.GetLinearEntryFromComplexRuleByPoint(nearPnt);
        }

        public ComplexRuleEntry GetProfileEntryFromComplexRuleByPoint(DPoint3d nearPnt, bool deepSearch)
        {
            return this.ComplexRuleHelper.GetLinearEntryFromComplexRuleByPoint(nearPnt, deepSearch);
        }

        public bool SplitEntry(IObjectSpace objectSpace, ComplexRuleEntry entryToSplit, PointEntry splitPointEntry)
        {
            return ComplexRuleHelper.SplitEntry(objectSpace, entryToSplit, splitPointEntry);
        }

        public ProfileEntity GetProfileEntityAt(int index)
        {
            return this.ComplexRuleHelper.GetLinearEntity2dAtIndex(index) as ProfileEntity;
        }

        public ComplexRuleEntry GetEntryByLinearEntity(LinearEntity2d linearEntity)
        {
            return this.ComplexRuleHelper.GetEntryByLinearEntity(linearEntity);
        }

        /// <summary>
        /// An out-of-range index, such as -1 or Count, gives Forward instead of throwing.
        /// </summary>
        public ComplexRuleEntry.DirectionEnum GetDirectionAt(int index)
        {
            if (index >= 0 && index < ComplexEntityList.Count)
            {
                return ComplexEntityList[index].Direction;
            }
            else
            {
                return ComplexRuleEntry.DirectionEnum.Forward;
            }
        }

        public void RemoveProfileEntity(int index)
        {
            ComplexRuleHelper.RemoveLinearEntity2d(index);
        }

        public void SetLinearEntity(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            ComplexRuleHelper.SetLinearEntity(index, entity, direction);
        }

        public void SetLinearEntityNoReplacementChange(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            ComplexRuleHelper.SetLinearEntityNoReplacementChange(index, entity, direction);
        }

        #region RuleReference indirections
        /// <summary>
        /// Every read constructs a new accessor, which rescans the entries to find the next free
        /// element tag.
        /// </summary>
        private MyRuleReferenceListFactory RuleReferenceList
        {
            get { return new MyRuleReferenceListFactory(this); }
        }

        /// <summary>
        /// Adapts the ordered reference accessor so that each new entry carries a direction, an
        /// index and a unique element tag.
        /// </summary>
        private class MyRuleReferenceListFactory : OrderedNotMandatoryReferencesAccessor<ComplexProfileToProfilesRuleEntry>
        {
            /// <summary>
            /// Add and Insert store the direction and index here before calling AddNew or
            /// InsertNew, because Create takes no arguments and reads them back.
            /// </summary>
            private ComplexRuleEntry.DirectionEnum m_direction;
            private int m_index;
            private int m_nextElementTag;
            /// <summary>
            /// Starts the tag counter one above the highest existing element tag. For tags 2 and 5
            /// the next tag is 6; with no entries it is 1. A tag of -1 never raises the maximum.
            /// </summary>
            public MyRuleReferenceListFactory(ComplexProfileToProfilesRule r)
                    : base(r)
            {
                foreach (ComplexRuleEntry entry in this)
                {
                    m_nextElementTag = Math.Max(entry.ElementTag, m_nextElementTag);
                }
                m_nextElementTag++;
            }
            /// <summary>
            /// The post-increment gives each entry created through one accessor its own tag, for
            /// example 6 and then 7.
            /// </summary>
            protected override ComplexProfileToProfilesRuleEntry Create()
            {
                return new ComplexProfileToProfilesRuleEntry(m_rule, m_direction, m_index, m_nextElementTag++);
            }

            /// <summary>
            /// The entity is switched to Construction geometry class before it is appended.
            /// </summary>
            public ComplexProfileToProfilesRuleEntry Add(IRule rule, ComplexRuleEntry.DirectionEnum direction, int index, ProfileEntity entity)
            {
                m_direction = direction;
                m_index = index;
                entity.GeometryClass = GeometryClass.Construction;
                return AddNew(ComplexRuleEntry.ReferenceTag, entity);
            }

            /// <summary>
            /// Same as Add, except the new entry is placed at the given position, which is also
            /// recorded as its index.
            /// </summary>
            public ComplexProfileToProfilesRuleEntry Insert(IRule rule, ComplexRuleEntry.DirectionEnum direction, int index, ProfileEntity entity)
            {
                m_direction = direction;
                m_index = index;
                entity.GeometryClass = GeometryClass.Construction;
                return InsertNew(index, ComplexRuleEntry.ReferenceTag, entity);
            }
        }
        #endregion RuleReference indirections

        /// <summary>
        /// Pairs the two lists and applies them through the pair-set overload.
        /// </summary>
        public void SetProfileEntity(IList<ProfileEntity> profileEntities, IList<ComplexRuleEntry.DirectionEnum> directions)
        {
            SetProfileEntity(DirectionLinearEntityPairSet.FromLists(profileEntities, directions));
        }

        /// <summary>
        /// Compares the current entries with the new pairs position by position. If every current
        /// entry matches, in both entity and direction, the entries that are missing are appended:
        /// current [A,B] with new [A,B,C] appends C at index 2. Otherwise every old entity is set
        /// back to Normal class, the list is cleared and rebuilt. New [A,C], or new [A] against
        /// current [A,B], causes a full rebuild. Identical lists leave everything unchanged.
        /// </summary>
        internal void SetProfileEntity(DirectionLinearEntityPairSet pairs)
        {
            int i = 0;

            bool equal = pairs.Count >= RuleReferenceList.Count;
            if (equal)
            {
                foreach (var e in RuleReferenceList)
                {
                    if (!pairs[i].Equals(new DirectionLinearEntityPair(e)))
                    {
                        equal = false;
                        break;
                    }
                    ++i;
                }
            }
            if (!equal)
            {
                foreach (ComplexProfileToProfilesRuleEntry rle in RuleReferenceList)
                {
                    rle.LinearEntity2d.GeometryClass = GeometryClass.Normal;
                }
                RuleReferenceList.Clear();
                for (i = 0; i < pairs.Count; ++i)
                {
                    DirectionLinearEntityPair p = pairs[i];
                    RuleReferenceList.Add(this, p.Direction, i, p.Entity as ProfileEntity);
                }
            }
            else
            {
                for (int j = RuleReferenceList.Count; j < pairs.Count; ++j)
                {
                    DirectionLinearEntityPair p = pairs[j];
                    RuleReferenceList.Add(this, p.Direction, j, p.Entity as ProfileEntity);
                }
            }
        }

        /// <summary>
        /// Does nothing when the rule has no entries.
        /// </summary>
        public void SetLastProfileEntity(ProfileEntity entity, ComplexRuleEntry.DirectionEnum direction)
        {
            if (ProfileEntityCount > 0)
            {
                SetLinearEntity(ProfileEntityCount - 1, entity, direction);
            }
        }

        /// <summary>
        /// <see cref="IComplexRule.GetLinearEntity2dRepresentedBy(LinearElement)"/>
        /// </summary>
        public LinearEntity2d GetLinearEntity2dRepresentedBy(LinearElement subElement)
        {
            // Returns the first component, in entry order, whose base geometry wholly contains
            // subElement, or null if no component does.
            foreach (LinearEntity2d l in LinearEntity2dList)
            {
                if (ComplexRuleHelper.WholeOfGeometryIsPartOf(subElement, l.BaseGeometry))
                {
                    return l;
                }
            }
            return null;
        }

        public IEnumerable<LinearEntity2d> LinearEntity2dList
        {
            get
            {
                foreach (var entry in ComplexEntityList)
                {
                    yield return entry.ReferencedObject as LinearEntity2d;
                }
            }
        }

        /// <summary>
        /// The logger is named after the runtime type and is created only on first use.
        /// </summary>
        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (null == m_logger)
                {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Together with the GeometryClass override below, this rule reports Normal class whatever
        /// the base rule would choose.
        /// </summary>
        protected override bool WantToOverrideGeommetryClass
        {
            get { return true; }
        }

        public override GeometryClass GeometryClass
        {
            get { return GeometryClass.Normal; }
        }

        /// <summary>
        /// Valid components whose interval count is not 1 are marked Construction, and all others
        /// Normal. The elements of each entry are then collected in entry order, and
        /// GetElementsAndUpdateNumber may also renumber them.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            List<ProfileElement> elements = new List<ProfileElement>();

            foreach (ComplexProfileToProfilesRuleEntry profColm in ComplexEntityList)
            {
                LinearEntity2d profEnt = profColm.LinearEntity2d;
                if (null != profEnt)
                {
                    if ((profEnt.IntervalsCount != 1) && (profEnt.State == State.Valid))
                    {
                        profEnt.GeometryClass = GeometryClass.Construction;
                    }
                    else
                    {
                        profEnt.GeometryClass = GeometryClass.Normal;
                    }
                }
                foreach (LinearElement elem in profColm.GetElementsAndUpdateNumber())
                {
                    elements.Add(elem as ProfileElement);
                }
            }

            // With no elements there is no target geometry. PostEvaluateTarget then marks the
            // target entity Invalid.
            if (elements.Count == 0)
                return null;

            return Helpers.CreateUnnestedProfileElement(new ProfileComplex(elements.ToArray()));
        }

        /// <summary>
        /// Tests if testPiece touches the expectedLargerPiece
        /// 
        /// It checks whether the start point or the end point is 0 offset from the expectedLargerPiece,
        ///  with the projection onto the real geometry, not an extension
        /// </summary>
        /// <param name="testPiece"></param>
        /// <param name="expectedLargerPiece"></param>
        /// <returns></returns>
        private static bool PartOfGeometryIsPartOf(LinearGeometry.ProfileElement testPiece, LinearGeometry.ProfileElement expectedLargerPiece)
        {
            // Returns true when either endpoint of testPiece lies on expectedLargerPiece itself:
            // the perpendicular offset must be nearly zero and the projection must not fall on an
            // extension. The end point is tried only if the start point fails, so a piece that
            // leaves the larger piece at one end still counts.
            LinearGeometry.LinearPoint p1 = expectedLargerPiece.ProjectPointOnPerpendicular(testPiece.StartPoint.Coordinates);

            if (null != p1 && (LinearGeometry.ComparisonHelpers.DistancesNearEqual(p1.Offset, 0)) && (!p1.IsOnExtension))
            {
                return true;
            }

            Bentley.RalmeNo.LinearGeometry.LinearPoint p2 = expectedLargerPiece.ProjectPointOnPerpendicular(testPiece.EndPoint.Coordinates);
            return null != p2 && LinearGeometry.ComparisonHelpers.DistancesNearEqual(p2.Offset, 0) && !p2.IsOnExtension;
        }

        /// <summary>
        /// Appends tags for the parts of one component that touch testGeometry, numbering each
        /// bucket with ++index so numbers run 1, 2, 3 across all entries. If the component's rule
        /// provides tags, those tags are used. Otherwise, if its geometry is a ProfileComplex, its
        /// nested sub-elements are used. If neither applies, the whole entity gets a single tag.
        /// </summary>
        private void AddGeometryTagsForEntity(List<GeometryTagBucket> tags, ComplexRuleEntry entry, ref int index, ComplexRuleEntry.DirectionEnum direction, LinearEntity2d entity, LinearGeometry.ProfileElement testGeometry)
        {
            LinearGeometry.ProfileComplex geometry = entity.Geometry as LinearGeometry.ProfileComplex;
            var geometryTags = entity.GeometricRule as IGeometryTagProvider;

            // An element tag of -1 means no tag has been assigned, so the component's EntityID is
            // used instead.
            string entryIdentifier = (entry.ElementTag != -1) ? entry.ElementTag.ToString() : entry.LinearEntity2d.EntityID;

            if (null != geometryTags)
            {
                List<GeometryTagBucket> subTag = geometryTags.GetValidGeometryTags();
                if (direction == ComplexRuleEntry.DirectionEnum.Reverse)
                {
                    // The provider's list is copied before reversing, so its own order is not
                    // changed in place.
                    subTag = new List<GeometryTagBucket>(subTag);
                    subTag.Reverse(); 
                }

                foreach (GeometryTagBucket g in subTag)
                {
                    LinearGeometry.ProfileElement subGeom = geometryTags.GetGeometryFromTag(g.GeometryTag) as LinearGeometry.ProfileElement;
                    if (null != subGeom && PartOfGeometryIsPartOf(subGeom, testGeometry))
                    {
                        GeometryTag tag = new GeometryTag(entryIdentifier, entryIdentifier, g.GeometryTag);
                        tags.Add(new GeometryTagBucket(++index, tag));
                    }
                }
            }
            else if (null != geometry)
            {
                LinearGeometry.ProfileElement[] subElems = geometry.GetNestedSubProfileElements();
                if (direction == ComplexRuleEntry.DirectionEnum.Forward)
                {
                    for (int j = 0; j != subElems.Length; ++j)
                    {
                        if (PartOfGeometryIsPartOf(subElems[j], testGeometry))
                        {
                            GeometryTag tag = new GeometryTag(entryIdentifier, entryIdentifier, GeometryTag.CreateForIndex(j));
                            tags.Add(new GeometryTagBucket(++index, tag));
                        }
                    }
                }
                else
                {
                    // In reverse, the sub-elements are visited from last to first. Each tag still
                    // carries the sub-element's own index j, while the bucket numbers follow the
                    // visiting order.
                    for (int j = subElems.Length - 1; j >= 0; --j)
                    {
                        if (PartOfGeometryIsPartOf(subElems[j], testGeometry))
                        {
                            GeometryTag tag = new GeometryTag(entryIdentifier, entryIdentifier, GeometryTag.CreateForIndex(j));
                            tags.Add(new GeometryTagBucket(++index, tag));
                        }
                    }
                }
            }
            else
            {
                if (PartOfGeometryIsPartOf(entity.Geometry as LinearGeometry.ProfileElement, testGeometry))
                {
                    GeometryTag tag = new GeometryTag(entryIdentifier, entryIdentifier);
                    tags.Add(new GeometryTagBucket(++index, tag));
                }
            }
        }

        /// <summary>
        /// A shared running index numbers the tags of all entries in entry order. If a component's
        /// geometry is a ProfileComplex and its base entity is governed by another rule of this
        /// type, tags come from that base entity, tested against the component's own geometry.
        /// Otherwise the component itself is tested against the supplied target geometry.
        /// </summary>
        private void GetValidGeometryTags(out List<GeometryTagBucket> tags, LinearGeometry.ProfileElement testGeometry)
        {
            Log.debug(this.GetType()?.ToString()  + "GetValidGeometryTags");

            tags = new List<GeometryTagBucket>();
            int index = 0;

            foreach (ComplexProfileToProfilesRuleEntry entry in ComplexEntityList)
            {
                ProfileEntity profileEntity = entry.ReferencedObject as ProfileEntity;
                LinearGeometry.ProfileComplex geom = null;

                if (null != profileEntity)
                {
                    geom = profileEntity.Geometry as LinearGeometry.ProfileComplex;
                }

                if (null != geom)
                {
                    ComplexProfileToProfilesRule rule = null;
                    if (null != profileEntity.BaseLinearEntity2d)
                    {
                        rule = profileEntity.BaseLinearEntity2d.GeometricRule as ComplexProfileToProfilesRule; 

                    }
                    if (null != rule)
                    {
                        AddGeometryTagsForEntity(tags, entry, ref index, entry.Direction, profileEntity.BaseLinearEntity2d, geom);
                    }
                    else
                    {
                        AddGeometryTagsForEntity(tags, entry, ref index, entry.Direction, profileEntity, testGeometry);
                    }
                }
                else
                {
                    AddGeometryTagsForEntity(tags, entry, ref index, entry.Direction, profileEntity, testGeometry);
                }
            }
        }

        /// <summary>
        /// Tags are tested against the target's base profile geometry. An empty result is turned
        /// into null, so callers must check for null.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> retVal;
            GetValidGeometryTags(out retVal, this.TargetProfileEntity.BaseProfileGeometry);
            _ = this.TargetLinearEntity.BaseGeometry;

            if (retVal.Count == 0)
            {
                retVal = null;
            }
            return retVal;
        }

        /// <summary>
        /// First builds the sub-object's own tags under its entry identifier: one tag for each of
        /// its sub-tags, keeping their source index, when its geometry is a LinearComplex,
        /// otherwise a single tag numbered 1. It then keeps the rule tags related to any of those
        /// tags. If every rule tag is related, for example 3 of 3, an empty list is returned, while
        /// 2 of 3 returns those 2.
        /// </summary>
        public IList<GeometryTagBucket> GetGeometryTagsForSubLinearComponent(ProfileEntity subObject)
        {
            List<GeometryTagBucket> subObjectTags = new List<GeometryTagBucket>();
            ComplexRuleEntry entry = this.ComplexRuleHelper.GetEntryByLinearEntity(subObject);
            if (null != entry)
            {
                string entryIdentifier = (entry.ElementTag != -1) ? entry.ElementTag.ToString() : subObject.EntityID;
                if (subObject.Geometry is LinearComplex)
                {
                    List<GeometryTagBucket> subTags = subObject.GetValidGeometryTags(subObject.Geometry);
                    // When the sub-object provides no tags, nothing can be related, so the empty
                    // list is returned at once.
                    if (null == subTags)
                    {
                        return subObjectTags;
                    }
                    foreach (GeometryTagBucket subTag in subTags)
                    {
                        GeometryTag tag = new GeometryTag(entryIdentifier, entryIdentifier, subTag.GeometryTag);
                        subObjectTags.Add(new GeometryTagBucket(subTag.SourceIndex, tag));
                    }
                }
                else
                {
                    GeometryTag tag = new GeometryTag(entryIdentifier, entryIdentifier);
                    subObjectTags.Add(new GeometryTagBucket(1, tag));
                }
            }

            List<GeometryTagBucket> retVal = GetValidGeometryTags();
            if (null == retVal)
            {
                return new List<GeometryTagBucket>();
            }
            var goodTags = new List<GeometryTagBucket>();
            foreach (GeometryTagBucket tag in retVal)
            {
                foreach (GeometryTagBucket bad in subObjectTags)
                {
                    if (tag.GeometryTag.IsRelatedTo(bad.GeometryTag))
                    {
                        goodTags.Add(tag);
                    }
                }
            }
            if (retVal.Count == goodTags.Count)
            {
                goodTags = new List<GeometryTagBucket>();
            }

            return goodTags;
        }

        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Every component is referenced through its interval geometry.
            return GeometricEntityReferencingRule.Linear2dReferenceInterest.IntervalGeometry;
        }
        protected override void PostEvaluateTarget(ProfileElement geometry)
        {
            // A null result from ConstructTarget leaves the target Invalid and its stored geometry
            // unchanged.
            if (geometry == null)
            {
                TargetLinearEntity.State = State.Invalid;
                return;
            }

            TargetLinearEntity.State = this.ComplexRuleHelper.CheckIntegrity(geometry);
            if (TargetLinearEntity.State != State.Valid)
            {
                TargetLinearEntity.State = State.Valid;
            }

            // The geometry is assigned without cloning, and only when it differs from the current
            // base geometry, so a result that has not changed does not replace the stored one.
            if (!((TargetLinearEntity as ProfileEntity).BaseGeometry).Equals(geometry))
            {
                TargetLinearEntity.AssignGeometryNoClone(geometry);
            }
        }

        /// <summary>
        /// For each component, its base entity is deleted if it has one, otherwise the component
        /// itself. That entity's rule cascades first, then the entity is marked. This rule is
        /// marked only after all components.
        /// </summary>
        public override void CascadeDelete(IObjectTracker objectSpace)
        {
            // Mark the component rules for deletion
            foreach (var profEntity2 in ComplexEntityList)
            {
                LinearEntity2d entity2D = profEntity2.LinearEntity2d.BaseLinearEntity2d != null ? profEntity2.LinearEntity2d.BaseLinearEntity2d : profEntity2.LinearEntity2d;
                var entityRule = entity2D.GeometricRule as BaseLinearEntity2dRule;
                if (entityRule != null)
                {
                    entityRule.CascadeDelete(objectSpace);
                }
                objectSpace.MarkForDeletion(entity2D);
            }

            // Mark me for deletion
            objectSpace.MarkForDeletion(this);
        }

        /// <summary>
        /// Explicit interface form of the same lookup, so it may also return null.
        /// </summary>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        /// <summary>
        /// Resolves a tag against the current tag list and the target's base geometry, read as a
        /// ProfileComplex.
        /// </summary>
        LinearGeometry.LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), this.TargetLinearEntity.BaseGeometry as LinearGeometry.ProfileComplex);
        }

        /// <summary>
        /// Adds a component's single interval, rather than the component, but only when the
        /// component has no base entity and exactly one interval.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity e in base.InternalReferencedEntities)
                {
                    yield return e;
                }

                foreach (ProfileEntity pe in ProfileEntityList)
                {
                    if ((null != pe) && (null == pe.BaseLinearEntity2d) && (pe.IntervalsCount == 1))
                    {
                        yield return pe.GetIntervalAt(0);
                    }
                }
            }
        }

        private IEnumerable<GeometricEntity> BaseGetAdditionalRoots()
        {
            return base.GetAdditionalRoots();
        }

        /// <summary>
        /// Returns the base roots first, then every component entity in entry order.
        /// </summary>
        internal override IEnumerable<GeometricEntity> GetAdditionalRoots()
        {
            foreach (var e in BaseGetAdditionalRoots())
            {
                yield return e;
            }
            foreach (var e in ProfileEntityList)
            {
                yield return e;
            }
        }

        /// <summary>
        /// The index is both the insert position and the recorded entry index. The entity must be a
        /// ProfileEntity.
        /// </summary>
        public ComplexRuleEntry InsertLinearEntity(int index, LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            return RuleReferenceList.Insert(this, direction, index, entity as ProfileEntity);
        }

        public ComplexRuleEntry AddLinearEntity(LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
        {
            // Appends with the current count as the index: with 3 entries the new entry gets index
            // 3.
            return RuleReferenceList.Add(this, direction, ProfileEntityCount, entity as ProfileEntity);
        }

        public bool InsertLinearElement(LinearEntity2d backElement, int intervalMarkerBack, LinearEntity2d toInsertElement, LinearEntity2d aheadElement, int intervalMarkerAhead)
        {
            return ComplexRuleHelper.InsertLinearElement(backElement, intervalMarkerBack, toInsertElement, aheadElement, intervalMarkerAhead);
        }

        Model.EnhancedRule.ComplexListAccessor IComplexRule.ComplexEntityListAccessor
        {
            // Each read gives the interface a new accessor over the same entries.
            get { return RuleReferenceList; }
        }

        /// <summary>
        /// Results are collected in entry order. An entry with no tag (-1) gets its index plus one,
        /// so index 0 becomes tag 1, and needPersist is set. needPersist is also set when any entry
        /// reports that it needs persisting.
        /// </summary>
        protected override List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfoInternal(out bool needPersist)
        {
            needPersist = false;
            List<Tuple<CurveSetInfo, string>> retVal = new List<Tuple<CurveSetInfo, string>>();
            foreach (var e in GetEntries())
            {
                if (e.ElementTag == -1)
                {
                    e.ElementTag = e.Index + 1;
                    needPersist = true;
                }
                bool lNeedPersist = false;
                retVal.AddRange(e.GetTargetCurveSetInfo(out lNeedPersist));
                if (lNeedPersist)
                {
                    needPersist = true;
                }
            }
            return retVal;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        #region Class Binder

        /// <summary>
        /// Builds the lightweight class only once and caches it. Each call then adds that cached
        /// class to the given schema.
        /// </summary>
        internal static class Binder
        {
            #region Static Fields

            private static ModelLightweightClass s_class;

            #endregion Static Fields

            #region Methods

            internal static void Register(IECSchema schema)
            {
                if (null == s_class)
                {
                    s_class = ModelLightweightClass.Create<ComplexProfileToProfilesRule>("ComplexProfileToProfilesRule", EC.ECBaseProfileEntityRuleBinder.Class,
                        () => { return new ComplexProfileToProfilesRule(); });
                }
                schema.AddClass(s_class);
            }

            #endregion Methods
        }

        #endregion Class Binder

        /// <summary>
        /// Used by the Binder factory; the helper is still created, so editing calls work on an
        /// instance the schema creates.
        /// </summary>
        private ComplexProfileToProfilesRule()
        {
            m_internalComplexRule = new ComplexRuleHelper(this);
        }

        /// <summary>
        /// Gives the interface the civil model held by the base rule.
        /// </summary>
        CivilModel IComplexRule.CivilModel
        {
            get { return this.CivilModel; }
        }
    }
}
