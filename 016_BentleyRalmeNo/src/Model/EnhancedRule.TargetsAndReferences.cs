using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The rule's references and targets as the geometry model's rules reach them by tag: owned targets and references, the tag a reference stands under, and the rule's own tag (the mark
    /// a helper puts on the rules it makes, to know them again).
    /// </summary>
    public abstract partial class EnhancedRule
    {
        private Guid m_tag;
        private readonly List<Entity> m_ownedTargets = new List<Entity>();

        /// <summary>The mark the rule was given (empty when none).</summary>
        public Guid Tag
        {
            get { return m_tag; }
        }

        public void SetTag(Guid tag)
        {
            m_tag = tag;
        }

        /// <summary>A reference the rule cannot do without and that goes with the rule.</summary>
        protected void AddMandatoryOwnedReferenceEntity(uint tag, Entity entity)
        {
            AddMandatoryReferenceEntity(tag, entity);
        }

        /// <summary>A target the rule computes and owns; several may share a tag.</summary>
        protected void AddDrivenOwnedTargetEntity(uint tag, Entity entity)
        {
            if (entity == null)
                return;
            m_taggedTargets.Add(new TaggedEntity(tag, entity, true));
            m_ownedTargets.Add(entity);
        }

        /// <summary>Puts the new target in place of the old one under the tag (it keeps the old one's ownership).</summary>
        protected void ReplaceTargetEntity(uint tag, Entity targetEntity, Entity newTargetEntity)
        {
            Entity mandatory;
            if (m_mandatoryTargets.TryGetValue(tag, out mandatory) && ReferenceEquals(mandatory, targetEntity))
                m_mandatoryTargets[tag] = newTargetEntity;
            foreach (TaggedEntity target in m_taggedTargets)
                if (target.Tag == tag && ReferenceEquals(target.Entity, targetEntity))
                    target.Entity = newTargetEntity;
            int owned = m_ownedTargets.IndexOf(targetEntity);
            if (owned >= 0)
                m_ownedTargets[owned] = newTargetEntity;
        }

        /// <summary>Puts the new target in place of the old one under whichever tag holds it.</summary>
        public void ReplaceTargetEntity(Entity targetEntity, Entity newTargetEntity)
        {
            foreach (KeyValuePair<uint, Entity> target in new List<KeyValuePair<uint, Entity>>(m_mandatoryTargets))
                if (ReferenceEquals(target.Value, targetEntity))
                    ReplaceTargetEntity(target.Key, targetEntity, newTargetEntity);
            foreach (TaggedEntity target in m_taggedTargets.ToArray())
                if (ReferenceEquals(target.Entity, targetEntity))
                    ReplaceTargetEntity(target.Tag, targetEntity, newTargetEntity);
        }

        /// <summary>Whether the rule owns the target (it was added as an owned one).</summary>
        protected bool IsTargetOwned(Entity target)
        {
            if (target == null)
                return false;
            foreach (TaggedEntity tagged in m_taggedTargets)
                if (ReferenceEquals(tagged.Entity, target))
                    return tagged.Flag;
            return m_ownedTargets.Contains(target);
        }

        /// <summary>How many entities the rule references.</summary>
        protected int ReferenceCount
        {
            get
            {
                int count = 0;
                foreach (Entity entity in ReferencedEntities)
                    count++;
                return count;
            }
        }

        /// <summary>Whether nothing is referenced under the tag.</summary>
        protected bool IsReferenceNull(uint tag)
        {
            foreach (Entity entity in GetReferencedEntities(tag, InterestSelection.Existing, true))
                return false;
            return true;
        }

        /// <summary>The tag the entity is referenced under; -1 when the rule does not reference it.</summary>
        protected int GetTagFromReferenceEntity(Entity entity)
        {
            foreach (KeyValuePair<uint, Entity> reference in m_mandatoryReferences)
                if (ReferenceEquals(reference.Value, entity))
                    return (int)reference.Key;
            foreach (TaggedEntity reference in m_taggedReferences)
                if (ReferenceEquals(reference.Entity, entity))
                    return (int)reference.Tag;
            foreach (RuleInterest interest in m_notMandatoryReferences)
                if (ReferenceEquals(interest.ReferencedObject, entity))
                    return interest.Tag;
            foreach (RuleInterest interest in m_orderedNotMandatoryReferences)
                if (ReferenceEquals(interest.ReferencedObject, entity))
                    return interest.Tag;
            return -1;
        }

        /// <summary>Whether a mandatory reference has no entity (its entity is not there).</summary>
        protected bool HasMandatoryReferenceUnresolved
        {
            get { return m_mandatoryReferences.ContainsValue(null); }
        }

        /// <summary>Whether a mandatory reference of the rule has no entity (unresolved references read as none).</summary>
        public bool HasMandatoryReferenceUnresolvedOrNull
        {
            get { return HasMandatoryReferenceUnresolved; }
        }

        /// <summary>The entities of the rule's mandatory references.</summary>
        protected IEnumerable<Entity> GetMandatoryReferencedEntities()
        {
            foreach (Entity entity in m_mandatoryReferences.Values)
                if (entity != null)
                    yield return entity;
        }

        /// <summary>The entities of the rule's not-mandatory references.</summary>
        protected IEnumerable<Entity> GetNotMandatoryReferencedEntities()
        {
            foreach (Entity entity in TaggedReferencedEntities)
                yield return entity;
            foreach (Entity entity in NotMandatoryReferencedEntities)
                yield return entity;
        }

        /// <summary>Every entity the rule is interested in: what it references.</summary>
        protected IEnumerable<Entity> GetAllInterests()
        {
            return ReferencedEntities;
        }

        /// <summary>The entities referenced under the tag that are of the type asked for.</summary>
        protected IList<T> GetReferenceEntities<T>(uint tag) where T : class
        {
            List<T> entities = new List<T>();
            foreach (Entity entity in GetReferencedEntities(tag, InterestSelection.Existing, true))
                if (entity is T)
                    entities.Add(entity as T);
            return entities;
        }

        /// <summary>The message kept under the tag; null when there is none.</summary>
        public ObjectStatus GetObjectStatus(uint tag)
        {
            KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus> status;
            return m_objectStatuses.TryGetValue(tag, out status) ? status.Value : null;
        }

        /// <summary>Keeps a message made before under the tag, of its category's kind (else of the kind kept there, else an error).</summary>
        protected void AddObjectStatus(uint tag, ObjectStatus objectStatus)
        {
            if (objectStatus == null)
                return;
            KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus> previous;
            ObjectStatusCategory.ObjectStatusCategoryType errorType = m_objectStatuses.TryGetValue(tag, out previous)
                ? previous.Key : ObjectStatusCategory.ObjectStatusCategoryType.Error;
            if (objectStatus.Category != null && objectStatus.Category.CategoryType != null)
                errorType = objectStatus.Category.CategoryType.Value;
            m_objectStatuses[tag] = new KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus>(errorType, objectStatus);
        }

        /// <summary>Points the entry (kept under the tag) at another entity.</summary>
        public void ReplaceEntryReferencedObject(uint tag, Entry entry, Entity newReferencedObject)
        {
            if (entry == null)
                return;
            entry.ReferencedObject = newReferencedObject;
            if (GetEntry(tag) == null)
                AddEntry(tag, entry);
        }
    }
}
