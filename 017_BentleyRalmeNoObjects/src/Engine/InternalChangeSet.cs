/*
 * Tracks pending changes to EC instances and relationship instances: each element pairs an
 * instance with a ChangeSetElementState and a need-to-be-extended flag, and is keyed by instance
 * id or by relationship class plus end ids. Elements are kept in insertion order by ElementSet,
 * which pairs a dictionary with a lazily compacted key list. Callers add elements and change their
 * states, merge another change set in under fixed state-combination rules, take a heavyweight
 * snapshot and later restore extended data from it, and apply created or deleted instances of a
 * class to an object set. Every Add, Remove, SetState, MarkExtended and Merge clears the memo
 * GetOnSet uses to skip classes with nothing to apply, so that memo only holds while the set is
 * unchanged.
 */
namespace Bentley.RalmeNo.Objects.Engine
{
    #region using directives
    
    using System;
    using System.Linq;

    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    
    using Bentley.EC.Persistence;
    using Bentley.EC.Persistence.CustomAttributes;

    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.RalmeNo.Objects.Data;
 
    using Bentley.ECObjects.Lightweight;
    using Bentley.ECObjects.MixedMode.Lightweight;
  
    using Bentley.Exceptions;
    #endregion

    /// <summary>
    /// Internal ChangeSet interface
    /// </summary>
    internal class InternalChangeSet : IReadChangeSet, IEnumerable<IECInstance>, IEnumerable
    {
        #region Private fields
        /// <summary>
        /// Built with ResetDelegate as its callback, so every insertion or removal through it also
        /// clears m_onSetVisited.
        /// </summary>
        private ElementSet m_elements;
        /// <summary>
        /// Used only by GetOnSet to resolve each matching instance to its object-space entry and
        /// CLR object.
        /// </summary>
        private ObjectSpace m_objectSpace;

        /// <summary>
        /// Names, in the form "Schema::Class", of classes for which GetOnSet found nothing to add
        /// or remove while the set held more than 10,000 elements; any change to the set empties
        /// it.
        /// </summary>
        private HashSet<string> m_onSetVisited = new HashSet<string>();
        #endregion

        #region Private constants
        private const string KEY_ALREADY_IN_CHANGESET                      = "the key is already in changeset";
        private const string KEY_NOT_IN_CHANGESET                          = "the key is not in changeset";
        #endregion

        #region Construction
        public InternalChangeSet(ObjectSpace objectSpace)
        {
            m_elements      = new ElementSet(ResetDelegate);
            m_objectSpace   = objectSpace;
        }

        /// <summary>
        /// Builds the same identity string that ElementKey computes: the InstanceId for plain
        /// instances, or "Schema.Class::SourceId::TargetId" for relationships, e.g. schema S, class
        /// R, ends 1 and 2 give "S.R::1::2".
        /// </summary>
        private static string GetKey(IECInstance instance)
        {
            IECRelationshipInstance relInstance = instance as IECRelationshipInstance;

            if (relInstance == null)
                return instance.InstanceId;

            return relInstance.ClassDefinition.Schema.Name + "." + relInstance.ClassDefinition.Name + "::" + 
                   relInstance.Source.InstanceId + "::" +
                   relInstance.Target.InstanceId;
        }

        #region Set visitation
        /// <summary>
        /// Returns true only so that it fits the Func&lt;Boolean&gt; callback that ElementSet
        /// takes; the result is never inspected here.
        /// </summary>
        private bool ResetDelegate()
        {
            m_onSetVisited.Clear();
            return true;
        }
        #endregion

        #endregion

        #region IReadChangeSet implementation
        public bool IsEmpty => m_elements.Count == 0;

        /// <summary>
        /// Return number of element in the change set.
        /// </summary>
        public Int32 Count => m_elements.Count;

        /// <summary>
        /// Matches by identity key, not by reference, so a different object with the same
        /// InstanceId, or a relationship with the same class and end ids, counts as already
        /// present.
        /// </summary>
        public bool InChangeSet(IECInstance instance)
        {
            return m_elements.ContainsKey(new ElementKey(instance));
        }

