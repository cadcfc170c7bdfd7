using System.Collections.Generic;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The rule's entries (the input values it reads, each under a tag), its civil model, and its tagged targets and
    /// not-mandatory references that a tag may hold several of (driven and owned targets, optional references).
    /// </summary>
    public abstract partial class EnhancedRule
    {
        /// <summary>Which of the references under a tag GetReferencedEntities returns.</summary>
        public enum InterestSelection
        {
            /// <summary>The references whose entity is there.</summary>
            Existing = 0,
            /// <summary>Every reference (an unresolved one as null).</summary>
            SelectAll = 1,
        }

        private sealed class TaggedEntity
        {
            internal TaggedEntity(uint tag, Entity entity, bool flag)
            {
                Tag = tag;
                Entity = entity;
                Flag = flag;
            }

            internal readonly uint Tag;
            internal Entity Entity;
            /// <summary>For a target: owned by the rule; for a reference: constant.</summary>
            internal readonly bool Flag;
        }

        private readonly SortedDictionary<uint, Entry> m_entries = new SortedDictionary<uint, Entry>();
        private readonly List<TaggedEntity> m_taggedTargets = new List<TaggedEntity>();
        private readonly List<TaggedEntity> m_taggedReferences = new List<TaggedEntity>();
        private CivilModel m_civilModel;

        protected EnhancedRule(CivilModel civilModel)
        {
            m_civilModel = civilModel;
        }

        /// <summary>The civil model the rule belongs to.</summary>
        public CivilModel CivilModel
        {
            get { return m_civilModel; }
            protected set { m_civilModel = value; }
        }

        #region Entries

        /// <summary>Keeps the entry under the tag (replacing the one there).</summary>
        public void AddEntry(uint tag, Entry entry)
        {
            if (entry == null)
                m_entries.Remove(tag);
            else
                m_entries[tag] = entry;
        }

        /// <summary>The entry under the tag; null when there is none.</summary>
        public Entry GetEntry(uint tag)
        {
            Entry entry;
            return m_entries.TryGetValue(tag, out entry) ? entry : null;
        }

        /// <summary>Puts the new entry under the tag in place of the old one (which the caller names as it reads it).</summary>
        public void ReplaceEntry(uint tag, Entry oldEntry, Entry newEntry)
        {
            AddEntry(tag, newEntry);
        }

        /// <summary>Drops the entry under the tag when it is the one named (or the caller names none).</summary>
        public void RemoveEntry(uint tag, Entry entry)
        {
            Entry current = GetEntry(tag);
            if (current != null && (entry == null || ReferenceEquals(current, entry)))
                m_entries.Remove(tag);
        }

        public void RemoveEntry(uint tag)
        {
            m_entries.Remove(tag);
        }

        /// <summary>Exchanges the entries of two tags.</summary>
        protected void SwitchEntries(int tag1, int tag2)
        {
            Entry first = GetEntry((uint)tag1);
            Entry second = GetEntry((uint)tag2);
            AddEntry((uint)tag1, second);
            AddEntry((uint)tag2, first);
        }

        /// <summary>The rule's entries in tag order.</summary>
        public IEnumerable<Entry> Entries
        {
            get { return m_entries.Values; }
        }

        #endregion

        #region Tagged targets

        /// <summary>A target the rule computes and does not own; several may share a tag.</summary>
        protected void AddDrivenTargetEntity(uint tag, Entity entity)
        {
            if (entity != null)
                m_taggedTargets.Add(new TaggedEntity(tag, entity, false));
        }

        /// <summary>A target the rule computes and owns (it goes with the rule).</summary>
        protected void AddMandatoryOwnedTargetEntity(uint tag, Entity entity)
        {
            if (entity != null)
                m_taggedTargets.Add(new TaggedEntity(tag, entity, true));
        }

        protected IEnumerable<Entity> GetTargetEntities(uint tag)
        {
            Entity mandatory;
            if (m_mandatoryTargets.TryGetValue(tag, out mandatory) && mandatory != null)
                yield return mandatory;
            foreach (TaggedEntity target in m_taggedTargets.ToArray())
                if (target.Tag == tag)
                    yield return target.Entity;
        }

        protected IEnumerable<T> GetTargetEntities<T>(uint tag) where T : Entity
        {
            foreach (Entity entity in GetTargetEntities(tag))
                if (entity is T)
                    yield return (T)entity;
        }

        protected void RemoveTargetEntities(uint tag)
        {
            m_mandatoryTargets.Remove(tag);
            m_taggedTargets.RemoveAll(target => target.Tag == tag);
        }

        protected void RemoveTargetEntity(uint tag, Entity entity)
        {
            Entity mandatory;
            if (m_mandatoryTargets.TryGetValue(tag, out mandatory) && ReferenceEquals(mandatory, entity))
                m_mandatoryTargets.Remove(tag);
            m_taggedTargets.RemoveAll(target => target.Tag == tag && ReferenceEquals(target.Entity, entity));
        }

        private IEnumerable<Entity> TaggedTargetEntities
        {
            get
            {
                foreach (TaggedEntity target in m_taggedTargets)
                    if (target.Entity != null)
                        yield return target.Entity;
            }
        }

        #endregion

        #region Tagged not-mandatory references

        /// <summary>A reference the rule can do without; several may share a tag. A constant one does not make the rule evaluate.</summary>
        protected void AddNotMandatoryReferenceEntity(uint tag, Entity entity, bool isConstant)
        {
            if (entity != null)
                m_taggedReferences.Add(new TaggedEntity(tag, entity, isConstant));
        }

        protected void AddNotMandatoryReferenceEntity(uint tag, Entity entity)
        {
            AddNotMandatoryReferenceEntity(tag, entity, false);
        }

        /// <summary>The entities referenced under the tag (the mandatory one first).</summary>
        protected IList<Entity> GetReferenceEntities(uint tag)
        {
            List<Entity> entities = new List<Entity>();
            foreach (Entity entity in GetReferencedEntities(tag, InterestSelection.Existing, true))
                entities.Add(entity);
            return entities;
        }

        /// <summary>The entities referenced under the tag: the mandatory one, and the not-mandatory ones when asked.</summary>
        protected IEnumerable<Entity> GetReferencedEntities(uint tag, InterestSelection selection, bool includeNotMandatory)
        {
            Entity mandatory;
            if (m_mandatoryReferences.TryGetValue(tag, out mandatory) && (mandatory != null || selection == InterestSelection.SelectAll))
                yield return mandatory;
            if (!includeNotMandatory)
                yield break;
            foreach (TaggedEntity reference in m_taggedReferences.ToArray())
                if (reference.Tag == tag && (reference.Entity != null || selection == InterestSelection.SelectAll))
                    yield return reference.Entity;
        }

        protected void RemoveNotMandatoryReferenceEntity(uint tag, Entity entity)
        {
            m_taggedReferences.RemoveAll(reference => reference.Tag == tag && ReferenceEquals(reference.Entity, entity));
        }

        private IEnumerable<Entity> TaggedReferencedEntities
        {
            get
            {
                foreach (TaggedEntity reference in m_taggedReferences)
                    if (reference.Entity != null)
                        yield return reference.Entity;
            }
        }

        private bool IsTaggedReferenceConstant(Entity entity)
        {
            foreach (TaggedEntity reference in m_taggedReferences)
                if (ReferenceEquals(reference.Entity, entity))
                    return reference.Flag;
            return false;
        }

        private void ReplaceTaggedEntity(Entity referencedEntity, Entity newReferenceEntity)
        {
            foreach (TaggedEntity reference in m_taggedReferences)
                if (ReferenceEquals(reference.Entity, referencedEntity))
                    reference.Entity = newReferenceEntity;
        }

        #endregion
        #region Object statuses

        private readonly SortedDictionary<uint, KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus>> m_objectStatuses =
            new SortedDictionary<uint, KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus>>();

        /// <summary>Records a message of the kind (error, warning, information) under the tag, replacing the one there.</summary>
        public ObjectStatus AddObjectStatus(string applicationId, ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, string objectName, string shortMessage, string longMessage)
        {
            ObjectStatus status = new ObjectStatus(applicationId, objectName, shortMessage, longMessage, errorTag);
            m_objectStatuses[errorTag] = new KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus>(errorType, status);
            return status;
        }

        /// <summary>Drops the message under the tag (and a geometric one, owned under the negative tag; tag 0 has none).</summary>
        public void RemoveObjectStatus(uint errorTag)
        {
            m_objectStatuses.Remove(errorTag);
            if (errorTag != 0)
                RemoveTargetEntities(unchecked((uint)-(int)errorTag));
        }

        /// <summary>The messages of the kind the rule holds.</summary>
        public IEnumerable<ObjectStatus> GetObjectStatuses(ObjectStatusCategory.ObjectStatusCategoryType errorType)
        {
            foreach (KeyValuePair<ObjectStatusCategory.ObjectStatusCategoryType, ObjectStatus> status in m_objectStatuses.Values)
                if (status.Key == errorType)
                    yield return status.Value;
        }

        #endregion
        #region References by tag

        /// <summary>Puts the new entity under the tag in place of the old one (or, with no old one, as the tag's reference).</summary>
        protected void ReplaceReferenceEntity(uint tag, Entity referencedEntity, Entity newReferenceEntity)
        {
            Entity mandatory;
            if (m_mandatoryReferences.TryGetValue(tag, out mandatory) && (referencedEntity == null || ReferenceEquals(mandatory, referencedEntity)))
            {
                m_mandatoryReferences[tag] = newReferenceEntity;
                return;
            }
            foreach (TaggedEntity reference in m_taggedReferences)
                if (reference.Tag == tag && ReferenceEquals(reference.Entity, referencedEntity))
                {
                    reference.Entity = newReferenceEntity;
                    return;
                }
            if (newReferenceEntity != null)
                m_mandatoryReferences[tag] = newReferenceEntity;
        }

        /// <summary>Drops the entity referenced under the tag (every reference of the tag when none is named).</summary>
        protected void RemoveReferenceEntity(uint tag, Entity referencedEntity)
        {
            Entity mandatory;
            if (m_mandatoryReferences.TryGetValue(tag, out mandatory) && (referencedEntity == null || ReferenceEquals(mandatory, referencedEntity)))
                m_mandatoryReferences.Remove(tag);
            m_taggedReferences.RemoveAll(reference => reference.Tag == tag && (referencedEntity == null || ReferenceEquals(reference.Entity, referencedEntity)));
        }

        #endregion
    }
}
