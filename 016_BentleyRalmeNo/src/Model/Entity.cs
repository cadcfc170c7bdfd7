using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using Bentley.RalmeNo.DomainModel.Checking;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Tagging;
using Bentley.Logging;

namespace Bentley.RalmeNo.Model
{
   /// <summary>
   /// Base class for all model entities. Provides support for referencing rules and components, linking conditions to entities,
   /// and model integrity checking.
   /// </summary>
   [Serializable]
   [DebuggerDisplay("{m_instanceId} : {GetType().Name}")]
   public abstract class Entity : ITimeStampedEntity, ICheckIntegrityReporter
   {
      /// <summary>
      /// Instance ID and timestamp are excluded from copying, so a copy does not inherit the
      /// original's identity.
      /// </summary>
      [DoNotCopy]
      string m_instanceId;

      [DoNotCopy]
      double m_lastModified;
      IObjectHolder m_embeddingComponent;
      IObjectHolder m_drivingRuleHolder;
      IList m_mandatoryImpactingRules;
      IList m_referencingRuleInterest;
      IList m_referencingComponents;
      IList m_holdingComponents;
      IList m_entityExtensions;
      private bool m_newDrivingRuleLink;

      /// <summary>
      /// Base constructor.
      /// </summary>
      protected Entity()
      {
         m_referencingComponents = new ArrayList();
         m_holdingComponents = new ArrayList();
         m_referencingRuleInterest = new ArrayList();
         m_mandatoryImpactingRules = new ArrayList();
         m_embeddingComponent = new ObjectHolder();
         m_drivingRuleHolder = new ObjectHolder();
         m_entityExtensions = new ArrayList();
      }

      /// <summary>
      /// Gets the instance ID. Instance IDs are internally generated and unique within a model.
      /// </summary>
      /// <value>The instance id.</value>
      internal string InstanceId
      {
         get
         {
            return m_instanceId;
         }
      }

      /// <summary>
      /// Gets the instance ID prefixed for debugging display.
      /// </summary>
      /// <value>The debug id.</value>
      public string DebugID
      {
         get
         {
            return "EntityID::" + m_instanceId;
         }
      }

      private EntityTag EntityTag
      {
         get
         {
            return new EntityTag(m_instanceId);
         }
      }

      /// <summary>
      /// Gets the entity identifier. Entity IDs are externally visible identifiers that may or may not 
      /// be unique within a model.
      /// </summary>
      public string EntityID
      {
         get
         {
            // Null or empty instance ID yields null rather than a tag built from an empty string.
            if (String.IsNullOrEmpty(m_instanceId))
               return null;
            return EntityTag.ID;
         }
      }

      internal void SetInstanceId(string instanceId)
      {
         m_instanceId = instanceId;
      }

      /// <summary>
      /// Gets the qualified embedding relation to the embedding component, if this entity is 
      /// embedded in a component.
      /// </summary>
      /// <value>The component embedding.</value>
      protected internal QualifiedRelationEmbedding ComponentRelationEmbedding
      {
         get
         {
            // Only a Component in the holder yields a relation; any other object there gives null.
            Component component = m_embeddingComponent.ObjectReference as Component;
            if (component != null)
               return component.GetEmbeddingRelationToEntity(this);
            return null;
         }
      }

      /// <summary>
      /// Gets a value indicating whether this instance has embedding component.
      /// </summary>
      /// <value>
      /// 	<c>true</c> if this instance has embedding component; otherwise, <c>false</c>.
      /// </value>
      public bool HasEmbeddingComponent
      {
         get
         {
            return m_embeddingComponent.ObjectReference != null;
         }
      }

      /// <summary>
      /// Gets the embedding component.
      /// </summary>
      /// <value>The embedding component.</value>
      public Component EmbeddingComponent
      {
         get
         {
            // An entity with a parent for embedding reports the parent's component, so the lookup
            // walks up to the outermost parent.
            if (ParentForEmbedding != null)
               return ParentForEmbedding.EmbeddingComponent;
            return m_embeddingComponent.ObjectReference as Component;
         }
      }

