using System.Collections.Generic;
using Bentley.EC.Persistence;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Base of the model's rules: a rule keeps its target entities (the ones it computes) and its reference entities
    /// (the ones it reads), each under a tag; its interests are the entities it reads, its impact is on its targets.
    /// The rule manager evaluates it through IModelRule.Evaluate. A component switches a rule's references to other
    /// entities through SwitchReferences with ReferenceReplacers.
    /// </summary>
    public abstract partial class EnhancedRule : IModelRule, ICheckIntegrityReporter
    {
        /// <summary>Called once for each reference a rule can switch to another entity.</summary>
        public delegate void SwitchReferenceDelegate(ReferenceReplacer replacer);

        /// <summary>Replaces one referenced entity of a rule.</summary>
        public abstract class ReferenceReplacer
        {
            public abstract Entity EntityToReplace { get; }

            public abstract void Replace(Entity newEntity);
        }

        private sealed class TaggedEntityReplacer : ReferenceReplacer
        {
            private readonly EnhancedRule m_rule;
            private readonly Entity m_entity;

            internal TaggedEntityReplacer(EnhancedRule rule, Entity entity)
            {
                m_rule = rule;
                m_entity = entity;
            }

            public override Entity EntityToReplace { get { return m_entity; } }

            public override void Replace(Entity newEntity)
            {
                m_rule.ReplaceReferenceEntityInternal(m_entity, newEntity);
            }
        }

        private readonly SortedDictionary<uint, Entity> m_mandatoryTargets = new SortedDictionary<uint, Entity>();
        private readonly SortedDictionary<uint, Entity> m_mandatoryReferences = new SortedDictionary<uint, Entity>();
        private RuleState m_ruleState = RuleState.Activate;

        protected EnhancedRule()
        {
        }

        #region Entities

        protected void AddMandatoryTargetEntity(uint tag, Entity entity)
        {
            m_mandatoryTargets[tag] = entity;
        }

        protected void AddMandatoryReferenceEntity(uint tag, Entity entity)
        {
            m_mandatoryReferences[tag] = entity;
        }

        protected T GetTargetEntity<T>(uint tag) where T : Entity
        {
            foreach (Entity entity in GetTargetEntities(tag))
                return entity as T;
            return null;
        }

        protected T GetReferenceEntity<T>(uint tag) where T : class
        {
            foreach (Entity entity in GetReferencedEntities(tag, InterestSelection.Existing, true))
                return entity as T;
            return null;
        }

        /// <summary>The entities the rule reads: its tagged references and those a derived rule keeps itself.</summary>
        public IEnumerable<Entity> ReferencedEntities
        {
            get
            {
                foreach (Entity entity in m_mandatoryReferences.Values)
                    if (entity != null)
                        yield return entity;
                foreach (Entity entity in NotMandatoryReferencedEntities)
                    yield return entity;
                foreach (Entity entity in TaggedReferencedEntities)
                    yield return entity;
                foreach (Entity entity in InternalReferencedEntities)
                    if (entity != null)
                        yield return entity;
            }
        }

        /// <summary>The entities a derived rule references besides the tagged ones (none here).</summary>
        protected virtual IEnumerable<Entity> InternalReferencedEntities
        {
            get { yield break; }
        }

        /// <summary>The entities whose change makes the rule synchronize again: what it reads.</summary>
        protected virtual IEnumerable<Entity> SynchronizableInterest
        {
            get { return ReferencedEntities; }
        }

        /// <summary>Whether the reference to the entity is mandatory: it is one of the rule's tagged references.</summary>
        protected virtual bool IsReferenceMandatoryInternal(Entity referencedEntity)
        {
            return m_mandatoryReferences.ContainsValue(referencedEntity);
        }

        /// <summary>Whether the rule treats the referenced entity as unchanging (no rule does here).</summary>
        public virtual bool IsReferencedEntityConstant(Entity entity)
        {
            return IsTaggedReferenceConstant(entity);
        }

        /// <summary>Whether an entry takes part in the evaluation (every entry does here).</summary>
        protected virtual bool IsEntryActive(Entry entry)
        {
            return true;
        }

        /// <summary>Whether the rule leaves the target out of its impact (none is left out here).</summary>
        protected virtual bool VetoTarget(Entity target)
        {
            return false;
        }

        /// <summary>Drops a referenced entity from the rule.</summary>
        public void RemoveReferenceEntity(Entity referencedEntity)
        {
            RemoveReferenceEntityInternal(referencedEntity);
        }

        protected virtual void RemoveReferenceEntityInternal(Entity referencedEntity)
        {
            foreach (uint tag in new List<uint>(m_mandatoryReferences.Keys))
                if (ReferenceEquals(m_mandatoryReferences[tag], referencedEntity))
                    m_mandatoryReferences.Remove(tag);
            m_taggedReferences.RemoveAll(reference => ReferenceEquals(reference.Entity, referencedEntity));
        }

        /// <summary>The entities the rule computes.</summary>
        public IEnumerable<Entity> TargetEntities
        {
            get
            {
                foreach (Entity entity in m_mandatoryTargets.Values)
                    if (entity != null)
                        yield return entity;
                foreach (Entity entity in TaggedTargetEntities)
                    yield return entity;
            }
        }

        /// <summary>Offers each tagged reference to the delegate, which may replace it (a derived rule offers its own).</summary>
        public virtual void SwitchReferences(SwitchReferenceDelegate switchReferencesDelegate)
        {
            foreach (Entity entity in new List<Entity>(m_mandatoryReferences.Values))
                if (entity != null)
                    switchReferencesDelegate(new TaggedEntityReplacer(this, entity));
        }

        /// <summary>Replaces a referenced entity everywhere the rule holds it.</summary>
        public void ReplaceReferenceEntity(Entity referencedEntity, Entity newReferenceEntity)
        {
            ReplaceReferenceEntityInternal(referencedEntity, newReferenceEntity);
        }

        protected virtual void ReplaceReferenceEntityInternal(Entity referencedEntity, Entity newReferenceEntity)
        {
            foreach (uint tag in new List<uint>(m_mandatoryReferences.Keys))
                if (ReferenceEquals(m_mandatoryReferences[tag], referencedEntity))
                    m_mandatoryReferences[tag] = newReferenceEntity;
            ReplaceTaggedEntity(referencedEntity, newReferenceEntity);
        }

        #endregion

        #region Evaluation

        protected abstract RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info);

        RuleEvaluationReport IModelRule.Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo)
        {
            return Evaluate(objectTracker, changeEvents, transactionInfo);
        }

        public virtual IEnumerable<RuleInterestReference> GetInterests()
        {
            foreach (Entity entity in ReferencedEntities)
                yield return new RuleInterestReference(entity);
        }

        protected virtual bool HasImpact(ObjectChangeInfo changeEvents)
        {
            return true;
        }

        bool IRule.HasImpact(ObjectChangeInfo changeEvents)
        {
            return HasImpact(changeEvents);
        }

        public RuleState RuleState
        {
            get { return m_ruleState; }
            set { m_ruleState = value; }
        }

        protected virtual bool CanHaveManyInterests { get { return true; } }

        bool IRule.CanHaveManyInterests { get { return CanHaveManyInterests; } }

        public IEnumerable<RuleImpactOnTarget> GetImpactOnTargets()
        {
            return GetTargetChangesInternal();
        }

        protected virtual IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            foreach (Entity entity in TargetEntities)
                if (!VetoTarget(entity))
                    yield return new RuleImpactOnTarget(ChangeSetElementState.Modified, entity, false);
        }

        public virtual EvaluationMode EvaluationMode { get { return EvaluationMode.Normal; } }

        protected virtual bool EvaluateOnNew { get { return true; } }

        bool IRule.EvaluateOnNew { get { return EvaluateOnNew; } }

        public virtual bool IsInterestedByPresentationChanges { get { return false; } }

        public virtual bool IsInterestedByChangeForPresentation { get { return false; } }

        public virtual bool EvaluateWhenReadOnly { get { return false; } }

        public virtual ISynchronizableRule AsSynchronizable { get { return this as ISynchronizableRule; } }

        #endregion

        #region Integrity

        protected virtual void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        void ICheckIntegrityReporter.CheckIntegrity(ModelIntegrityReport report)
        {
            CheckIntegrity(report);
        }

        protected virtual ReparationStatus Repair()
        {
            return ReparationStatus.None;
        }

        ReparationStatus ICheckIntegrityReporter.Repair()
        {
            return Repair();
        }

        protected virtual bool IsCertified { get { return true; } }

        bool ICheckIntegrityReporter.IsCertified { get { return IsCertified; } }

        #endregion
    }
}