        /// <summary>
        /// New elements start as UnInitialized with the extended flag false; a duplicate key throws
        /// the exception returned by ThrowingPolicy.Apply before anything is stored.
        /// </summary>
        public void Add(IECInstance instance)
        {
            var key = new ElementKey(instance);

            if (m_elements.ContainsKey(key))
                throw ThrowingPolicy.Apply(new Exception(KEY_ALREADY_IN_CHANGESET));

            ChangeSetElement element = new ChangeSetElement();
            element.m_instance = instance;
            element.m_state = ChangeSetElementState.UnInitialized;

            m_elements.Add(key, element);
        }
        
        /// <summary>
        /// Unlike SetState, adding with state Create here leaves m_needToBeExtended false.
        /// </summary>
        public void Add(IECInstance instance, ChangeSetElementState state)
        {
            var key = new ElementKey(instance);

            if (m_elements.ContainsKey(key))
                throw ThrowingPolicy.Apply(new Exception(KEY_ALREADY_IN_CHANGESET));

            ChangeSetElement element = new ChangeSetElement();
            element.m_instance = instance;
            element.m_state = state;

            m_elements.Add(key, element);
        }

        public void MarkNew(IECInstance instance)
        {
            SetState(instance, ChangeSetElementState.Create);
        }

        /// <summary>
        /// Clears the flag that SetState(Create) raises; a missing key throws instead of being
        /// added.
        /// </summary>
        public void MarkExtended(IECInstance instance)
        {
            ElementKey key = new ElementKey(instance);
            if (m_elements.TryGetValue(key, out ChangeSetElement element))
            {
                element.m_needToBeExtended = false;
                ResetDelegate();
            }
            else
                throw ThrowingPolicy.Apply(new Exception(KEY_NOT_IN_CHANGESET));
        }

        public void MarkDeleted(IECInstance instance)
        {
            SetState(instance, ChangeSetElementState.Delete);
        }

        // Remove dependent relationship instance
        public void Remove(IECInstance instance)
        {
            // No presence check is made here, unlike SetState and GetState.
            var key = new ElementKey(instance);
            m_elements.Remove(key);
        }

        public void MarkModified(IECInstance instance)
        {
            SetState(instance, ChangeSetElementState.Modify);
        }

        /// <summary>
        /// The memo is cleared before the state changes. Only Create raises m_needToBeExtended;
        /// moving to any other state leaves the flag as it was.
        /// </summary>
        public void SetState(IECInstance instance, ChangeSetElementState state)
        {
            ElementKey key = new ElementKey(instance);
            if (m_elements.TryGetValue(key, out ChangeSetElement element))
            {
                ResetDelegate();
                element.m_state = state;
                if (state == ChangeSetElementState.Create)
                    element.m_needToBeExtended = true;
            }
            else
                throw ThrowingPolicy.Apply(new Exception(KEY_NOT_IN_CHANGESET));
        }

        public ChangeSetElementState GetState(IECInstance instance)
        {
            ElementKey key = new ElementKey(instance);

            if (m_elements.TryGetValue(key, out ChangeSetElement element))
                return element.m_state;
            else
                throw ThrowingPolicy.Apply(new Exception(KEY_NOT_IN_CHANGESET));
        }

        /// <summary>
        /// Unlike the other state queries, a missing key yields false rather than throwing.
        /// </summary>
        private bool IsMarkedForDeletion(IECInstance instance)
        {
            ElementKey key = new ElementKey(instance);

            return (m_elements.TryGetValue(key, out ChangeSetElement element) && (element.m_state == ChangeSetElementState.Delete));
        }

        public bool IsMarkedNeedToBeExtended(IECInstance instance)
        {
            ElementKey key = new ElementKey(instance);

            if (m_elements.TryGetValue(key, out ChangeSetElement element))
                return element.m_needToBeExtended;
            else
                throw ThrowingPolicy.Apply(new Exception(KEY_NOT_IN_CHANGESET));
        }

        public bool IsMarkedNew(IECInstance instance)
        {
            ElementKey key = new ElementKey(instance);

            if (m_elements.TryGetValue(key, out ChangeSetElement element))
                return element.m_state == ChangeSetElementState.Create;
            else
                throw ThrowingPolicy.Apply(new Exception(KEY_NOT_IN_CHANGESET));
        }

