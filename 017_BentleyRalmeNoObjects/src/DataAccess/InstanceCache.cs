/*
 * Caches the related instances found for each directed relationship of an instance, loading them
 * lazily from the connection's ObjectSpaceDataBroker and then patching them from change
 * notifications. ConnectionCache holds the InstanceCache objects in generations. Generation 0
 * holds caches still used by Instance clients. Released caches move to generation 1 and age toward
 * the last slot until they are dropped. Each InstanceCache keeps RelationshipCache objects in
 * three maps, and each RelationshipCache holds a dictionary keyed by related instance id plus, for
 * ordered relationships, a set sorted by order id. Loading needs at least one registered client,
 * because the broker is queried with the first client's HWInstance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.EC.Persistence;

namespace Bentley.RalmeNo.Objects.DataAccess
    {
    /// <summary>
    /// Contains cached relations for each instance in LW space
    /// </summary>
    internal class InstanceCache
        {
                
        /// <summary>
        /// Relation caches built with the no-read-only option off; change notifications, integrity
        /// checks and SetRelated act only on this map.
        /// </summary>
        private Dictionary<DirectedRelationship, RelationshipCache> m_relations = new Dictionary<DirectedRelationship,RelationshipCache>();
        /// <summary>
        /// Filled only through GetUnknownRelationshipsRelatedInstances and built with the same
        /// options as m_relations, but none of the refresh, reset or prune methods below touch it.
        /// </summary>
        private Dictionary<DirectedRelationship, RelationshipCache> m_unknownRelations = new Dictionary<DirectedRelationship, RelationshipCache>();
        /// <summary>
        /// Relation caches built with noReadOnlyRelated set, which reaches the broker as the first
        /// GetRelatedInstanceOptions argument.
        /// </summary>
        private Dictionary<DirectedRelationship,RelationshipCache> m_relationsNoReadOnly = new Dictionary<DirectedRelationship, RelationshipCache>();
        ConnectionCache m_cache;

        /// <summary>
        /// Instance objects sharing this cache. The first one's HWInstance is used for every broker
        /// query, so the list must not be empty when a relation is loaded or checked. Removing the
        /// last client hands this cache back to ConnectionCache.
        /// </summary>
        List<Instance> m_clients = new List<Instance>();

        string m_instanceId;

        ModelIntegrityReport m_report;

        /// <summary>
        /// Drops, from every loaded relation in m_relations and m_relationsNoReadOnly, the related
        /// entries whose id matches the prefix; ConnectionCache.RemoveReferenceTo calls it for the
        /// caches it keeps.
        /// </summary>
        internal void RemoveReferencesTo(string instanceIdPrefix)
            {
            foreach (RelationshipCache rel in m_relations.Values)                
                rel.RemoveReferencesTo(instanceIdPrefix);

            foreach (RelationshipCache rel in m_relationsNoReadOnly.Values)                
                rel.RemoveReferencesTo(instanceIdPrefix);
            }


        /// <summary>
        /// Discards the relation caches themselves rather than emptying them, so the next query
        /// creates a new RelationshipCache and reloads from the broker.
        /// </summary>
        public void RefreshRelations()
            {
            m_relations.Clear();
            m_relationsNoReadOnly.Clear();
            }

        /// <summary>
        /// Invalidates relations whose target constraint depends on reference attachment. Parent is
        /// always this object, so Parent.ResetCache also notifies the clients. For an m_relations
        /// entry it finds the same cache in the map being enumerated, which adds no key and keeps
        /// the enumeration valid.
        /// </summary>
        internal void OnAttachReference()
            {
            foreach (RelationshipCache rel in m_relations.Values)
                if(ECHelpers.IsDependentOnReferenceAttachment(rel.Relation.RelationshipClass.Target))
                    rel.Parent.ResetCache(rel.Relation);

            foreach (RelationshipCache rel in m_relationsNoReadOnly.Values)
                if (ECHelpers.IsDependentOnReferenceAttachment(rel.Relation.RelationshipClass.Target))
                    {
                    // Parent.ResetCache resets the matching m_relations entry (creating it if
                    // absent), not this one, so the no-read-only cache needs its own ResetCache
                    // call below.
                    rel.Parent.ResetCache(rel.Relation);
                    rel.ResetCache();
                    }
            }


        /// <summary>
        /// Related instances for one directed relationship of the parent instance. While m_rel is
        /// null nothing is loaded: Add, Update and Delete do nothing, and the next
        /// GetRelatedInstances loads from the broker.
        /// </summary>
        internal class RelationshipCache
            {
            InstanceCache m_parent;
            DirectedRelationship m_relation;
            Dictionary<string, ObjectBucketInternal> m_rel;
            /// <summary>
            /// The same buckets ordered by OrderId; created only for ordered relationships, so null
            /// means unordered.
            /// </summary>
            OrderedObjectBucketSet m_sortedSet;
            bool m_isCardOne;

            /// <summary>
            /// Keys are collected first because deleting inside the foreach over m_rel would
            /// invalidate the enumerator.
            /// </summary>
            internal void RemoveReferencesTo(string instanceIdPrefix)
                {
                List<string> toRemove = new List<string>();
                if (m_rel == null)
                    return;
                foreach (KeyValuePair<string, ObjectBucketInternal> kvp in m_rel)
                    if (ObjectSpace.InstanceIdMatchesPrefix(kvp.Key, instanceIdPrefix))
                        toRemove.Add(kvp.Key);
                foreach (string key in toRemove)
                    Delete(key);
                }

            /// <summary>
            /// Equal when both hold the same keys and each bucket compares Equal; assumes m_rel is
            /// loaded, which CheckIntegrity ensures.
            /// </summary>
            private bool IsSame(Dictionary<string, ObjectBucketInternal> rel)
                {
                if(rel.Count != m_rel.Count)
                    return false;

                foreach (KeyValuePair<string, ObjectBucketInternal> kvp in rel)
                    {
                    ObjectBucketInternal bucket = null;
                    if (! m_rel.TryGetValue(kvp.Key, out bucket))
                        return false;
                    if (! bucket.Equals(kvp.Value))
                        return false;
                    }
                return true;
                }

            /// <summary>
            /// Re-queries the broker with the same options used for loading, into a throwaway
            /// dictionary with no sorted set, and compares the result with the cached one. An
            /// unloaded cache counts as consistent. The unresolved counter restarts at 0, so
            /// generated ids match the loaded ones when the broker returns unresolved entries in
            /// the same order.
            /// </summary>
            public bool CheckIntegrity()
                {
                if (m_rel == null)
                    return true;

                Dictionary<string, ObjectBucketInternal> rel = new Dictionary<string, ObjectBucketInternal>();
                int i = 0;
                foreach (RelationDescriptor descriptor in m_parent.m_cache.Broker.GetRelatedInstances(m_parent.m_clients[0].HWInstance,
                                                        m_relation, new ObjectSpaceDataBroker.GetRelatedInstanceOptions(m_noReadOnlyRelated, m_isNamed || m_hasProperties, m_canBeUnresolved, false)))                    
                    AddRelationshipInstance(rel, null, descriptor, ref i);
                    
                return IsSame(rel);
                }
                

            internal InstanceCache Parent
                {
                get
                    {
                    return m_parent;
                    }
                }

            /// <summary>
            /// A descriptor with no InstanceId gets a generated one, written back into the
            /// descriptor: the first two unresolved entries become ":Unresolved::1" and
            /// ":Unresolved::2". A repeated id is skipped, so the first descriptor for it wins. The
            /// bucket joins the sorted set only when one is passed.
            /// </summary>
            private void AddRelationshipInstance(Dictionary<string, ObjectBucketInternal> rel, SortedSet<ObjectBucketInternal> set, RelationDescriptor relationDescriptor, 
                    ref int unresolvedCount)
                {
                bool unresolved = false;

                if (relationDescriptor.InstanceId == null)
                    {
                    unresolved = true;
                    unresolvedCount += 1;
                    relationDescriptor.InstanceId = ":Unresolved::" + unresolvedCount.ToString();
                    }

                    if (!rel.ContainsKey(relationDescriptor.InstanceId))
                        {
                        ObjectBucketInternal bucket = ObjectBucketInternal.Create(this, relationDescriptor, unresolved);
                        rel.Add(relationDescriptor.InstanceId, bucket);
                        if(set != null)
                            set.Add(bucket);
                        }
                }

                /// <summary>
                /// Fixed in the constructor; the three broker options come from
                /// m_noReadOnlyRelated, m_isNamed || m_hasProperties, and m_canBeUnresolved.
                /// </summary>
                bool m_isNamed;
                bool m_hasProperties;
                bool m_isOrdered;
                bool m_noReadOnlyRelated;
                bool m_canBeUnresolved;

                public bool IsNamed
                {
                    get { return m_isNamed; }
                }

                public bool HasProperties
                {
                    get { return m_hasProperties; }
                }


                public bool IsOrdered
                {
                    get { return m_isOrdered; }
                }

                public DirectedRelationship Relation
                {
                    get { return m_relation; }
                }

                /// <summary>
                /// Reads the Source constraint for Backward and the Target constraint otherwise.
                /// Any bounded upper limit yields true, not only a limit of one, and Add then keeps
                /// a single entry.
                /// </summary>
                private static bool IsCardinalityOne(DirectedRelationship rel)
                    {
                    IECRelationshipConstraint@const = null;
                    if (rel.RelatedDirection == RelatedInstanceDirection.Backward)
                        @const = rel.RelationshipClass.Source;
                    else
                        @const = rel.RelationshipClass.Target;

                    return (! @const.Cardinality.IsUpperLimitUnbounded());

                    }

                /// <summary>
                /// Only captures the flags derived from the relationship; nothing is loaded until
                /// GetRelatedInstances or SetRelated.
                /// </summary>
                public RelationshipCache(InstanceCache parent, DirectedRelationship rel, bool noReadOnlyRelated)
                    {
                    m_parent = parent;
                    m_relation = rel;
                    m_isNamed = ECHelpers.IsTargetNamed(m_relation);
                    m_hasProperties = ECHelpers.HasTargetProperties(m_relation);
                    m_isOrdered = ECHelpers.IsOrdered(m_relation);
                    m_isCardOne = IsCardinalityOne(rel);
                    m_canBeUnresolved = ECHelpers.CanReferenceAnotherModel(m_relation);
                                        
                    m_noReadOnlyRelated = noReadOnlyRelated;
                    }

                /// <summary>
                /// Replaces the collections, so a reload never keeps buckets from the previous
                /// load.
                /// </summary>
                private void CreateNewLists()
                    {
                    m_rel = new Dictionary<string, ObjectBucketInternal>();
                    if (m_isOrdered)
                        m_sortedSet = new OrderedObjectBucketSet();
                    }

                /// <summary>
                /// Only m_rel is cleared; m_sortedSet stays until CreateNewLists replaces it when
                /// GetRelatedInstances reloads.
                /// </summary>
                internal void ResetCache()
                    {                    
                        m_rel = null;
                    }

                /// <summary>
                /// Loads on the first call after construction or reset. Returns the live sorted set
                /// for ordered relationships, otherwise the dictionary's value view, which has no
                /// defined order. Both reflect later Add, Update and Delete calls, so the cache
                /// must not change while a caller enumerates.
                /// </summary>
                public IEnumerable<ObjectBucketInternal> GetRelatedInstances()
                    {                    
                    if (m_rel == null)
                        {                        
                            CreateNewLists();
                            int unresolvedCount = 0;
                            foreach (RelationDescriptor descriptor in m_parent.m_cache.Broker.GetRelatedInstances(m_parent.m_clients[0].HWInstance,
                                        m_relation, new ObjectSpaceDataBroker.GetRelatedInstanceOptions(m_noReadOnlyRelated, m_isNamed || m_hasProperties, m_canBeUnresolved, false)))                                                                
                                AddRelationshipInstance(m_rel, m_sortedSet, descriptor, ref unresolvedCount);
                                                       
                        }
                    if (m_sortedSet != null)
                        return m_sortedSet;
                        
                    return m_rel.Values;
                    }


                /// <summary>
                /// Null or empty ids and unloaded caches are ignored. The bucket is fetched before
                /// removal because the sorted set finds it by its OrderId.
                /// </summary>
                public void Delete(string instanceId)
                    {
                    if (m_rel != null && !string.IsNullOrEmpty(instanceId) && m_rel.ContainsKey(instanceId))
                        {
                        ObjectBucketInternal bucket = m_rel[instanceId];
                        m_rel.Remove(instanceId);
                        if(m_sortedSet != null)
                            m_sortedSet.Remove(bucket);                                
                        }
                    }

                /// <summary>
                /// Ignored while unloaded, since the next load reads the broker anyway, and ignored
                /// for ids already present.
                /// </summary>
                public void Add(RelationDescriptor descr)
                    {
                    if (m_rel != null && !m_rel.ContainsKey(descr.InstanceId))                                           
                        {
                        ObjectBucketInternal bucket = ObjectBucketInternal.Create(this, descr, false);;
                        // For a bounded related end the dictionary is emptied first, so the new
                        // descriptor replaces the current entry: a second target for a 0..1 end
                        // leaves only the new one.
                        if (m_isCardOne && m_rel.Count > 0)
                            m_rel.Clear();
                        m_rel.Add(descr.InstanceId, bucket);
                        if (m_sortedSet != null)
                            m_sortedSet.Add(bucket);                        
                        }
                    }

                public void Update(RelationDescriptor descr)
                    {
                    if (m_rel != null && m_rel.ContainsKey(descr.InstanceId))
                        {
                        ObjectBucketInternal bucket = m_rel[descr.InstanceId];
                        // SortedSet places and finds items through the OrderId comparer. A bucket
                        // whose order id changes must therefore leave the set before the change
                        // and rejoin after it; changed in place, it would sit out of order and a
                        // later Remove could miss it.
                        bool drivesOrderId = bucket.IsOrderIdDifferentFromDescriptor(descr);
                        if(drivesOrderId && m_sortedSet != null)
                            m_sortedSet.Remove(bucket);                                                
                        bucket.SetAssociatedStringAndOrderIdFromDescriptor(descr);
                        if (drivesOrderId && m_sortedSet != null)
                            m_sortedSet.Add(bucket);                        
                        }
                    }

                /// <summary>
                /// Records the owner of the bucket as related. An unloaded cache first gets empty
                /// lists, so afterwards it holds only what is set this way and does not query the
                /// broker until a reset.
                /// </summary>
                internal void SetRelated(ObjectBucket bucket)
                    {
                    if (m_rel == null)
                        CreateNewLists();

                    // The descriptor carries an empty associated string and order id 0, so Update
                    // on an existing entry moves an ordered bucket to order id 0 when its order id
                    // differed.
                    RelationDescriptor descr = new RelationDescriptor(bucket.Owner.Instance.ObjectKey.InstanceId, 
                                                bucket.Owner.Instance.HWClass, string.Empty, 0, false);
                    if (!m_rel.ContainsKey(bucket.Owner.Instance.ObjectKey.InstanceId))
                        {
                        Add(descr);
                        }
                    else
                        {
                        Update(descr);
                        }                        
                    }

                }

        /// <summary>
        /// Sorts buckets by OrderId.OrderId only. SortedSet treats a comparer result of 0 as the
        /// same element, so a second bucket with an equal order id is not added.
        /// </summary>
        internal class OrderedObjectBucketSet : SortedSet<ObjectBucketInternal>
            {
            public OrderedObjectBucketSet()
                : base(ObjectBucketInternalCompare.Instance)
                {
                }

            class ObjectBucketInternalCompare : IComparer<ObjectBucketInternal>
                {
                private ObjectBucketInternalCompare()
                    {}

                int IComparer<ObjectBucketInternal>.Compare(ObjectBucketInternal x, ObjectBucketInternal y)
                    {
                    if (x.OrderId.OrderId < y.OrderId.OrderId)
                        return -1;
                    if (x.OrderId.OrderId > y.OrderId.OrderId)
                        return 1;
                    return 0;
                    }

                static ObjectBucketInternalCompare s_inst;
                /// <summary>
                /// Lazily creates one shared comparer; the private constructor makes this property
                /// the only way to get one.
                /// </summary>
                public static ObjectBucketInternalCompare Instance
                    {
                    get
                        {
                        if(s_inst == null)
                            s_inst = new ObjectBucketInternalCompare();
                        return s_inst;
                        }
                    }
                }

            }

        public InstanceCache(ConnectionCache conCache, string instanceId)            {               
            m_cache = conCache;                       
            m_instanceId = instanceId;
            }

        public ModelIntegrityReport Report
            {
            get
                {
                return m_report;
                }
            set
                {
                m_report = value; 
                }
            }

        /// <summary>
        /// Applies one relationship change to this end's cached list. On undo or redo the whole
        /// m_relations entry is dropped instead, so the next query reloads it from the broker.
        /// </summary>
        public void RefreshRelation(DirectedRelationship relation, RelationshipChange info, bool onUndoredo)
            {
            if (onUndoredo)
                {
                m_relations.Remove(relation);
                return;
                }
            
            // Picks the id of the other end: a Forward relation caches targets, so the target id
            // before the change is used; a Backward relation uses the source id.
            string instanceId = relation.RelatedDirection == RelatedInstanceDirection.Forward ? info.TargetInstanceIdBeforeChange : info.SourceInstanceIdBeforeChange;
            if (info.InstanceChangeType == ChangeSetElementState.Deleted)
                {
                DeleteRelation(relation, instanceId);
                return;
                }

            // A missing order id becomes 0, and the ordered flag comes from the constraint on the
            // same end as the id.
            RelationDescriptor relationDescriptor = null;
            if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                relationDescriptor = new RelationDescriptor(instanceId, info.TargetClassBeforeChange,
                                        info.TargetAssociatedString, info.TargetOrderId == null ? 0 : info.TargetOrderId.OrderId, ECHelpers.IsOrdered(relation.RelationshipClass.Target));
            else
                relationDescriptor = new RelationDescriptor(instanceId, info.SourceClassBeforeChange,
                                        info.SourceAssociatedString, info.SourceOrderId == null ? 0 : info.SourceOrderId.OrderId, ECHelpers.IsOrdered(relation.RelationshipClass.Source));

            // Any other change state leaves the cache as it is.
            if (info.InstanceChangeType == ChangeSetElementState.New)
                AddRelation(relation, relationDescriptor);
            else if (info.InstanceChangeType == ChangeSetElementState.Modified)
                UpdateRelation(relation, relationDescriptor);

            }

        /// <summary>
        /// Delete, Add and Update here patch only a cache already present in m_relations. When none
        /// is present there is nothing to patch, because the first query will load from the broker.
        /// </summary>
        private void DeleteRelation(DirectedRelationship relation, string instanceId)
            {
            RelationshipCache cache = null;
            if(m_relations.TryGetValue(relation, out cache))
                cache.Delete(instanceId);
            }

        void NotifyClientsForRelationshipUpdate(DirectedRelationship relation)
        {
            foreach (Instance cl in m_clients)
                cl.NotifyForRelationshipUpdate(relation);
        }

        private void AddRelation(DirectedRelationship relation, RelationDescriptor descr )
            {            
            RelationshipCache cache = null;
            if (m_relations.TryGetValue(relation, out cache))                
                cache.Add(descr);                
            }


        private void UpdateRelation(DirectedRelationship relation, RelationDescriptor descr)
            {
            RelationshipCache cache = null;
            if (m_relations.TryGetValue(relation, out cache))
                cache.Update(descr);                
            }

        /// <summary>
        /// Stops at the first relation whose cached list differs from the broker;
        /// m_unknownRelations and m_relationsNoReadOnly are not checked.
        /// </summary>
        public bool CheckIntegrity()
            {
            foreach (RelationshipCache rel in m_relations.Values)
                if (!rel.CheckIntegrity())
                    return false;
            return true;
            }

        /// <summary>
        /// The three GetOrCreate methods share one pattern; only the no-read-only variant passes
        /// true for noReadOnlyRelated.
        /// </summary>
        private RelationshipCache GetOrCreateRelationCache(DirectedRelationship relation)
            {
            RelationshipCache cache = null;
            if (m_relations.TryGetValue(relation, out cache))
                return cache;

                cache = new RelationshipCache(this, relation, false);
                m_relations.Add(relation, cache);            

            return cache;
            }

        private RelationshipCache GetOrCreateUnknownRelationsCache(DirectedRelationship relation)
            {
            RelationshipCache cache = null;
            if (m_unknownRelations.TryGetValue(relation, out cache))
                return cache;

            cache = new RelationshipCache(this, relation, false);
            m_unknownRelations.Add(relation, cache);

            return cache;
            }

        private RelationshipCache GetOrCreateRelationCacheNoReadOnly(DirectedRelationship relation)
            {
            RelationshipCache cache = null;
            if (m_relationsNoReadOnly.TryGetValue(relation, out cache))
                return cache;

            cache = new RelationshipCache(this, relation, true);
            m_relationsNoReadOnly.Add(relation, cache);

            return cache;
            }

        public IEnumerable<ObjectBucketInternal> GetRelatedInstances(DirectedRelationship relation)
            {
            RelationshipCache cache = GetOrCreateRelationCache(relation);            
            return cache.GetRelatedInstances();
            }

        public IEnumerable<ObjectBucketInternal> GetUnknownRelationshipsRelatedInstances(DirectedRelationship relation)
            {
            RelationshipCache cache = GetOrCreateUnknownRelationsCache(relation);
            return cache.GetRelatedInstances();
            }

        /// <summary>
        /// Clients are told first, then the relation cache is reset. When the cache is absent it is
        /// created unloaded, which has the same effect.
        /// </summary>
        public void ResetCache(DirectedRelationship relation)
            {
            foreach (Instance cl in m_clients)
                cl.ResetCache(relation);

            RelationshipCache cache = GetOrCreateRelationCache(relation);
            cache.ResetCache();
            }

        public IEnumerable<ObjectBucketInternal> GetRelatedInstancesNoReadOnly(DirectedRelationship relation)
            {
            RelationshipCache cache = GetOrCreateRelationCacheNoReadOnly(relation);
            return cache.GetRelatedInstances();
            }

        /// <summary>
        /// A repeat registration is ignored, so one RemoveClient call removes an instance.
        /// </summary>
        public void AddClient(Instance instance)
            {
            if (!m_clients.Contains(instance))
                m_clients.Add(instance);
            }

        /// <summary>
        /// When no clients remain, ConnectionCache.Remove is called with the leaving instance's
        /// ObjectKey.InstanceId. A permanent removal drops the cache; otherwise it is kept in
        /// generation 1 for reuse.
        /// </summary>
        public void RemoveClient(Instance instance, bool permanent )
            {
            if (m_clients.Contains(instance))
                m_clients.Remove(instance);

            if (m_clients.Count == 0)            
                m_cache.Remove(instance.ObjectKey.InstanceId, permanent);
            }

        /// <summary>
        /// Goes through m_relations, so the no-read-only and unknown maps are not updated.
        /// </summary>
        internal void SetRelated(DirectedRelationship dir, ObjectBucket bucket)
            {            
            RelationshipCache cache = GetOrCreateRelationCache(dir);
            cache.SetRelated(bucket);
            }

        }

    /// <summary>
    /// Holds InstanceCache objects by instance id in GenCount + 1 slots: slot 0 for caches in use,
    /// slots 1 to GenCount for released ones from newest to oldest, each null until needed. An id
    /// sits in at most one slot, because lookups move a found cache into slot 0.
    /// </summary>
    internal class ConnectionCache
        {
        /// <summary>
        /// A non-permanent removal copies the cache into generation 1 before it leaves generation
        /// 0. The id must then be in generation 0, or the indexer throws KeyNotFoundException. A
        /// permanent removal just drops it.
        /// </summary>
        public void Remove(string instanceId, bool permanent)
            {
            if(!permanent && m_caches.Count > 1)
                {
                if(m_caches[1] == null)
                    m_caches[1] = new Dictionary<string,InstanceCache>();

                m_caches[1].Add(instanceId, m_caches[0][instanceId]);
                }


            m_caches[0].Remove(instanceId);
            HandleGenerations();
            }

        List<Dictionary<string, InstanceCache>> m_caches;
        ObjectSpaceDataBroker m_broker;

        /// <summary>
        /// With GenCount 6 there are seven slots. Generation 1 ages once it holds more than
        /// MaxCount caches, that is at 10001.
        /// </summary>
        const int GenCount = 6;
        const int MaxCount = 10000;

        public ObjectSpaceDataBroker Broker
            {
            get
                {
                return m_broker;
                }
            }
        
        public ConnectionCache(ObjectSpaceDataBroker broker)
            {
            m_caches = new List<Dictionary<string,InstanceCache>>();
            m_caches.Add(new Dictionary<string,InstanceCache>());
            for(int i = 1; i <= GenCount; i++)
                m_caches.Add(null);
            m_broker = broker;
            }

        /// <summary>
        /// Searches from slot 0 upward. A hit in an older generation is moved into slot 0, so even
        /// a plain lookup revives a released cache.
        /// </summary>
        private bool TryGetExistingCache(string instanceId, out InstanceCache cache)
            {
            cache = null;            

            for(int i = 0; i < m_caches.Count; i++)
                {
                if (m_caches[i] == null)
                    continue;
                if (m_caches[i].TryGetValue(instanceId, out cache))
                    {
                    //promote
                    if (i != 0)
                        {
                        m_caches[i].Remove(instanceId);
                        m_caches[0].Add(instanceId, cache);                        
                        }
                    return true;
                    }
                }
            return false;
            }

        /// <summary>
        /// Only the size of generation 1 triggers aging. When it exceeds MaxCount, each generation
        /// shifts one slot older and the last slot's content is discarded. With seven slots, old
        /// slot 6 is lost, 5 moves to 6, and 1 moves to 2. Slot 1 stays null until the next release
        /// recreates it.
        /// </summary>
        private void HandleGenerations()
            {
            if (m_caches.Count == 1)
                return;
            if (m_caches[1] != null && m_caches[1].Count > MaxCount)
                {
                //remove the last
                for(int i = m_caches.Count - 1; i > 1; i--)
                    m_caches[i] = m_caches[i-1];
                                
                m_caches[1] = null;
                }
                
            }

        /// <summary>
        /// Drops every released cache; the caches in slot 0 stay.
        /// </summary>
        internal void ClearGenerations()
            {
            for(int i = 1; i < m_caches.Count; i++)
                m_caches[i] = null;
            }

        /// <summary>
        /// Reuses a cache from any generation or creates one in slot 0, then registers the instance
        /// as a client in either case.
        /// </summary>
        public InstanceCache GetOrCreateInstanceCache(Instance inst, string instanceId)
            {
            InstanceCache cache = null;
            if(! TryGetExistingCache(instanceId, out cache))
                { 
                cache = new InstanceCache(this, instanceId);
                m_caches[0].Add(instanceId, cache);
                HandleGenerations();
                }
            cache.AddClient(inst);
            return cache;
            }

        /// <summary>
        /// Returns null when no generation holds the id; a hit is promoted to slot 0 without
        /// gaining a client.
        /// </summary>
        public InstanceCache GetInstanceCache(string instanceId)
            {
            InstanceCache cache = null;
            TryGetExistingCache(instanceId, out cache);
            return cache;
            }


        /// <summary>
        /// A changed instance loses its m_relations and m_relationsNoReadOnly caches, which reload
        /// on the next query.
        /// </summary>
        internal void RefreshInstance(InstanceChange info)
            {
            string instanceId = info.InstanceIdBeforeChange;
            InstanceCache cache = GetInstanceCache(instanceId);
            if (cache != null)
                {                
                cache.RefreshRelations();
                }
            }

        /// <summary>
        /// A relationship change touches both ends: the source instance's cache sees it as Forward
        /// and the target's as Backward. Each end is refreshed only if its cache exists in some
        /// generation.
        /// </summary>
        internal void RefreshRelation(RelationshipChange info, bool onUndoRedo)
            {
            string sourceId = info.GetInstanceId(true);
            string targetId = info.GetInstanceId(false);            

            InstanceCache cache = GetInstanceCache(sourceId);
            if (cache != null)
                {
                DirectedRelationship rel = new DirectedRelationship(info.ClassOfInstance, RelatedInstanceDirection.Forward);
                cache.RefreshRelation(rel, info, onUndoRedo);                                
                }


            cache = GetInstanceCache(targetId);
            if (cache != null)
                {
                DirectedRelationship rel = new DirectedRelationship(info.ClassOfInstance, RelatedInstanceDirection.Backward);
                cache.RefreshRelation(rel, info, onUndoRedo);                
                }               
            }

        /// <summary>
        /// In every generation, caches whose own id matches the prefix are dropped whole, and the
        /// rest only prune matching related entries. Ids are collected first so the dictionary is
        /// not changed while it is enumerated.
        /// </summary>
        internal void RemoveReferenceTo(string prefix)
            {
            foreach (var dict in m_caches)
                {
                if (dict == null) 
                    continue;

                List<string> list = new List<string>();

                foreach(var kvp in dict)
                    {
                    if (ObjectSpace.InstanceIdMatchesPrefix(kvp.Key, prefix))
                        list.Add(kvp.Key);
                    else
                        kvp.Value.RemoveReferencesTo(prefix);
                    }
                foreach (string id in list)
                    dict.Remove(id);
                }
            }

        /// <summary>
        /// Passes the attach event to every cache in every generation, released ones included.
        /// </summary>
        internal void OnAttachReference()
        {
            foreach (var dict in m_caches)
            {
                if (dict == null)
                    continue;                

                foreach (var kvp in dict)
                {
                    kvp.Value.OnAttachReference();
                }                
            }
        }
    }

    }