      /// <summary>
      /// Gets the qualified referencing relations to all referencing components.
      /// </summary>
      /// <value>The qualified component relation.</value>
      protected IEnumerable<QualifiedRelationReferencing> ComponentRelationReferencing
      {
         get
         {
            // The null check matters because the setter can replace the list with null.
            if (ReferencingComponentsList != null)
            foreach (Component it in ReferencingComponentsList)
            {
               foreach (QualifiedRelationReferencing relation in it.GetReferencingRelationToEntity(this))
                  yield return relation;
            }
         }
      }

      /// <summary>
      /// Gets the qualified holding relations to all holding components.
      /// </summary>
      /// <value>The qualified component relation.</value>
      protected IEnumerable<QualifiedRelationHolding> ComponentRelationHolding
      {
         get
         {
            if (HoldingComponentsList != null)
               foreach (Component it in HoldingComponentsList)
               {
                  foreach (QualifiedRelationHolding relation in it.GetHoldingRelationToEntity(this))
                     yield return relation;
               }
         }
      }

      /// <summary>
      /// Gets the first affecting rule of the specified type.
      /// </summary>
      /// <typeparam name="T"></typeparam>
      /// <returns></returns>
      protected T GetAffectingRule<T>() where T : class
      {
         foreach (IRule it in AllAffectingRules)
         {
            T t = it as T;
            if (t != null)
               return t;
         }
         return null;
      }

      /// <summary>
      /// Gets a value indicating whether this instance is affected by any rule.
      /// </summary>
      /// <value>
      /// 	<c>true</c> if this instance is affected by any rule; otherwise, <c>false</c>.
      /// </value>
      public bool IsAffectedByAnyRule
      {
         get
         {
            // Only checks whether the sequence has a first element, so it stops after one rule.
            foreach (IRule it in AllAffectingRules)
            {
               return true;
            }
            return false;
         }
      }

      /// <summary>
      /// Create a new extension entity for this entity.
      /// </summary>
      /// <typeparam name="T">The type (class derived from <seealso cref="Bentley.RalmeNo.Model.XMLEntityExtension"/>)</typeparam>
      /// <returns>The new instance. Returns null if an extension entity for the specified type exsists already.</returns>
      protected T AddExtension<T>() where T : XMLEntityExtension<T>, new()
      {
         // One extension per type. A second add for a type that is already present returns null
         // and leaves the existing data untouched.
         string key = XMLEntityExtension<T>.Key;
         foreach (EntityExtension extension in m_entityExtensions)
         {
            if (extension.Tag == key)
               return null;
         }
         EntityExtension entityExt = new EntityExtension();
         // Set stamps the new extension with the type key as its tag and writes the initial
         // fragment into entityExt before it is stored.
         XMLEntityExtensionBase ext = new T();
         ext.Set(entityExt, key);
         m_entityExtensions.Add(entityExt);
         return ext as T;
      }

      /// <summary>
      /// Get an extension entity for this entity.
      /// </summary>
      /// <typeparam name="T">The type (class derived from <seealso cref="Bentley.RalmeNo.Model.XMLEntityExtension"/>)</typeparam>
      /// <returns>The instance. Returns null if an extension entity for the specified type does not exist.</returns>
      protected T GetExtension<T>() where T : XMLEntityExtension<T>, new()
      {
         string key = XMLEntityExtension<T>.Key;
         foreach (EntityExtension extension in m_entityExtensions)
         {
            if (extension.Tag == key)
            {
               // Each call returns a new wrapper over the stored extension. Changes go back
               // through Save on that extension.
               T ext = new T();
               ext.Set(extension);
               return ext;
            }
         }
         return null;
      }

      /// <summary>
      /// Removes the extension entity of the specified type from this entity.
      /// </summary>
      /// <typeparam name="T">The type (class derived from <seealso cref="Bentley.RalmeNo.Model.XMLEntityExtension"/>)</typeparam>
      protected void RemoveExtension<T>()
      {
         // Removes only the first match. The loop breaks before removing because removing from the
         // list during foreach would throw.
         string key = XMLEntityExtension<T>.Key;
         EntityExtension entityExtension = null;
         foreach (EntityExtension extension in m_entityExtensions)
         {
            if (extension.Tag == key)
            {
               entityExtension = extension;
               break;
            }
         }
         if (entityExtension != null)
            m_entityExtensions.Remove(entityExtension);
      }