        /// <summary>
        /// Folds every element of otherChangeSet into this one. Because this is an iterator block,
        /// nothing happens until the returned sequence is enumerated, and the whole merge completes
        /// only when it is enumerated to the end. The sequence yields the plain instances that were
        /// Create here and Delete in the other set, which cancel out and leave both sets' view.
        /// </summary>
        public IEnumerable<IECInstance> Merge(InternalChangeSet otherChangeSet)
        {
            foreach (KeyValuePair<ElementKey, ChangeSetElement> entry in otherChangeSet.m_elements)
            {
                var bIns = true;

                var element = entry.Value;
                var otherElementKey = entry.Key;
                var useOther = false;
                ChangeSetElementState newState = element.m_state;
                IECInstance elementInstance = element.m_instance;

                // A matching key is removed first and possibly re-added below. Because OrderedKeys
                // cancels a pending removal on re-add, the key keeps its original position in this
                // set's order.
                if (m_elements.TryGetValue(otherElementKey, out ChangeSetElement thisElement)) // we need this because we don't know if we need to delete this instance from thisChangeSet
                {
                    ResetDelegate();
                    ChangeSetElementState prevState = thisElement.m_state;
                    // The extended flag always comes from the other set's element, whichever
                    // element object ends up stored.
                    thisElement.m_needToBeExtended = element.m_needToBeExtended;
                    m_elements.Remove(otherElementKey);

                    switch (prevState)
                    {
                        // Create here plus Delete there drops the entry entirely. Create plus
                        // anything else stays Create; for relationships, the other set's element
                        // object replaces this one.
                        case ChangeSetElementState.Create:
                            IECRelationshipInstance relInstance = elementInstance as IECRelationshipInstance;

                            if (newState == ChangeSetElementState.Delete)
                            {
                                if (relInstance == null)
                                    yield return elementInstance;

                                bIns = false;
                            }
                            else
                            {
                                newState = ChangeSetElementState.Create;
                                if (relInstance != null) // is relationship
                                    useOther = true;
                            }
                            break;

                        // Delete here plus Create there drops the entry. Delete plus Modify
                        // becomes Modify, and Delete plus Delete or UnInitialized stays Delete.
                        case ChangeSetElementState.Delete:

                            if (newState == ChangeSetElementState.Create)
                            {
                                bIns = false;
                            }
                            else if (newState == ChangeSetElementState.Modify)
                                newState = ChangeSetElementState.Modify;
                            else
                                newState = ChangeSetElementState.Delete;
                            break;

                        // Modify here plus UnInitialized there stays Modify; a Create or Delete
                        // from the other set wins. When prevState is UnInitialized no case
                        // matches, and the other set's state is taken as is.
                        case ChangeSetElementState.Modify:
                            if (newState == ChangeSetElementState.UnInitialized)
                                newState = ChangeSetElementState.Modify;

                            if (elementInstance is IECRelationshipInstance)
                                useOther = true;
                            break;
                    }
                }

                if (bIns)
                {
                    // thisElement is null when the key was absent here, so the other set's element
                    // is stored.
                    if ((thisElement != null) && !useOther)
                    {
                        thisElement.m_state = newState;
                        m_elements.Add(otherElementKey, thisElement);
                    }
                    else
                    {
                        // The other set's element object itself is stored here, so its m_state is
                        // overwritten in that set as well.
                        element.m_state = newState;
                        m_elements.Add(otherElementKey, element);
                    }
                }

                thisElement = null;
            }
        }
        #endregion

