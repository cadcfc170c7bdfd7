 /*
  * Keeps three lists of qualified relations from a component to other entities (embedding,
  * referencing and holding) plus a list of rules. Each relation list is an IListWithProperties
  * field wrapped by a typed accessor, which reaches it through a delegate and a
  * QualifiedReferenceList. Reading members back through an accessor re-attaches the referenced
  * entity and this component as parent to each relation. Subclasses add relations with running
  * indexes per link type, remove them by entity or link type, and swap referenced entities.
  * Enumeration yields embedding, then referencing, then holding relations. Integrity checking logs
  * relations with no target, and embedded entities whose embedding component is not this one.
  */
 using System.Collections;
 using System.Collections.Generic;
 using Bentley.RalmeNo.Objects;
 
 namespace Bentley.RalmeNo.Model
 {
     using System;
 
     /// <summary>
     /// Base accessor over one relation list, where T fixes which relation kind it holds. Entries
     /// are QualifiedReference objects built from the relation's referenced entity and the relation
     /// itself.
     /// </summary>
     internal abstract class QualifiedReferenceAccessorForType<T> where T : QualifiedRelation
     {
         private QualifiedReferenceList m_list;
         private Component m_parent;
         
         /// <summary>
         /// Exposes the list the delegate supplies, so Component can test membership and remove
         /// entries without going through typed relations.
         /// </summary>
         public IListWithProperties InnerList
         {
             get 
             {
                 return m_list.InnerList;
             }
         }
 
         protected QualifiedReferenceAccessorForType(Component parent, QualifiedReferenceList.GetInnerListDelegate del)
         {
             m_list = new QualifiedReferenceList(del);
             m_parent = parent;
         }
 
         internal int GetCount()
         {
             return m_list.Count;
         }
 
         /// <summary>
         /// Builds a fresh QualifiedReference from the relation's entity and the relation, so a hit
         /// depends on how the list compares entries. The embedding accessor treats -1 as absent.
         /// </summary>
         internal int GetIndexOf(T o)
         {
             QualifiedReference r = new QualifiedReference(o.ReferencedEntity, o);
             return m_list.IndexOf(r);
         }
 
         /// <summary>
         /// The stored holder is the relation itself. Its ReferencedEntity and ParentComponent are
         /// set again on every read, so relations coming out of GetMembers carry both.
         /// </summary>
         private T GetPersisted(QualifiedReference r)
         {
             T t = r.Holder as T;
             t.ReferencedEntity = r.ReferencedObject as Entity;
             t.ParentComponent = m_parent;
             return t;
         }
 
         /// <summary>
         /// Lazy: entries are read and restored only as the caller enumerates.
         /// </summary>
         internal IEnumerable<T> GetMembers()
         {
             foreach (QualifiedReference r in m_list.GetMembers())
             {
                 yield return GetPersisted(r);
             }
         }
 
         internal void RemoveAtImpl(int index)
         {
             m_list.RemoveAt(index);
         }
 
         internal void ClearImpl()
         {
             m_list.Clear();
         }
 
         /// <summary>
         /// Virtual so a subclass can filter; the base version adds without any duplicate check.
         /// </summary>
         internal virtual void Add(T interest)
         {
             QualifiedReference r = new QualifiedReference(interest.ReferencedEntity, interest);
             m_list.Add(r);
         }
 
         internal void Replace(Entity entity, Entity newEntity)
         {
             m_list.Replace(entity, newEntity);
         }
     }
 
 
     internal class QualifiedReferenceAccessorForReferencing : QualifiedReferenceAccessorForType<QualifiedRelationReferencing>
     {
         public QualifiedReferenceAccessorForReferencing(Component parent, QualifiedReferenceList.GetInnerListDelegate del)
             : base(parent, del)
         {
         }
     }
 
     internal class QualifiedReferenceAccessorForEmbedding : QualifiedReferenceAccessorForType<QualifiedRelationEmbedding>
     {
         public QualifiedReferenceAccessorForEmbedding(Component parent, QualifiedReferenceList.GetInnerListDelegate del)
             : base(parent, del)
         {
         }
 
         /// <summary>
         /// Adds only when no equal entry is found, so embedding the same relation twice leaves a
         /// single entry.
         /// </summary>
         internal override void Add(QualifiedRelationEmbedding interest)
         {
             if (GetIndexOf(interest) == -1)
                 base.Add(interest);
         }
     }
 
     internal class QualifiedReferenceAccessorForHolding : QualifiedReferenceAccessorForType<QualifiedRelationHolding>
     {
         public QualifiedReferenceAccessorForHolding(Component parent, QualifiedReferenceList.GetInnerListDelegate del)
             : base(parent, del)
         {
         }
     }
 
 
     /// <summary>
     /// Base class for all objects which can be referenced and embedded.
     /// </summary>
     public abstract class Component : FeaturizedEntity, ICheckIntegrityReporter
     {
         /// <summary>
         /// Backing lists for the three relation kinds; the internal setters below replace these
         /// fields.
         /// </summary>
         private IListWithProperties m_qualifiedRelationsReferencingList;
         private IListWithProperties m_qualifiedRelationsHoldingList;
         private IListWithProperties m_qualifiedRelationsEmbeddingList;
 
         [DoNotCopy]
         private QualifiedReferenceAccessorForReferencing m_qualifiedRelationsReferencing;
 
         [DoNotCopy]
         private QualifiedReferenceAccessorForEmbedding m_qualifiedRelationsEmbedding;
 
         [DoNotCopy]
         private QualifiedReferenceAccessorForHolding m_qualifiedRelationsHolding;
         /// <summary>
         /// Typed as plain IList so RulesList can substitute another list.
         /// </summary>
         private IList m_rules = null;
 
         protected abstract void SwitchReferences(EnhancedRule.SwitchReferenceDelegate switchReferencesDelegate);
 
         /// <summary>
         /// Each delegate returns the field's value at the time it is invoked, not necessarily the
         /// list created here.
         /// </summary>
         protected internal Component(bool assignNewSyncId)
             : base(assignNewSyncId)
         {
             m_qualifiedRelationsEmbeddingList = new ArrayListWithProperties();
             m_qualifiedRelationsEmbedding = new QualifiedReferenceAccessorForEmbedding(this, delegate { return m_qualifiedRelationsEmbeddingList; });
 
             m_qualifiedRelationsReferencingList = new ArrayListWithProperties();
             m_qualifiedRelationsReferencing = new QualifiedReferenceAccessorForReferencing(this, delegate { return m_qualifiedRelationsReferencingList; });
 
             m_qualifiedRelationsHoldingList = new ArrayListWithProperties();
             m_qualifiedRelationsHolding = new QualifiedReferenceAccessorForHolding(this, delegate { return m_qualifiedRelationsHoldingList; });
 
             m_rules = new ArrayList();
         }
 
         protected void AddRule(EnhancedRule rule)
         {
             m_rules.Add(rule);
         }
 
         protected bool EmbedsRule(EnhancedRule rule)
         {
             return m_rules.Contains(rule);
         }
 
         protected void RemoveRule(EnhancedRule rule)
         {
             m_rules.Remove(rule);
         }
 
         /// <summary>
         /// Uses an as-cast, so an entry that is not an EnhancedRule comes out as null rather than
         /// throwing.
         /// </summary>
         protected IEnumerable<EnhancedRule> EmbeddedRules
         {
             get
             {
                 foreach (object o in m_rules)
                 {
                     yield return o as EnhancedRule;
                 }
             }
         }
 
         /// <summary>
         /// Orders relations of all three kinds carrying linkType; the Add methods read the last
         /// entry of this list to pick the next index.
         /// </summary>
         protected List<QualifiedRelation> GetRelationsOrdered(string linkType)
         {
             return QualifiedRelation.GetOrderedRelations(GetRelations(), linkType);
         }
 
         /// <summary>
         /// Yields embedding relations first, then referencing, then holding. The filtered view,
         /// the ordered view and CheckIntegrity all build on this sequence.
         /// </summary>
         protected IEnumerable<QualifiedRelation> GetRelations()
         {
             foreach (QualifiedRelation rel in m_qualifiedRelationsEmbedding.GetMembers())
             {
                 yield return rel;
             }
             foreach (QualifiedRelation rel in m_qualifiedRelationsReferencing.GetMembers())
             {
                 yield return rel;
             }
             foreach (QualifiedRelation rel in m_qualifiedRelationsHolding.GetMembers())
             {
                 yield return rel;
             }
         }
 
         /// <summary>
         /// Checks embedding, holding, then referencing, and removes from the first list containing
         /// the entity, so at most one list changes per call.
         /// </summary>
         private bool Remove(Entity entity)
         {
             if (m_qualifiedRelationsEmbeddingList.Contains(entity))
             {
                 m_qualifiedRelationsEmbeddingList.Remove(entity);
                 return true;
             }
             
             if (m_qualifiedRelationsHoldingList.Contains(entity))
             {
                 m_qualifiedRelationsHoldingList.Remove(entity);
                 return true;
             }
             
             if (m_qualifiedRelationsReferencingList.Contains(entity))
             {
                 m_qualifiedRelationsReferencingList.Remove(entity);
                 return true;
             }
             
             
             return false;
         }
 
         protected bool RemoveEmbedded(Entity entity)
         {
             if (m_qualifiedRelationsEmbeddingList.Contains(entity))
             {
                 m_qualifiedRelationsEmbeddingList.Remove(entity);
                 return true;
             }
             
             return false;
         }
 
         protected bool RemoveReferenced(Entity entity)
         {
             if (m_qualifiedRelationsReferencingList.Contains(entity))
             {
                 m_qualifiedRelationsReferencingList.Remove(entity);
                 return true;
             }
 
             return false;
         }
 
         /// <summary>
         /// Retargets entries in all three lists; how each entry is replaced is decided by
         /// QualifiedReferenceList.
         /// </summary>
         protected void SwapReferences(Entity existing, Entity newEntity)
         {
             m_qualifiedRelationsEmbedding.Replace(existing, newEntity);
             m_qualifiedRelationsHolding.Replace(existing, newEntity);
             m_qualifiedRelationsReferencing.Replace(existing, newEntity);
         }
 
         /// <summary>
         /// Copies the entities before clearing, because the clear empties the very list being
         /// read; the caller gets the former contents in order.
         /// </summary>
         protected IList<Entity> DropEmbedding()
         {
             List<Entity> relations = new List<Entity>();
             foreach (Entity e in m_qualifiedRelationsEmbeddingList)
             {
                 relations.Add(e);
             }
             m_qualifiedRelationsEmbedding.ClearImpl();
             return relations;
         }
 
         /// <summary>
         /// Finds the first relation to the entity with this link type. It removes that relation by
         /// index after the loop, so the list is not changed while GetMembers is enumerating it.
         /// </summary>
         private bool RemoveInList<T>(QualifiedReferenceAccessorForType<T> list, Entity entity, string linkType) where T : QualifiedRelation
         {
             T rel = null;
             foreach (T t in list.GetMembers())
             {
                 if (t.ReferencedEntity == entity && t.Type == linkType)
                 {
                     rel = t;
                     break;
                 }
             }
             if (rel != null)
             {
                 int index = list.GetIndexOf(rel);
                 list.RemoveAtImpl(index);
                 return true;
             }
             return false;
         }
 
         /// <summary>
         /// Short-circuits in the order embedding, referencing, holding, stopping at the first list
         /// that removed a match. At most one relation is removed per call.
         /// </summary>
         protected bool RemoveByLinkType(Entity entity, string linkType)
         {
             return RemoveInList(m_qualifiedRelationsEmbedding, entity, linkType)
                 || RemoveInList(m_qualifiedRelationsReferencing, entity, linkType)
                 || RemoveInList(m_qualifiedRelationsHolding, entity, linkType);
         }
 
         /// <summary>
         /// Removes every relation of this link type from one list by rebuilding it. Non-matching
         /// relations are kept in order, and the list is cleared and refilled only if something
         /// matched. Refilling goes through Add, so the embedding duplicate check applies again.
         /// </summary>
         private bool RemoveInList<T>(QualifiedReferenceAccessorForType<T> list, string linkType) where T : QualifiedRelation
         {
             List<T> remaining = new List<T>();
             bool removed = false;
             foreach (T t in list.GetMembers())
             {
                 if (t.Type != linkType)
                 {
                     remaining.Add(t);
                 }
                 else
                 {
                     removed = true;
                 }
 
             }
             if (removed)
             {
                 list.ClearImpl();
                 foreach (T t in remaining)
                 {
                     list.Add(t);
                 }
             }
             return removed;
         }
 
         /// <summary>
         /// Also short-circuits: once one list reports a removal, the lists after it are not
         /// visited in that call. Example: matches in both referencing and holding remove only the
         /// referencing ones.
         /// </summary>
         protected bool RemoveAll(string linkType)
         {
             return RemoveInList(m_qualifiedRelationsEmbedding, linkType)
                 || RemoveInList(m_qualifiedRelationsReferencing, linkType)
                 || RemoveInList(m_qualifiedRelationsHolding, linkType);
         }
 
         /// <summary>
         /// Skips relations whose referenced entity is null, so a dangling relation never appears
         /// here even though CheckIntegrity reports it.
         /// </summary>
         protected IEnumerable<QualifiedRelation> GetRelations(string linkType)
         {
             foreach (QualifiedRelation rel in GetRelations())
             {
                 if (rel.Type == linkType && rel.ReferencedEntity != null)
                 {
                     yield return rel;
                 }
             }
         }
 
         /// <summary>
         /// Gets the embedding relation to given entity.
         /// </summary>
         /// <param name="entity">The entity.</param>
         /// <returns>Returns the embedding relation to given entity or null, if entity doesn't point to this entity.</returns>
         public QualifiedRelationEmbedding GetEmbeddingRelationToEntity(Entity entity)
         {
             // Returns the first embedding relation whose entity is == to the argument, or null.
             foreach (QualifiedRelationEmbedding rel in m_qualifiedRelationsEmbedding.GetMembers())
             {
                 if (rel.ReferencedEntity == entity)
                 {
                     return rel;
                 }
             }
             return null;
         }
 
         /// <summary>
         /// Gets the referencing relations of this component.
         /// </summary>
         /// <param name="entity">The entity.</param>
         /// <returns>Returns all referencing relations of this component.</returns>
         public IEnumerable<QualifiedRelationReferencing> GetReferencingRelationToEntity(Entity entity)
         {
             // Yields every stored referencing relation with no filtering, each restored by
             // GetMembers.
             foreach (QualifiedRelationReferencing rel in m_qualifiedRelationsReferencing.GetMembers())
             {
                 yield return rel;
             }
         }
 
         public IEnumerable<QualifiedRelationHolding>  GetHoldingRelationToEntity(Entity entity)
         {
             // Yields every stored holding relation with no filtering.
             foreach (QualifiedRelationHolding rel in m_qualifiedRelationsHolding.GetMembers())
             {
                 yield return rel;
             }
         }
 
         protected QualifiedRelationEmbedding AddEmbedding(Entity entity, string linkType)
         {
             return AddEmbedding(null, entity, linkType);
         }
 
         protected QualifiedRelationEmbedding AddEmbedding(QualifiedRelationEmbedding qRelEmb, Entity entity, string linkType)
         {
             // An entry matching the entity is dropped from the inner list first, so re-embedding
             // replaces it rather than stacking a second entry.
             if (m_qualifiedRelationsEmbedding.InnerList.Contains(entity))
             {
                 m_qualifiedRelationsEmbedding.InnerList.Remove(entity);
             }
 
             QualifiedRelationEmbedding rel = null;
             if (qRelEmb == null)
             {
                 // The next index is one past the last ordered relation of this link type. For
                 // example, a last index of 4 gives 5, and no relations give 0. The cast assumes
                 // that last relation is an embedding and throws InvalidCastException otherwise.
                 List<QualifiedRelation> list = GetRelationsOrdered(linkType);
                 int index = 0;
                 if (list.Count > 0)
                 {
                     QualifiedRelationEmbedding e = (QualifiedRelationEmbedding)list[list.Count - 1];
                     index = e.Index + 1;
                 }
                 rel = new QualifiedRelationEmbedding(entity, linkType, index);
             }
             else
             {
                 // A supplied relation is added as is, keeping its own index and type.
                 rel = qRelEmb;
             }
             m_qualifiedRelationsEmbedding.Add(rel);
             return rel;
         }
 
         protected QualifiedRelationHolding AddHolding(Entity entity, string linkType)
         {
             // Same numbering as embedding; the cast succeeds only if the last relation of this
             // link type is a holding relation.
             List<QualifiedRelation> list = GetRelationsOrdered(linkType);
             int index = 0;
             if (list.Count > 0)
             {
                 QualifiedRelationHolding e = (QualifiedRelationHolding)list[list.Count - 1];
                 index = e.Index + 1;
             }
             QualifiedRelationHolding rel = new QualifiedRelationHolding(entity, linkType, index);
             // Holding and referencing lists have no duplicate check, so repeated calls add
             // separate entries.
             m_qualifiedRelationsHolding.Add(rel);
             return rel;
         }
 
         protected QualifiedRelationReferencing AddReferencing(Entity entity, string linkType)
         {
             // Same index rule; here the last relation of the link type must be a referencing
             // relation.
             List<QualifiedRelation> list = GetRelationsOrdered(linkType);
             int index = 0;
             if (list.Count > 0)
             {
                 QualifiedRelationReferencing e = (QualifiedRelationReferencing)list[list.Count - 1];
                 index = e.Index + 1;
             }
             QualifiedRelationReferencing rel = new QualifiedRelationReferencing(entity, linkType, index);
             m_qualifiedRelationsReferencing.Add(rel);
             return rel;
         }
 
         /// <summary>
         /// Removes the first referencing relation to the entity with that link type; whether one
         /// was found is discarded.
         /// </summary>
         protected void RemoveReferencing(Entity entity, string linkType)
         {
             RemoveInList(m_qualifiedRelationsReferencing, entity, linkType);
         }
 
         public override Type ApplicationFeatureDefinitionType
         {
             get
             {
                 // Components report no feature definition type unless a subclass overrides this.
                 return null;
             }
         }
 
         /// <summary>
         /// Runs the base checks first, then walks relations of every kind. A null target is logged
         /// for any kind. Only embedding relations are checked for the back-link, with different
         /// messages for an entity embedded elsewhere and one with no embedding component.
         /// </summary>
         protected override void CheckIntegrity(ModelIntegrityReport report)
         {
             base.CheckIntegrity(report);
             foreach (QualifiedRelation rel in GetRelations())
             {
                 if (rel.ReferencedEntity == null)
                 {
                     report.AddLog(true, this, "Encounter a QualifiedRelationEmbedding which points to null.");
                 }
                 else if (rel is QualifiedRelationEmbedding && rel.ReferencedEntity.EmbeddingComponent != this)
                 {
                     if (rel.ReferencedEntity.EmbeddingComponent != null)
                     {
                         report.AddLog(true, this, "Encounter a QualifiedRelationEmbedding which points to en Entity that is embedded into another QRE.");
                     }
                     else
                     {
                         report.AddLog(true, this, "Entity: " + rel.ReferencedEntity.DebugID + "Doesn't reference its embedding component");
                     }
                 }
             }
         }
 
         /// <summary>
         /// Explicit interface members forward to the protected virtuals, so subclass overrides
         /// also run when called through ICheckIntegrityReporter.
         /// </summary>
         void ICheckIntegrityReporter.CheckIntegrity(ModelIntegrityReport report)
         {
             CheckIntegrity(report);
         }
 
         protected override ReparationStatus Repair()
         {
             return base.Repair();
         }
 
         ReparationStatus ICheckIntegrityReporter.Repair()
         {
             return Repair();
         }
 
         /// <summary>
         /// This getter returns the field directly, while the holding and embedding getters go
         /// through the accessor's InnerList. Each setter replaces only the field, which the
         /// delegates built in the constructor then return.
         /// </summary>
         internal IListWithProperties QualifiedRelationListReferencing
         {
             get { return m_qualifiedRelationsReferencingList; }
             set { m_qualifiedRelationsReferencingList = value; }
         }
         internal IListWithProperties QualifiedRelationListHolding
         {
             get
             {
                 return m_qualifiedRelationsHolding.InnerList;
             }
             set
             {
                 m_qualifiedRelationsHoldingList = value;
             }
         }
 
         
         internal IListWithProperties QualifiedRelationListEmbedding
         {
             get
             {
                 return m_qualifiedRelationsEmbedding.InnerList;
             }
             set
             {
                 m_qualifiedRelationsEmbeddingList = value;
             }
         }
 
         /// <summary>
         /// Replacing this list changes what AddRule, RemoveRule, EmbedsRule and EmbeddedRules
         /// operate on.
         /// </summary>
         internal IList RulesList 
         {
             get
             {
                 return m_rules;
             }
             set
             {
                 m_rules = value;
             }
         }
 
         /// <summary>
         /// Read-only view over one relation, exposing its index, its type and its target as a
         /// component.
         /// </summary>
         public class ComponentReference
         {
             QualifiedRelation m_relation;
 
             internal ComponentReference(QualifiedRelation relation)
             {
                 m_relation = relation;
             }
 
             public int Index
             {
                 get
                 {
                     return m_relation.Index;
                 }
             }
 
             public string Type
             {
                 get
                 {
                     return m_relation.Type;
                 }
             }
 
             public Component ReferencedComponent
             {
                 get 
                 {
                     // Explicit cast: a target that is not a Component throws
                     // InvalidCastException, and a null target yields null.
                     return (Component)m_relation.ReferencedEntity;   
                 }
             }
         }
     }
 }