      #region internal properties like holders and lists

      /// <summary>
      /// For internal use only.
      /// Gets the embedding component holder.
      /// </summary>
      /// <value>The embedding component holder.</value>
      internal IObjectHolder EmbeddingComponentHolder
      {
         get
         {
            return m_embeddingComponent;
         }
         set
         {
            m_embeddingComponent = value;
         }
      }

      /// <summary>
      /// For internal use only.
      /// Gets the driving rule holder.
      /// </summary>
      /// <value>The driving rule holder.</value>
      internal IObjectHolder DrivingRuleHolder
      {
         get
         {
            return m_drivingRuleHolder;
         }
         set
         {
            m_drivingRuleHolder = value;
         }
      }

      /// <summary>
      /// For internal use only.
      /// Gets the driving rule.
      /// </summary>
      /// <value>The driving rule.</value>
      protected EnhancedRule DrivingRule
      {
         get
         {
            return m_drivingRuleHolder.ObjectReference as EnhancedRule;
         }
      }

      /// <summary>
      /// For internal use only.
      /// Sets the driving rule inverse reference to a rule.
      /// </summary>
      /// <param name="rule">The rule.</param>
      internal void SetDrivingRule(EnhancedRule rule)
      {
         m_drivingRuleHolder.ObjectReference = rule;
      }

      internal IList ReferencingComponentsList
      {
         get
         {
            return m_referencingComponents;
         }
         set
         {
            m_referencingComponents = value;
         }
      }

      internal IList ReferencingRuleInterestList
      {
         get
         {
            return m_referencingRuleInterest;
         }
         set
         {
            m_referencingRuleInterest = value;
         }
      }

      internal IList MandatoryImpactingRuleList
      {
         get
         {
            return m_mandatoryImpactingRules;
         }
         set
         {
            m_mandatoryImpactingRules = value;
         }
      }
      protected IEnumerable<EnhancedRule> MandatoryImpactingRules
      {
         get
         {
            foreach (EnhancedRule rule in m_mandatoryImpactingRules)
            {
               yield return rule;
            }
         }
      }

      protected IEnumerable<RuleInterest> GetReferencingRuleInterest()
      {
         foreach (object it in m_referencingRuleInterest)
         {
            RuleInterest ri = it as RuleInterest;
            if (ri != null)
            {
               yield return ri;
            }
         }
      }

      internal IList HoldingComponentsList
      {
         get
         {
            return m_holdingComponents;
         }
         set
         {
            m_holdingComponents = value;
         }
      }

      internal IList EntityExtensionsList
      {
         get
         {
            return m_entityExtensions;
         }
         set
         {
            m_entityExtensions = value;
         }
      }
      #endregion

      /// <summary>
      /// Serves as a hash function for a particular type.
      /// </summary>
      /// <returns>
      /// A hash code for the current <see cref="T:System.Object"/>.
      /// </returns>
      public override int GetHashCode()
      {
         // Entities without an instance ID fall back to reference hashing. Assigning an ID later
         // changes the hash, so do not put such an entity into a hashed collection before its ID
         // is set.
         if (m_instanceId == null)
            return base.GetHashCode();
         return m_instanceId.GetHashCode();
      }

      /// <summary>
      /// Returns a <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
      /// </summary>
      /// <returns>
      /// A <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
      /// </returns>
      public override string ToString()
      {
         return m_instanceId;
      }

      /// <summary>
      /// Sets the last modified.
      /// </summary>
      /// <param name="date">The date.</param>
      public void SetLastModified(double date)
      {
         m_lastModified = date;
      }

      /// <summary>
      /// Gets the last modified time stamp.
      /// </summary>
      /// <value>The last modified time stamp.</value>
      public double LastModified
      {
         get
         {
            return m_lastModified;
         }
      }

      /// <summary>
      /// Gets all the rules that references this entity as a target entity, including presentation impacting rules.
      /// </summary>
      /// <value>All rule references.</value>
      public IEnumerable<IRule> AllRuleReferences
      {
         get
         {
            return RuleManager.GetRulesReferencingObject(this);
         }
      }

      protected IEnumerable<IRule> AllRuleReferencesStrict
      {
         get
         {
            return RuleManager.GetRulesReferencingObjectStrict(this);
         }
      }