        #region Snapshot backup and restore
        /// <summary>
        /// Copies the set into a new heavyweight ChangeSet and records each original instance next
        /// to its heavyweight copy and state. Plain instances must be converted first, because
        /// relationships are rebuilt against their converted ends through the map.
        /// </summary>
        public InternalChangeSetBucket GetSnapshot()
        {
            ChangeSet ecChangeSet = new ChangeSet(true);
            InternalChangeSetBucket snapshot = new InternalChangeSetBucket(ecChangeSet);
            IDictionary<IECInstance, IECInstance> map = new Dictionary<IECInstance, IECInstance>();

            // Store instances
            foreach (ChangeSetElement element in m_elements.Values)
            {
                IECInstance instance = element.m_instance;

                // Relationships are stored in a second pass
                if (instance is IECRelationshipInstance)
                    continue;

                // The AsLightweightInstance cast requires every non-relationship element to be a
                // LightweightInstance.
                IECInstance heavyWeightInstance = ModelLightweightClass.GetHeavyweightInstance(element.AsLightweightInstance);
                ecChangeSet.Add(heavyWeightInstance, element.m_state, false);
                // Keyed by the original lightweight instance, so that
                // GetHeavyweightRelationshipInstance can find the heavyweight copies of a
                // relationship's ends.
                map.Add(instance, heavyWeightInstance);

                snapshot.Instances.Add(new InstanceBucket(instance, heavyWeightInstance, element.m_state, instance.InstanceId));
            }

            // Store relationships
            foreach (ChangeSetElement element in m_elements.Values)
            {
                IECRelationshipInstance relInstance = element.m_instance as IECRelationshipInstance;
                if (relInstance == null)
                    continue;

                IECRelationshipInstance heavyWeightRel = ModelLightweightClass.GetHeavyweightRelationshipInstance(relInstance, map, true);
                ecChangeSet.Add(heavyWeightRel, element.m_state, false);
                snapshot.Relationships.Add(new RelationshipBucket(relInstance, heavyWeightRel, element.m_state));
            }

            return snapshot;
        }

        /// <summary>
        /// Copies extended data back from the heavyweight copies in a snapshot onto the live
        /// instances whose keys are still in the set. Instances no longer present are skipped,
        /// relationships are not touched, and entries that exist only on the live instance are
        /// kept.
        /// </summary>
        public void ResetFromSnapshot(InternalChangeSetBucket snapshot)
        {
            // Reset our copy of extended data instances from the copy stored in the snapshot. 

            foreach (InstanceBucket b in snapshot.Instances)
            {
                IECInstance s = b.HWInstance;
                // The key is built from the heavyweight copy; it still finds the live element
                // because ElementKey compares InstanceId strings only.
                ElementKey key = new ElementKey(s);
                if (m_elements.TryGetValue(key, out ChangeSetElement element))
                {
                    foreach (KeyValuePair<String, Object> edE in s.ExtendedData)
                    {
                        IECInstance t = element.m_instance;

                        // Skip NoECPersistenceDataKey, we cannot replace it as we may not be inside an ECTransaction.
                        if (edE.Key == "ECInstance.NoECPersistentDataKey")
                            continue;

                        //
                        // Only the extended data entries stored in the snapshot are replaced.
                        //
                        t.ExtendedData.Remove(edE.Key);
                        // The entry is removed before it is added, so an existing value under the
                        // same key is replaced rather than duplicated.
                        t.ExtendedDataValueSetter.Add(edE);
                    }


                }
            }
        }
        #endregion

        #region Diagnostics
        /// <summary>
        /// Output element definition to log.
        /// </summary>
        public void Log(Logger logger)
        {
            // Writes one line per element in insertion order, marking plain instances INS with
            // class and id, and relationships REL with class and both end ids.
            logger.Log("START ChangeSet List ==>");

            foreach (var element in m_elements.Values)
            {
                string message;
                IECRelationshipInstance instRel = element.m_instance as IECRelationshipInstance;

                if (instRel == null)
                    message = "   INS [" + element.m_state.ToString() + "] [" + element.m_instance.ClassDefinition.Name + "] [" + element.m_instance.InstanceId + "]";
                else
                    message = "   REL [" + element.m_state.ToString() + "] [" + instRel.ClassDefinition.Name + "] [" + instRel.Source.InstanceId + "] [" + instRel.Target.InstanceId + "]";

                logger.Log(message);
            }

            logger.Log("<== END ChangeSet List");
        }
        #endregion

