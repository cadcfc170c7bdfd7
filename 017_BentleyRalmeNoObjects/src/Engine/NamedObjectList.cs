/*
 * Keeps a list of related objects that can also be looked up by the name of each relationship end,
 * by keeping a name index beside the base list's buckets. The base list reports bucket changes
 * through the OnAddBucket, OnRemoveBucket, OnClearList and ResetInternalLists overrides, and these
 * keep the name index in step with the list. The INamedList members go through ExistName,
 * GetFromName and Rename, which call CheckStateAndLoad before they read the index. Names are
 * compared by current culture ignoring case, so "Pump" and "PUMP" count as one name. A later
 * bucket under a taken name replaces the earlier one in the index.
 */
using System;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Named ObjectList that add support for key-based functionnality.
    /// </summary>
    internal class NamedObjectList : BaseObjectList, INamedList
    {
        #region INNER CLASS

        /// <summary>
        /// Wraps the name-to-bucket dictionary, so the outer class reaches it only through these
        /// few members.
        /// </summary>
        private class InnerNamedList
        {
            public bool ContainsKey(string name)
            {
                return m_namedObjectList.ContainsKey(name);
            }

            public void Add(string name, ObjectBucket bucket)
            {
                m_namedObjectList.Add(name, bucket);
            }

            public void Remove(string name)
            {
                m_namedObjectList.Remove(name);
            }

            public void Clear()
            {
                m_namedObjectList.Clear();
            }

            public int Count
            {
                get
                {
                    return m_namedObjectList.Count;
                }
            }

            public bool CheckIntegrity(NamedObjectList parent)
            {
                return true;
            }

            public bool TryGetValue(string name, out ObjectBucket bucket)
            {
                return m_namedObjectList.TryGetValue(name, out bucket);
            }

            public ObjectBucket this[string name]
            {
                get
                {
                    return m_namedObjectList[name];
                }
                internal set
                {
                    m_namedObjectList[name] = value;
                }
            }

            internal ICollection<ObjectBucket> GetObjectBuckets()
            {
                return m_namedObjectList.Values;
            }
            /// <summary>
            /// The culture-aware, case-insensitive comparer decides when two names collide, for
            /// every lookup, add and remove in the index.
            /// </summary>
            IDictionary<string, ObjectBucket> m_namedObjectList = new ChunkyDictionary<string, ObjectBucket>(StringComparer.CurrentCultureIgnoreCase);
        }
        #endregion

        InnerNamedList m_namedObjectList = new InnerNamedList();
        /// <summary>
        /// Holds per-prefix data that NamedListHelper.GetNextAvailableName receives on each call;
        /// it is emptied whenever the internal lists are reset.
        /// </summary>
        IDictionary<string, PrefixInfo> m_prefixList = new Dictionary<string, PrefixInfo>();
        //-----------------------------------------------------------
        //  BEGIN
        //-----------------------------------------------------------
        internal NamedObjectList(Instance instance, DirectedRelationshipDescriptor relation) : base(instance, relation, 8)
        {
        }
        //-----------------------------------------------------------
        //  Manage objects
        //-----------------------------------------------------------
        private void AddToNamedObjectList(ObjectBucket bucket)
        {
            // Buckets with a null name stay out of the index. An empty-string name is not null, so
            // it is indexed under "".
            if (bucket.NameOfOtherEnd == null)
            {
                return;
            }

            if (!m_namedObjectList.ContainsKey(bucket.NameOfOtherEnd))
            {
                m_namedObjectList.Add(bucket.NameOfOtherEnd, bucket);
            }
            else
            {
                // The name is already taken, so the newer bucket takes over the entry; the earlier
                // bucket stays in the list but can no longer be found by name.
                m_namedObjectList[bucket.NameOfOtherEnd] = bucket;
            }
        }

        //-----------------------------------------------------------------
        //  Inherited from List
        //-----------------------------------------------------------------
        protected override bool IsNamed => true;

        protected override bool HasProperties => false;

        /// <summary>
        /// Each bucket the base list reports as added is put into the name index here.
        /// </summary>
        protected override void OnAddBucket(ObjectBucket bucket)
        {
            AddToNamedObjectList(bucket);
        }

        protected override void OnRemoveBucket(ObjectBucket bucket)
        {
            ObjectBucket namedBucket;
            // The name entry is dropped only while it still points at the removed bucket's key.
            // Removing a bucket whose name was taken over by another bucket therefore leaves the
            // newer entry in place.
            if (bucket.NameOfOtherEnd != null && m_namedObjectList.TryGetValue(bucket.NameOfOtherEnd, out namedBucket)
                && namedBucket != null && namedBucket.ObjectKey.Equals(bucket.ObjectKey))
            {
                m_namedObjectList.Remove(bucket.NameOfOtherEnd);
            }
        }

        protected override void OnClearList()
        {
            // Only the name index is cleared here; m_prefixList keeps its data.
            m_namedObjectList.Clear();
        }

        protected override bool CheckIntegrityInternal()
        {
            return m_namedObjectList.CheckIntegrity(this);
        }

        protected override void UpdateInternalForAdd(string assocString, ModelRelationshipInfo modelRelationshipInfo,
           OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // A key already in the list only has its name updated. A new key is inserted at its
            // order position when an OrderIdHolder is given, and appended otherwise.
            // forSynchronization is passed on as the bucket's persisted flag.
            if (!ContainsInternal(otherEcKey))
            {
                if (orderId != null)
                {
                    InsertKey(orderId, otherEcKey, assocString, forSynchronization);
                }
                else
                {
                    AddKey(otherEcKey, assocString, forSynchronization, true);
                }
            }
            else
            {
                UpdateNameByKey(otherEcKey, assocString);
            }
        }

        protected override void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // This overload carries no name, so an existing key is left untouched and a new key is
            // added without a name.
            if (!ContainsInternal(otherEcKey))
            {
                AddKey(otherEcKey, forSynchronization, true);
            }
        }

        /// <summary>
        /// Returns the index's value collection itself, not a copy made here.
        /// </summary>
        protected override IEnumerable<ObjectBucket> GetBucketInNamedObjectCache()
        {
            return m_namedObjectList.GetObjectBuckets();
        }
        //-------------------------------------------------------------
        //-----------------------------------------------------------
        // Key Functionnality
        //-----------------------------------------------------------
        /// <summary>
        /// Add a list item by ObjectKey.
        /// </summary>
        /// <param name="key">
        /// The ObjectKey of the list item.
        /// </param>
        /// <returns>
        /// The ObjectBucket.
        /// </returns>
        private ObjectBucket AddKey(ObjectKeyInternal key, bool persisted, bool addToSnnapShot)
        {
            // The bucket gets a null name, so AddToNamedObjectList leaves it out of the name
            // index.
            ObjectBucket bucket = new ObjectBucket(key, this, persisted, null);
            AddBucketToList(bucket, addToSnnapShot);
            return bucket;
        }

        /// <summary>
        /// Add a list item by ObjectKey using the specified name for the relationship.
        /// If an item with the given name already exist, that item is replaced.
        /// </summary>
        /// <param name="key">
        /// The ObjectKey of the list item.
        /// </param>
        /// <param name="nameOfRelation">
        /// The name of the relationship.
        /// </param>
        /// <returns>
        /// The ObjectBucket.
        /// </returns>
        private ObjectBucket AddKey(ObjectKeyInternal key, string nameOfRelation, bool persisted, bool addToSnnapShot)
        {
            // Null and empty names are both stored as String.Empty; only a non-empty name can
            // clear an existing entry below.
            if (String.IsNullOrEmpty(nameOfRelation))
            {
                nameOfRelation = String.Empty;
            }

            ObjectBucket bucket = new ObjectBucket(key, this, persisted, nameOfRelation);

            // Removing the entry touches only the name index; the bucket that held the name stays
            // in the base list.
            if (nameOfRelation != String.Empty && ExistName(nameOfRelation))
            {
                m_namedObjectList.Remove(nameOfRelation);
            }

            AddBucketToList(bucket, addToSnnapShot);
            return bucket;
        }

        private ObjectBucket InsertKey(OrderIdHolder orderId, ObjectKeyInternal key, string nameOfRelation, bool persisted)
        {
            ObjectBucket bucket = new ObjectBucket(key, this, persisted, nameOfRelation);

            // Unlike AddKey, this method makes no null or empty check, so the name is looked up as
            // given.
            if (ExistName(nameOfRelation))
            {
                m_namedObjectList.Remove(nameOfRelation);
            }

            InsertBucketToList(bucket, orderId);
            return bucket;
        }
        //-----------------------------------------------------------
        //-----------------------------------------------------------
        //-----------------------------------------------------------
        internal ObjectBucket AddWithoutNotification(object value, string nameOfRelation, ObjectKeyInternal key)
        {
            // Passes false both as the persisted flag and as addToSnnapShot.
            return AddKey(key, nameOfRelation, false, false);
        }

        internal void UpdateNameByKey(ObjectKey key, string newName)
        {
            // Keys that are not in the list are ignored.
            ObjectBucket bucket = GetBucketByKey(key);

            if (bucket == null)
            {
                return;
            }

            string oldName = bucket.NameOfOtherEnd;

            if (oldName != null)
            {
                // Equals is case-sensitive while the index ignores case, so renaming "Pump" to
                // "PUMP" still goes on to re-index the bucket.
                if (oldName.Equals(newName))
                {
                    return;
                }
                else
                {
                    // The old entry is removed only if it belongs to this key, so a name since
                    // taken by another bucket keeps pointing at that bucket.
                    if (m_namedObjectList.ContainsKey(oldName))
                    {
                        ObjectBucket oldNamedBucket = m_namedObjectList[oldName];
                        if (oldNamedBucket != null && oldNamedBucket.ObjectKey.Equals(key))
                        {
                            m_namedObjectList.Remove(oldName);
                        }
                    }
                }
            }

            bucket.NameOfOtherEnd = newName;

            // Any other bucket that holds the new name loses its entry, so the renamed bucket
            // always ends up indexed under newName.
            if (m_namedObjectList.ContainsKey(newName))
            {
                m_namedObjectList.Remove(newName);
            }
            m_namedObjectList.Add(newName, bucket);
        }

        protected override void ResetInternalLists(List<ObjectBucket.ObjectBucketSnapshot> listInInnerCache)
        {
            // Both branches empty the name and prefix indexes. Only a loaded list then rebuilds
            // the name index from the cached snapshots, and each recreated bucket goes through
            // OnAddBucket.
            if (!IsLoaded)
            {
                m_namedObjectList?.Clear();
                m_prefixList?.Clear();
            }
            else
            {
                m_namedObjectList?.Clear();
                m_prefixList?.Clear();

                foreach (ObjectBucket.ObjectBucketSnapshot bucketSnapShot in listInInnerCache)
                {
                    ObjectBucket bucket = bucketSnapShot.CreateAndSet(this);
                    OnAddBucket(bucket);
                }
            }
        }

        private bool ExistName(string name)
        {
            CheckStateAndLoad();
            return m_namedObjectList.ContainsKey(name);
        }

        private object GetFromName(string name)
        {
            CheckStateAndLoad();
            ObjectBucket bucket = null;
            if (m_namedObjectList.TryGetValue(name, out bucket))
            {
                return bucket.GetObject();
            }
            return null;
        }

        private string GetNextAvailableName(string prefix, string suffix)
        {
            CheckStateAndLoad();
            // m_prefixList is handed to NamedListHelper on every call, so the prefix data it holds
            // is shared between calls.
            return NamedListHelper.GetNextAvailableName(this, m_prefixList, prefix, suffix);
        }

        protected int Add(object value, string name)
        {
            // Unlike AddKey, a duplicate name is an error here rather than a replacement.
            ObjectBucket bucket = new ObjectBucket(ObjectSpace.CheckAndStartTracking(value), this, false, name);
            if (ExistName(name))
            {
                throw ThrowingPolicy.Apply(new Exception("Cannot Add the same name"));
            }
            return AddBucket(bucket);
        }

        protected void Rename(string oldName, string newName)
        {
            CheckStateAndLoad();

            // This check is case-sensitive but ExistName is not, so renaming "Pump" to "PUMP"
            // finds the name taken and throws.
            if (oldName == newName)
            {
                return;
            }

            if (ExistName(newName))
            {
                throw ThrowingPolicy.Apply(new Exception("Cannot rename with an existing name"));
            }

            ObjectBucket bucket;
            // An oldName that is not in the index makes the call do nothing.
            if (m_namedObjectList.TryGetValue(oldName, out bucket))
            {
                // Set new name
                bucket.NameOfOtherEnd = newName;
                bucket.IsDataModified = true;

                // Remove from List
                m_namedObjectList.Remove(oldName);

                // Add to List again with a new name
                AddToNamedObjectList(bucket);

                // Listeners receive the renamed bucket as an Added modification that carries its
                // new name.
                NotifyOnModified(ListModificationType.Added, bucket);
            }
        }


        // INamedList
        object INamedList.this[string name]
        {
            get
            {
                CheckStateAndLoad();
                // Unlike GetFromName, this indexer does not use TryGetValue, so a missing name is
                // not turned into null here.
                return m_namedObjectList[name].GetObject();
            }
        }

        void INamedList.Insert(int index, object value, string name)
        {
            ObjectBucket bucket = new ObjectBucket(ObjectSpace.CheckAndStartTracking(value), this, false, name);
            // Follows the same duplicate rule as Add, but the bucket is placed at the given index.
            if (ExistName(name))
            {
                throw ThrowingPolicy.Apply(new Exception("Cannot Insert the same name"));
            }
            InsertBucketAtIndex(index, bucket);
        }

        int INamedList.Add(object value, string name)
        {
            return Add(value, name);
        }

        void INamedList.RemoveFromName(string name)
        {
            // Removal goes through the object found by name, so a missing name removes nothing.
            object componentToRemove = GetFromName(name);
            if (componentToRemove != null)
            {
                Remove(componentToRemove);
            }
        }

        object INamedList.GetFromName(string name)
        {
            return GetFromName(name);
        }

        string INamedList.GetNameFromObject(object obj)
        {
            CheckStateAndLoad();
            ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, ObjectSpace, true);
            ObjectBucket bucket = GetBucketByKey(key);
            // The name is returned only when the bucket for the object's key holds this very
            // instance; any other object yields null.
            if (bucket != null && bucket.GetObject() == obj)
            {
                return bucket.NameOfOtherEnd;
            }
            return null;
        }

        string INamedList.GetNextAvailableName(string prefix, string suffix)
        {
            return GetNextAvailableName(prefix, suffix);
        }

        string INamedList.GetUniqueName(string name)
        {
            // Delegates with a null suffix, which takes the no-suffix branch below.
            return ((INamedList)this).GetUniqueName(name, null);
        }

        string INamedList.GetIncrementalName(string rootName)
        {
            return NamedListHelper.GetIncrementalName(this, rootName);
        }

        string INamedList.GetUniqueName(string name, string suffix)
        {
            CheckStateAndLoad();
            string uniqueName = null;

            // With no suffix, the name is returned as given unless it is null or taken, and then
            // GetNextAvailableName picks one. With a suffix, for example "Pipe" and "_A", a taken
            // "Pipe" is first replaced by the next free base name. Then base plus suffix is tried,
            // and it is replaced by GetNextAvailableName(name, suffix) if it is taken or if the
            // base is null.
            if (string.IsNullOrEmpty(suffix))
            {
                uniqueName = name;
                if (name == null || ExistName(uniqueName))
                {
                    // Get unique name to insert regardless of the crawl index
                    uniqueName = GetNextAvailableName(uniqueName, null);
                }
            }
            else
            {
                // Get valid name to insert regardless of the crawl index
                if (name != null && ExistName(name))
                {
                    name = GetNextAvailableName(name, null);
                }

                // Calculate the first unique crawl index for the new name	
                uniqueName = name + suffix;
                if (name == null || ExistName(uniqueName))
                {
                    uniqueName = GetNextAvailableName(name, suffix);
                }
            }
            return uniqueName;
        }

        bool INamedList.ExistName(string name)
        {
            return ExistName(name);
        }

        void INamedList.Rename(string oldName, string newName)
        {
            Rename(oldName, newName);
        }

        void INamedList.Clear()
        {
            Clear();
        }

        #region Event dispatch method
        protected override ListModifedEventArgs OnModified(ListModificationType type, ObjectBucket bucket)
        {
            // Uses the name-carrying constructor, so the event's ModelRelationshipInfo is null.
            // The name is read from the bucket at the moment the event is built.
            return new ListModifedEventArgs(type, Relation.DirectedRelationship,
                                       bucket.ObjectKey,
                                       bucket.NameOfOtherEnd);
        }
        #endregion
    }
}