      /// <summary>
      /// Gets all the rules that references this entity as a target entity excluding presentation impacting rules.
      /// </summary>
      /// <value>All rule references.</value>
      public IEnumerable<IRule> AllRuleReferencesDirect
      {
         get
         {
            return RuleManager.GetRulesReferencingObjectDirect(this);
         }
      }

      /// <summary>
      /// Gets all rule references including descendant component rule for mandatory references.
      /// </summary>
      /// <value>All rule references.</value>
      public IEnumerable<IRule> AllRuleReferencesMandatory
      {
         get
         {
            return RuleManager.GetRulesReferencingObjectMandatoryReference(this);
         }
      }

      /// <summary>
      /// Gets all the rules that references this entity as a target entity from within the set of rules
      /// that references this entity as a target entity, including presentation impacting rules.
      /// </summary>
      /// <value>All rule references.</value>
      public IEnumerable<TRule> GetRuleReferences<TRule>() where TRule : class 
      {
         foreach (IRule rule in AllRuleReferences)
         {
            if (rule is TRule)
               yield return rule as TRule;
         }

      }

      /// <summary>
      /// Gets all the rules that references this entity as a target entity from within the set of rules
      /// that references this entity as a target entity, excluding presentation impacting rules.
      /// </summary>
      /// <value>All rule references.</value>
      public IEnumerable<TRule> GetRuleReferencesDirect<TRule>() where TRule : class
      {
         foreach (IRule rule in AllRuleReferencesDirect)
         {
            if (rule is TRule)
               yield return rule as TRule;
         }
      }
      public IEnumerable<TRule> GetRuleReferencesStrict<TRule>() where TRule : class
      {
         foreach (IRule rule in AllRuleReferencesStrict)
         {
            if (rule is TRule)
               yield return rule as TRule;
         }
      }

      protected virtual void AddDependentEntitiesInternal(AddRelatedEntityDelegate d)
      {
         AddDependentEntitiesInternal(d, AllRuleReferencesStrict);
      }

      protected void AddDependentEntitiesInternal(AddRelatedEntityDelegate d, IEnumerable<IRule> ruleRefecences)
      {
         foreach (IRule rule in ruleRefecences)
         {
            foreach (RuleImpactOnTarget impactOnTarget in rule.GetImpactOnTargets())
            {
               // Presentation impacts are skipped, so only entities whose data a rule impacts
               // count as dependents. The entity may be null and is passed through to the callback
               // as it is.
               if (!impactOnTarget.IsOnPresentation)
               {
                  Entity impactEntity = impactOnTarget.CLRObject as Entity;
                  d(impactEntity, rule);
               }
            }
         }
      }

      /// <summary>
      /// Gets all rules that impacts this entity.
      /// </summary>
      /// <value>All affecting rules.</value>
      public IEnumerable<IRule> AllAffectingRules
      {
         get
         {
            return RuleManager.GetRulesAffectingObject(this);
         }
      }

      protected virtual void AddRootEntitiesInternal(AddRelatedEntityDelegate d)
      {
         foreach (IRule rule in AllAffectingRules)
         {
            EnhancedRule eRule = rule as EnhancedRule;
            if (eRule != null)
            {
               foreach (Entity entity in eRule.ReferencedEntities)
               {
                  d(entity, rule);
               }
            }
         }
      }

      private static void AddEntityInDictionary(IDictionary<Entity, bool> entityDictionary, Entity entity)
      {
         // The dictionary acts as a set. It drops nulls and duplicates, and the bool values are
         // never read.
         if (entity != null && !entityDictionary.ContainsKey(entity))
            entityDictionary.Add(entity, false);
      }

      public IEnumerable<Entity> GetDependentsEntities()
      {
         Dictionary<Entity, bool> entityDictionary = new Dictionary<Entity, bool>();

         AddRelatedEntityDelegate d = ( Entity entity, IRule rule) => AddEntityInDictionary(entityDictionary, entity);
         AddDependentEntitiesInternal(d);
         // Returns the live key collection, which the caller enumerates after this method has
         // filled it.
         return entityDictionary.Keys;
      }
      public delegate bool AcceptDependentEntityDelegate(Entity source, Entity dependent, IRule rule);