        #region IEnumerator<IECInstances> implementation  
        /// <summary>
        /// Applies new and deleted instances of the change set to the given set
        /// </summary>
        /// <param name="set"></param>
        /// <param name="ecClass"></param>
        public void GetOnSet(ObjectSetInternal set, IECClass ecClass)
        {
            // Adds Create elements and removes Delete elements of ecClass (or of every class when
            // ecClass is null) to or from set. Modify and UnInitialized elements are ignored.
            string qualifiedName = String.Empty;
            // The memo is used only for large sets. For example, with 10,001 elements, a call for
            // class X that adds or removes nothing records "S::X", and later calls for X return at
            // once until the set next changes.
            if (Count > 10000 && ecClass != null && ecClass.Schema != null)
            {
                qualifiedName = ecClass.Schema.Name + "::" + ecClass.Name;
                if (m_onSetVisited.Contains(qualifiedName))
                    return;
            }

            bool change = false;

            foreach (IECInstance element in this)
            {
                // Is matches derived classes too, so asking for a base class also applies changes
                // to instances of its subclasses.
                if (ecClass == null || element.ClassDefinition.Is(ecClass))
                {
                    var key = new ObjectKeyInternal(element);
                    var instance = m_objectSpace.GetInstanceInternal(key, false);
                    var state = GetState(element);
                    
                    if (state == ChangeSetElementState.Create)
                    {
                        set.Add(instance.ObjectKey, instance.CLRObject);
                        change = true;
                    }
                    else if (state == ChangeSetElementState.Delete)
                    {
                        // A deletion counts as a change only when the object was actually in the
                        // target set.
                        if (set.ContainsKey(instance.ObjectKey))
                        {
                            set.Remove(instance.ObjectKey);
                            change = true;
                        }
                    }
                }
            }
            
            // qualifiedName stays empty for small sets or a null class or schema, so only
            // large-set calls are ever remembered.
            if (!change && qualifiedName != String.Empty)
            {
                if (!m_onSetVisited.Contains(qualifiedName))
                {
                    m_onSetVisited.Add(qualifiedName);
                }
            }
        }

        /// <summary>
        /// Enumerates instances in this change set.
        /// </summary>
        IEnumerator<IECInstance> IEnumerable<ECObjects.Instance.IECInstance>.GetEnumerator()
        {
            // Flags value 0 applies no filtering, so both enumerators return every element in
            // insertion order.
            return new ChangeSetEnumerator(m_elements.Values, 0);
        }

        public IEnumerator GetEnumerator()
        {
            return new ChangeSetEnumerator(m_elements.Values, 0);
        }

        /// <summary>
        /// Flags select whether Delete elements are excluded or returned alone; see
        /// ChangeSetEnumerator.MoveNext.
        /// </summary>
        public IEnumerator GetEnumerator(ChangeSetEnumeratorFlags flags)
        {
            return new ChangeSetEnumerator(m_elements.Values, flags);
        }

        /// <summary>
        /// Lazily yields, in insertion order, the elements whose state is Delete; Created and
        /// Modified below do the same for Create and Modify.
        /// </summary>
        private IEnumerable<ChangeSetElement> Deleted
        {
            get
            {
                foreach (var element in m_elements.Values)
                {
                    if (element.m_state == ChangeSetElementState.Delete)
                        yield return element;
                }
            }
        }

        private IEnumerable<ChangeSetElement> Created
        {
            get
            {
                foreach (var element in m_elements.Values)
                {
                    if (element.m_state == ChangeSetElementState.Create)
                        yield return element;
                }
            }
        }

        private IEnumerable<ChangeSetElement> Modified
        {
            get
            {
                foreach (var element in m_elements.Values)
                {
                    if (element.m_state == ChangeSetElementState.Modify)
                        yield return element;
                }
            }
        }
        #endregion
        
        #region Internal collections and helpers

        /// <summary>
        /// Dictionary of elements plus an OrderedKeys list, so that lookups go through the
        /// dictionary while enumeration follows insertion order. The optional callback runs after
        /// each Add and Remove.
        /// </summary>
        private class ElementSet : IEnumerable<KeyValuePair<ElementKey, ChangeSetElement>>
        {
            private Func<Boolean> m_resetOnSetVisitation;
            private IDictionary<ElementKey, ChangeSetElement> m_innerDictionary = new ChunkyDictionary<ElementKey, ChangeSetElement>();
            private OrderedKeys m_orderedKey = new OrderedKeys();

            /// <summary>
            /// With this constructor the callback stays null, and changes reset nothing.
            /// </summary>
            public ElementSet() { }
            public ElementSet(Func<Boolean> resetOnSetVisitation) { m_resetOnSetVisitation = resetOnSetVisitation; }

            /// <summary>
            /// The dictionary is updated before the ordered list, so a failing dictionary Add
            /// leaves the order list untouched.
            /// </summary>
            public void Add(ElementKey key, ChangeSetElement el)
            {
                m_innerDictionary.Add(key, el);
                m_orderedKey.Add(key);
                if (m_resetOnSetVisitation != null) m_resetOnSetVisitation();
            }

            public Int32 Count => m_innerDictionary.Count;

            public Boolean ContainsKey(ElementKey key)
            {
                return m_innerDictionary.ContainsKey(key);
            }

            public Boolean TryGetValue(ElementKey key, out ChangeSetElement el)
            {
                return m_innerDictionary.TryGetValue(key, out el);
            }

            /// <summary>
            /// The ordered list only records the removal; its list is compacted the next time an
            /// enumerator is requested.
            /// </summary>
            public void Remove(ElementKey key)
            {
                m_innerDictionary.Remove(key);
                m_orderedKey.Remove(key);

                if (m_resetOnSetVisitation != null)
                    m_resetOnSetVisitation();
            }

            #region Ordered enumerator

            public IEnumerator<KeyValuePair<ElementKey, ChangeSetElement>> GetEnumerator() {
                return new SetEnumerator(this);
            }

            /// <summary>
            /// Walks keys in list order and looks each one up in the dictionary when Current is
            /// read.
            /// </summary>
            class SetEnumerator : IEnumerator<KeyValuePair<ElementKey, ChangeSetElement>>
            {
                ElementSet m_parent;
                IEnumerator<ElementKey> m_enum;

                public SetEnumerator(ElementSet parent) {
                    m_parent = parent;
                    m_enum = m_parent.m_orderedKey.GetEnumerator();
                }

                KeyValuePair<ElementKey, ChangeSetElement> IEnumerator<KeyValuePair<ElementKey, ChangeSetElement>>.Current => CurrentInternal;
                object IEnumerator.Current => CurrentInternal;
 
                /// <summary>
                /// A key whose entry has left the dictionary since this enumerator started gives a
                /// pair with null key and value.
                /// </summary>
                private KeyValuePair<ElementKey, ChangeSetElement> CurrentInternal
                {
                    get
                    {
                        ChangeSetElement el = null;

                        if (m_parent.TryGetValue(m_enum.Current, out el))
                            return new KeyValuePair<ElementKey, ChangeSetElement>(m_enum.Current, el);
                        else
                            return new KeyValuePair<ElementKey, ChangeSetElement>();
                    }
                }

                Boolean IEnumerator.MoveNext()
                {
                    return m_enum.MoveNext();
                }

                void IEnumerator.Reset()
                {
                    m_enum = m_parent.m_orderedKey.GetEnumerator();
                }

                void IDisposable.Dispose()
                {
                }
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                return new SetEnumerator(this);
            }

            /// <summary>
            /// Insertion-ordered key list with deferred removal: removed keys are held in a set and
            /// filtered out only when enumeration starts. For example, [A,B,C] with Remove(B) then
            /// Add(B) stays [A,B,C]; but Remove(B), an enumeration, then Add(B) gives [A,C,B].
            /// </summary>
            class OrderedKeys : IEnumerable<ElementKey>
            {
                IList<ElementKey> m_orderedSet = new List<ElementKey>();
                HashSet<ElementKey> m_removedKeys = new HashSet<ElementKey>();

                /// <summary>
                /// For a key that was in the list and is pending removal, re-adding cancels the
                /// removal rather than appending a second copy.
                /// </summary>
                public void Add(ElementKey key)
                {
                    if (m_removedKeys.Contains(key))
                    {
                        m_removedKeys.Remove(key);
                        return;
                    }

                    m_orderedSet.Add(key);
                }

                /// <summary>
                /// Compacts the list before handing out an enumerator, so removals made earlier are
                /// not seen.
                /// </summary>
                public IEnumerator<ElementKey> GetEnumerator() {
                    SynchronizeList();
                    return new OrderedKeyEnum(this);
                }