      protected delegate void AddRelatedEntityDelegate(Entity entity, IRule rule);

      public IEnumerable<Entity> GetDependentsEntities(AcceptDependentEntityDelegate acceptEntity)
      {
         Dictionary<Entity, bool> entityDictionary = new Dictionary<Entity, bool>();

         AddRelatedEntityDelegate d = delegate(Entity entity, IRule rule)
         {
            // A null filter accepts every dependent.
            if (acceptEntity == null || acceptEntity(this, entity, rule))
               AddEntityInDictionary(entityDictionary, entity);
         };
         AddDependentEntitiesInternal(d);
         return entityDictionary.Keys;
      }

      public IEnumerable<Entity> GetRootEntities()
      {
         Dictionary<Entity, bool> entityDictionary = new Dictionary<Entity, bool>();

         AddRelatedEntityDelegate d = (Entity entity, IRule rule) => AddEntityInDictionary(entityDictionary, entity);
         AddRootEntitiesInternal(d);
         return entityDictionary.Keys;
      }

      public bool IsReferencedInComponent
      {
         get 
         {
            return m_referencingComponents.Count > 0;
         }
      }

      public virtual bool IsEmbeddedInComponent
      {
         get
         {
            // Either this entity's own holder has a component defined, or its embedding parent is
            // embedded in one, checked recursively.
            return m_embeddingComponent.IsReferenceDefined || ((ParentForEmbedding != null) && ParentForEmbedding.IsEmbeddedInComponent);
         }
      }

      public bool IsEmbedded
      {
         get
         {
            return IsEmbeddedInComponent || IsEmbeddedInSomethingElseThanComponent;
         }
      }

      protected virtual bool IsEmbeddedInSomethingElseThanComponent
      {
         get
         {
            return (ParentForEmbedding != null) && ParentForEmbedding.IsEmbeddedInSomethingElseThanComponent; 
         }
      }

      public virtual IEnumerable<Entity> GetEntitiesThatWillBeDeletedWithMe()
      {
         yield break;
      }

      public virtual IEnumerable<Entity> GetAllItemsForDeletion()
      {
         yield return this;
      }

      protected virtual Entity ParentForEmbedding
      {
         get
         {
            return null;
         }
      }


      protected virtual Entity EffectiveEntity
      {
         get
         {
            return this;
         }
      }


      private bool DependsOn(Entity entity,ICollection<Entity> visited)
      {
         // The visited set stops cycles in the rule and embedding graph. A node reached a second
         // time contributes false, so the search ends without recursing forever.
         if (visited.Contains(this))
            return false;

         visited.Add(this);
         // Compares the effective entity, which subclasses may redirect, with the target by
         // reference.
         if (EffectiveEntity == entity)
            return true;
         Component component = EmbeddingComponent;
         // Checks the embedding component first, then the roots of rules affecting this entity,
         // and stops at the first path found.
         if (component != null && component.DependsOn(entity, visited))
            return true;
         if (EffectiveEntity != null)
            foreach (Entity rootEntity in EffectiveEntity.GetRootEntities())
            {
               if (rootEntity.DependsOn(entity, visited))
                  return true;
            }
         return false;
      }

      public bool DependsOn(Entity entity)
      {
         return DependsOn(entity, new KeyedCollection<Entity>());
      }

      #region For internal use only.

      protected internal bool UseNewDrivingRuleLink
      {
         get
         {
            return m_newDrivingRuleLink;
         }
         set
         {
            m_newDrivingRuleLink = value;
         }
      }
      #endregion

      #region Model checking

      protected virtual void CheckIntegrity(ModelIntegrityReport report)
      {
      }
      void ICheckIntegrityReporter.CheckIntegrity(ModelIntegrityReport report)
      {
         CheckIntegrity(report);
      }
      bool ICheckIntegrityReporter.IsCertified
      {
         get
         {
            // Entities are never certified, so integrity checks always run on them.
            return false;
         }
      }

      protected virtual ReparationStatus Repair()
      {
         // By default nothing is repaired. Subclasses override this together with CheckIntegrity.
         return ReparationStatus.NotRepaired;
      }
      ReparationStatus ICheckIntegrityReporter.Repair()
      {
         return Repair();
      }
      #endregion
   }
}