                private class OrderedKeyEnum : IEnumerator<ElementKey>
                {
                    private int m_currentIndex;
                    private OrderedKeys m_parent;

                    public OrderedKeyEnum(OrderedKeys parent)
                    {
                        m_parent = parent;
                        m_currentIndex = -1;
                    }

                    object IEnumerator.Current => m_parent.m_orderedSet[m_currentIndex];
                    ElementKey IEnumerator<ElementKey>.Current => m_parent.m_orderedSet[m_currentIndex];
                    
                    void IDisposable.Dispose() { }
                    bool IEnumerator.MoveNext()
                    { 
                        // Stops after index Count-1; an empty list returns false on the first
                        // call. Reading Current before MoveNext indexes -1.
                        if (m_currentIndex >= m_parent.m_orderedSet.Count - 1)
                            return false;

                        m_currentIndex++;
                        return true;
                    }

                    void IEnumerator.Reset()
                    {
                        m_currentIndex = -1;
                    }
                }

                IEnumerator IEnumerable.GetEnumerator() {
                    SynchronizeList();
                    return new OrderedKeyEnum(this);
                }

                public void Remove(ElementKey key)
                {
                    m_removedKeys.Add(key);
                }

                /// <summary>
                /// Does nothing when no removals are pending. Otherwise it swaps in a filtered copy
                /// of the list rather than editing the list in place.
                /// </summary>
                private void SynchronizeList()
                {
                    if (m_removedKeys.Count == 0) return;

                    IList<ElementKey> synchronizedSet = new List<ElementKey>();

                    foreach (var key in m_orderedSet)
                    {
                        if (!m_removedKeys.Contains(key))
                            synchronizedSet.Add(key);
                    }

                    m_orderedSet = synchronizedSet;
                    m_removedKeys.Clear();
                }
            }
            #endregion

            /// <summary>
            /// Uses the dictionary indexer, so it relies on every listed key still being present
            /// once the list has been compacted at the start of enumeration.
            /// </summary>
            public IEnumerable<ChangeSetElement> Values
            {
                get
                {
                    foreach (var key in m_orderedKey)
                    {
                        yield return m_innerDictionary[key];
                    }
                }
            }    

        }

        /// <summary>
        /// Equality and hashing use a string id computed once, on first use, and cached. A later
        /// change to the instance's InstanceId or relationship ends is not seen by an existing key.
        /// </summary>
        private class ElementKey : IEquatable<ElementKey>
        {
            private String m_instanceId;
            private Int32 m_hashCode;
            private IECInstance m_instance;

            #region Instance id helpers

            private String GetUniversalInstanceId(IECInstance instance)
            {
                return instance.InstanceId;
            }
            #endregion

            #region Helpers
            private Boolean IsInitialized => m_instanceId != null;

            /// <summary>
            /// Plain instances use their InstanceId; relationships use
            /// "Schema.Class::SourceId::TargetId". The hash is taken from that string, so equal ids
            /// always hash alike.
            /// </summary>
            private void Initialize()
            {
                if (!IsInitialized)
                {
                    IECRelationshipInstance relInstance = m_instance as IECRelationshipInstance;

                    if (relInstance == null)
                        m_instanceId = GetUniversalInstanceId(m_instance);
                    else
                        m_instanceId = relInstance.ClassDefinition.Schema.Name + "." + relInstance.ClassDefinition.Name + "::" + 
                                       GetUniversalInstanceId(relInstance.Source) + "::" +
                                       GetUniversalInstanceId(relInstance.Target);

                    m_hashCode = m_instanceId.GetHashCode();
                }
            }

            private String UniversalInstanceId
            {
                get
                {
                    if (!IsInitialized) Initialize();
                    return m_instanceId;
                }
            }
            #endregion

            public ElementKey(IECInstance instance)
            {
                m_instance = instance;
            }

            /// <summary>
            /// Keys built from different instance objects are equal whenever their computed id
            /// strings match.
            /// </summary>
            public override bool Equals(object obj)
            {
                ElementKey other = obj as ElementKey;
                if (other == null) return false;

                return UniversalInstanceId == other.UniversalInstanceId;
            }

            public Boolean Equals(ElementKey other) 
            {
                return UniversalInstanceId == other.UniversalInstanceId;
            }

            public override int GetHashCode()
            {
                if (!IsInitialized)
                {
                    Initialize();
                }

                return m_hashCode;
            }

            public override String ToString()
            {
                return UniversalInstanceId;
            }
        }

        /// <summary>
        /// One change-set entry. Its fields are public so that InternalChangeSet can set state and
        /// flag directly.
        /// </summary>
        [DebuggerDisplay("Element: Key={m_instance.InstanceId}, Class={m_instance.ClassDefinition.Name}, State={m_state}")]
        private class ChangeSetElement
        {
            public IECInstance m_instance;
            public ChangeSetElementState m_state;
            public Boolean m_needToBeExtended;

            /// <summary>
            /// A direct cast, so an instance that is not a LightweightInstance throws here.
            /// </summary>
            public LightweightInstance AsLightweightInstance => (LightweightInstance)m_instance;
        }

        /// <summary>
        /// Internal IECInstances from ElementSet
        /// </summary>
        private class ChangeSetEnumerator : IEnumerator<IECInstance>
        {
            private IEnumerable<ChangeSetElement> m_allElements;
            private IEnumerator<ChangeSetElement> m_allElementsEnum;
            private ChangeSetEnumeratorFlags m_flags;
            private IECInstance m_current;

            /// <summary>
            /// Wraps the ordered element sequence. Reset fetches a fresh enumerator from it, so
            /// enumeration can restart from the beginning.
            /// </summary>
            public ChangeSetEnumerator(IEnumerable<ChangeSetElement> allElements, ChangeSetEnumeratorFlags flags)
            {
                m_allElements = allElements;
                m_flags = flags;
 
                Reset();
            }

            public void Reset()
            {
                m_current = null;
                m_allElementsEnum = m_allElements.GetEnumerator();
            }

            /// <summary>
            /// Throws before the first MoveNext and after Reset, since m_current is null in both
            /// cases.
            /// </summary>
            public Object Current
            {
                get 
                {
                    if (m_current == null)
                        throw ThrowingPolicy.Apply(new InvalidOperationException());

                    return m_current;
                }
            }

            IECInstance IEnumerator<ECObjects.Instance.IECInstance>.Current
            {
                get
                {
                    if (m_current == null)
                        throw ThrowingPolicy.Apply(new InvalidOperationException());

                    return m_current;
                }
            }

            /// <summary>
            /// Skips elements that fail the flag filter and returns false once the underlying
            /// sequence is exhausted.
            /// </summary>
            public Boolean MoveNext()
            {
                Boolean fFound;
                ChangeSetElement c = null;

                while (fFound = m_allElementsEnum.MoveNext())
                {
                    c = m_allElementsEnum.Current;

                    // The flag tests apply to every element, by state alone, whether or not it is
                    // a relationship. Exclude... drops Delete elements, IncludeOnly... keeps only
                    // Delete elements, and setting both yields nothing.
                    if (c != null && (((m_flags & ChangeSetEnumeratorFlags.ExcludeRelationshipInstancesMarkedForDeletion) <= 0) || (c.m_state != ChangeSetElementState.Delete)) &&
                                     (((m_flags & ChangeSetEnumeratorFlags.IncludeOnlyRelationshipInstancesMarkedForDeletion) <= 0)|| (c.m_state == ChangeSetElementState.Delete)))
                        break;
                }

                if (!fFound)
                    return false;

                m_current = c.m_instance;
                return true;
            }

            /// <summary>
            /// After Dispose, m_allElements is null, so Reset can no longer restart the
            /// enumeration.
            /// </summary>
            public void Dispose()
            {
                m_allElementsEnum.Dispose();
                m_allElements = null;
            }
        }
    }
    #endregion

    /// <summary>
    /// Holder giving access to a native relationship instance.
    /// </summary>
    internal abstract class RelationshipInstanceHolder
    {
        /// <summary>
        /// Implementers expose a native relationship instance through this property.
        /// </summary>
        public abstract IECRelationshipInstance RelInstance { get; }
    }
}
