using System;
using System.Diagnostics;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.ObjectSpaceImpl;
using Bentley.RalmeNo.Objects.Extension;
using Bentley.ECObjects.Accessors;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Persistence.Operations;
using Bentley.ECObjects.Persistence.Operations.Journaling;
using Bentley.Exceptions;
using IECRelationshipInstance = Bentley.ECObjects.Instance.IECRelationshipInstance;

namespace Bentley.RalmeNo.Objects.Engine
{


	#region Base Object List implementation

	/// <summary>
	/// implements common functionality in  ObjectList and RelatedObjectList based on
	/// ObjectKey and ObjectRelatedKey
	/// </summary>
    internal abstract class BaseObjectList : IManagedRelationship, ICollection
	{
		/// <summary>
		/// all the buckets are currently loaded
		/// </summary>
		protected bool m_isLoaded;


		/// <summary>
		/// Containers for the key and the object pointer
		/// </summary>
		private ListDataHolder m_listHolder = null;


		/// <summary>
		/// List of removed properties after they were deeply analized
		/// </summary>
		protected Dictionary<ObjectKey, ObjectBucket> m_poolOfRemovedProperties = null;

		/// <summary>
		/// True, if the list is for an implicit non-NU:1 relationship.
		/// It is only accessed through enumeration not using Unresolved objects.
		/// </summary>
		private readonly bool m_isOnlyAccessedAsEnumerable;


		protected abstract bool IsNamed
		{
			get;
		}
		protected abstract bool HasProperties
		{
			get;
		}
		protected abstract void OnAddBucket(ObjectBucket bucket);
		protected abstract void OnRemoveBucket(ObjectBucket bucket);
		protected abstract void OnClearList();


		//the value of nameOfOtherEnd is similar to the one that is passed in AddObject of ObjectList (it is 
		// the name of the property in the rel/class - depending who loads it)
		// Now the model relationship info is passed here
		// the order id passed in we need for creation of bucket for class/rel - depending who loads it
		// forSynchronization is created only for model-less list - since they are not refreshed when only other end is refreshed
		protected abstract void UpdateInternalForAdd(string nameOfOtherEnd, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization);

		protected abstract void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization);

		protected abstract ListModifedEventArgs OnModified(ListModificationType type, ObjectBucket bucket);

		internal BaseObjectList(Instance instance, DirectedRelationshipDescriptor relation, int expectedSize)
		{
			ModelLightweightClass lightweightClass = instance.ECClass as ModelLightweightClass;
			m_isOnlyAccessedAsEnumerable = relation.IsImplicit && lightweightClass != null && lightweightClass.HasEnumerableForImplicitRelation(relation);
			m_listHolder = new ListDataHolder(instance, relation, expectedSize);
		}

		internal bool IsOnlyAccessedAsEnumerable
		{
			get
			{
				return m_isOnlyAccessedAsEnumerable;
			}
		}
		internal bool IsUnresolved
		{
			get
			{
				CheckStateAndLoad();
				return m_listHolder.ContainsUnresolved;
			}
		}


		/// <summary>
		/// object space where this object belongs
		/// </summary>
		internal ObjectSpace ObjectSpace
		{
			get
			{
				return m_listHolder.ObjectSpace;
			}
		}

		/// <summary>
		/// Ec info about the list
		/// </summary>
		public DirectedRelationshipDescriptor Relation
		{
			get
			{
				return m_listHolder.Relation;
			}
		}

		/// <summary>
		/// is the list loaded (an operation that retrieves all items from db, without initializing)
		/// </summary>
		public bool IsLoaded
		{
			get
			{
				return m_isLoaded;
			}
			set
			{
				m_isLoaded = value;
			}
		}

		/// <summary>
		/// Instance that is an owner of the list (to which the relationship with other instances applies).
		/// </summary>
		public Instance Instance
		{
			get
			{
				return m_listHolder.Instance;
			}
		}

		protected void OnRemoveBucketInternal(ObjectBucket bucket)
		{
			OnRemoveBucket(bucket);
			// The pool is created lazily. The first removal of a key wins, and later removals of
			// the same key are ignored.
			if (m_poolOfRemovedProperties == null)
			{
				m_poolOfRemovedProperties = new Dictionary<ObjectKey, ObjectBucket>();
			}
			if (!m_poolOfRemovedProperties.ContainsKey(bucket.ObjectKey))
			{
				m_poolOfRemovedProperties.Add(bucket.ObjectKey, bucket);
			}

		}

		/// <summary>
		/// Called from the opposite side of relationship to be synchronized with one initiates modificaton
		/// </summary>
		/// <param name="modType"></param>
		/// <param name="otherEcKey"></param>
		internal void SynchronizeWithOtherEndModification(ListModificationType modType, ObjectKeyInternal otherEcKey)
		{
			switch (modType)
			{
				case ListModificationType.Added:
					// An existing entry is dropped first so the add rebuilds it with fresh data.
					// AddBucketToList would otherwise throw on the duplicate key.
					if (ContainsInternal(otherEcKey))
					{
						RemoveByKey(otherEcKey);
					}
					// for the modeless ones we do not need to do real sync. Just keep that we built the
					// relationship and what it is. 
					UpdateInternalForAdd(otherEcKey, false);
					break;
				case ListModificationType.Removed:
					// a few cases - wild card (remove all)
					if (otherEcKey.InstanceId == String.Empty)
					{
						// An empty instance id is the wildcard: every persisted entry is dropped,
						// and IsLoaded is reset so the next access reloads from storage.
						PurgeAllPersisted();
					}
					else
					{
						// The bucket is fetched before removal, so it can still be recorded as
						// implicitly removed afterwards. A missing key gives null and records
						// nothing.
						ObjectBucket oldBucket = GetBucketByKey(otherEcKey);
						RemoveByKey(otherEcKey);
						if (oldBucket != null)
						{
							m_listHolder.AddInRemovedImplicit(oldBucket);
						}
					}
					break;
			}
		}

		/// <summary>
		/// <para>when bucket is newly created (or newly reset with object) then the relationship should
		///   be added for it -
		/// with current owner through modeless rel (part of the rel)</para>
		/// <para> or snecific name (by the opposite side to it)</para>
		/// </summary>
		/// <param name="assocString">modeless</param>
		/// <param name="otherEcKey"></param>
		internal void Initialize(string assocString, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey)
		{
			// Enumerable-only lists are not loaded here, because their CheckStateAndLoad
			// re-queries storage.
			if (!IsOnlyAccessedAsEnumerable)
			{
				CheckStateAndLoad();
			}
			//we need to remove it and recreate because of orderId
			if (ContainsInternal(otherEcKey) && orderId != null)
			{
				RemoveByKey(otherEcKey);
			}

			UpdateInternalForAdd(assocString, modelRelationshipInfo, orderId, otherEcKey, false);
		}


		///////////Changes done while using List////////
		// We need to rememeber which changeId, corresponds to added, 
		internal void SynchronizeWithPersistence(ListModificationType modType, string assocString, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey)
		{
			// Lists that have never been loaded ignore persistence changes. They pick these
			// changes up from storage when first loaded.
			if (!IsLoaded) return;

			switch (modType)
			{
				case (ListModificationType.Added):
					{
						// Only an incoming orderId forces remove-and-recreate, so the bucket is
						// re-placed at its ordered position.
						if (ContainsInternal(otherEcKey) && orderId != null)
						{
							RemoveByKey(otherEcKey);
						}
						UpdateInternalForAdd(assocString, modelRelationshipInfo, orderId, otherEcKey, true);
						break;
					}
				case (ListModificationType.Removed):
					{
						// a few cases - wild card (remove all)
						if (otherEcKey.InstanceId == String.Empty)
						{
							PurgeAllPersisted();
						}
						else
							RemoveByKey(otherEcKey);
						break;
					}
			}
		}




		internal ObjectBucket GetObjectBucketFromDeletedKey(ObjectKeyInternal ecKey)
		{
			ObjectBucket bck = null;
			// A pooled bucket is handed out only once. It is taken out of the pool here, and later
			// calls fall back to the live list.
			if ((m_poolOfRemovedProperties != null) &&
				m_poolOfRemovedProperties.TryGetValue(ecKey, out bck))
			{
				m_poolOfRemovedProperties.Remove(ecKey);
			}
			if (bck == null)
			{
				// If the key is in neither the pool nor the list, null is returned.
				CheckStateAndLoad();
				bck = GetBucketByKey(ecKey);
			}

			return (bck);
		}

		protected void AddBucketToList(ObjectBucket bucket, bool addToSnapshot)
		{
			// A key can be in the list only once. Duplicates throw, so callers that re-add must
			// RemoveByKey first.
			if (ContainsInternal(bucket.ObjectKey))
			{
				throw (ThrowingPolicy.Apply(new Exception("Key is already in the list")));
			}

			if (addToSnapshot)
			{
				CheckAndAddToSnapshot();
			}

			m_listHolder.Add(bucket);
			OnAddBucket(bucket);
			CheckIntegrity();
		}

		protected void ReplaceOrCreateBucketForHolder(ObjectBucket bucket, bool forUndoRedo)
		{
			// used for 1:n holders only
			// In this case the list will contain at most 1 object
			// either create a new one or replace the existing
			// Add to the removed list
			if (Count == 1)
			{
				ObjectBucket existing = GetBucketAt(0);
				// if the key is not the same than raise an event
				if (!(existing.ObjectKey.Equals(bucket.ObjectKey)))
				{
					// raise a Remove event
					RemoveByKey(existing.ObjectKey);
					// During undo or redo, the replaced bucket is neither recorded as removed nor
					// announced, because the snapshot restores that state.
					if (!forUndoRedo)
					{
						m_listHolder.AddInRemoved(existing);
						NotifyOnModified(ListModificationType.Removed, existing);
					}
					AddBucketToList(bucket, true);
				}
				else // the key is the same, we need to paches the other fields (name of other end or model relationship info)
					 // The reason we need this is that the DP instance returned by the back-end does not contain the role used
				{

					// compare what other end class name is coming from server and what is currently in the bucket.
					// If this is different update it (for ex. it was null before)
					if (bucket.NameOfOtherEnd != null && bucket.NameOfOtherEnd != existing.NameOfOtherEnd)
					{
						// raise a Add event
						existing.NameOfOtherEnd = bucket.NameOfOtherEnd;
						if (!forUndoRedo)
						{
							NotifyOnModified(ListModificationType.Added, existing);
						}
					}
					else if (bucket.ModelRelationshipInfo != null && bucket.ModelRelationshipInfo.CompareTo(existing.ModelRelationshipInfo) != 0)
					{
						// raise a Add event
						existing.ModelRelationshipInfo = bucket.ModelRelationshipInfo;
						if (!forUndoRedo)
						{
							NotifyOnModified(ListModificationType.Added, existing);
						}
					}
				}
			}
			else
			{
				//we do not need to raise any events, since there is no way the parent
				// instance has data of the list loaded at this point (when the holder is created) 
				// add it to the list
				AddBucketToList(bucket, true);
			}
			CheckIntegrity();
		}

		//remark: this function is/can be used by:
		//    2) When user deletes an object/relationship  only then why index is used
		//    3) Remove function
		protected void InsertBucketAtIndex(int index, ObjectBucket bucket)
		{
			CheckAndAddToSnapshot();
			CheckStateAndLoad();

			m_listHolder.Insert(index, bucket);

			OnAddBucket(bucket);

			// set the IsOrderModified flag (cant simply insert because of security status - new objects
			// cant have security status))
			if ((index + 1) < m_listHolder.Count)
			{
				GetBucketAt(index + 1).IsOrderModified = true;
			}

			NotifyOnModified(ListModificationType.Added, bucket);

			CheckIntegrity();
		}

		protected void InsertBucketToList(ObjectBucket bucket, OrderIdHolder orderId)
		{
			if (ContainsInternal(bucket.ObjectKey))
			{
				throw (ThrowingPolicy.Apply(new Exception("Key is already in the list")));
			}

			CheckAndAddToSnapshot();

			// always use given orderId
			bucket.OrderID = orderId;

			int index = m_listHolder.GetIndexOfOrderID(bucket.OrderID.OrderId);
			// GetIndexOfOrderID can return Count or more when the new id sorts after every
			// existing one. The bucket is then appended instead of inserted.
			if (index >= m_listHolder.Count)
			{
				m_listHolder.Add(bucket);
			}
			else
			{
				m_listHolder.Insert(index, bucket);
			}

			OnAddBucket(bucket);
			CheckIntegrity();
		}

		protected virtual bool CheckIntegrityInternal()
		{
			return (true);
		}
		protected void CheckIntegrity()
		{
			if (CheckIntegrityInternal())
			{
				m_listHolder.CheckIntegrity();
			}
		}

		protected int AddBucket(ObjectBucket bucket)
		{
			CheckStateAndLoad();

			AddBucketToList(bucket, true);

			int index = m_listHolder.Count - 1;

			NotifyOnModified(ListModificationType.Added, bucket);

			CheckIntegrity();

			return (index);
		}

		protected object GetObjectAtIndex(int index)
		{
			CheckStateAndLoad();
			return (m_listHolder[index].GetObject());
		}

		protected ObjectBucket GetBucketByKey(ObjectKey key)
		{
			if (m_listHolder.Contains(key))
			{
				return m_listHolder[key];
			}
			return null;
		}
		internal ObjectBucket GetBucket(ObjectKey key)
		{
			return GetBucketByKey(key);
		}
		internal void Repair()
		{
			//  Forming NU:1 from 1:1 when not applied in DP.
			if (Relation.IsRelatedCarinalityOne && Count > 1)
			{
				// leave 1 instance
				for (int pos = (Count - 1); pos > 0; pos--)
				{
					RemoveAt(pos);
				}
			}
		}


		/// <summary>
		/// Add the list to the snapshot, if a tran with a snapshot is in place
		/// </summary>
		internal void CheckAndAddToSnapshot()
		{
			var snapshotContainerForTransaction = Instance.ObjectSpace.CurrentDynamicTransactionSnapshot;
			if (snapshotContainerForTransaction != null)
			{
				Instance.Snapshot instanceSnapshot = snapshotContainerForTransaction.AddAndGet(Instance);
				// Unnamed instances get no snapshot, so their list changes cannot be undone.
				if (instanceSnapshot != null) // for unnamed instances, return null for now
				{
					instanceSnapshot.AddRelationList(this);
				}
			}
		}

		/// <summary>
		/// Add the list to the snapshot, if a tran with a snapshot is in place
		/// </summary>
		internal void CheckAndAddToSnapshot(object originalList)
		{
			var snapshotContainerForTransaction = Instance.ObjectSpace.CurrentDynamicTransactionSnapshot;
			if (snapshotContainerForTransaction != null)
			{
				// Unlike the overload above, this assumes the instance already has a snapshot in
				// the container.
				snapshotContainerForTransaction.Get(Instance).AddRelationList(this, originalList);
			}
		}

		/// <summary>
		/// access to removed items
		/// </summary>
		public IEnumerable<ObjectBucket> GetRemoved()
		{
			return (m_listHolder.GetRemoved());
		}

		/// <summary>
		/// access to implicitly removed items
		/// </summary>
		public IEnumerable<ObjectBucket> GetRemovedImplicit()
		{
			return (m_listHolder.GetRemovedImplicit());
		}

		internal void RevoveReferencesTo(string instanceIdPrefix)
		{
			List<ObjectKeyInternal> keys = new List<ObjectKeyInternal>();
			foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
			{
				if (bucket.ObjectKey.InstanceIdMatchesPrefix(instanceIdPrefix))
				{
					keys.Add(bucket.ObjectKey);
				}
			}
			foreach (ObjectKeyInternal key in keys)
			{
				m_listHolder.RemoveDoNotMarkModified(key);
			}
		}


		/// <summary>
		/// enumerates over the removed buckets that were persisted in the repository
		/// </summary>
		public IEnumerable<ObjectBucket> GetPoolOfRemovedPersistedInRepository()
		{
			return (m_listHolder.GetPoolOfRemovedPersistedInRepository());
		}

		protected virtual IEnumerable<ObjectBucket> GetBucketInNamedObjectCache()
		{
			yield break;
		}

		public IEnumerable<ObjectBucket> GetLoaded()
		{
			List<ObjectBucket> buckets = new List<ObjectBucket>();
			foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
			{
				if (ObjectSpace.IsObjectLoaded(bucket.ObjectKey))
				{
					buckets.Add(bucket);
				}
			}
			return buckets;
		}


		/// <summary>
		/// ignores the load - used internally only
		/// </summary>
		public bool ContainsInternal(ObjectKey key)
		{
			return (m_listHolder.Contains(key));
		}


		/// <summary>
		/// ignores the load - used internally only
		/// </summary>
		public int CountInternal
		{
			get
			{
				return (m_listHolder.Count);
			}
		}

		public bool ContainsUnresolvedReferences
		{
			get
			{
				CheckStateAndLoad();
				return (m_listHolder.ContainsUnresolved);
			}
		}

		public List<string> AdditionalUnresolvedMessages
		{
			get
			{
				CheckStateAndLoad();
				return m_listHolder.AdditionalUnresolvedMessages;
			}
		}

		/// <summary>
		/// returns index of a bucket in the inner list
		/// The index can late chage!
		/// The method does not need the bucket to be loaded.
		/// </summary>
		public int IndexOfValue(ObjectBucket value)
		{
			CheckStateAndLoad();
			return (m_listHolder.IndexOfValue(value));
		}


		/// <summary>
		/// Remove a value from the list by its index (position) from the inner list
		/// </summary>
		/// <param name="index">Position of the object</param>
		public void RemoveAt(int index)
		{
			CheckAndAddToSnapshot();
			CheckStateAndLoad();
			// An index out of range fails here, before anything is recorded as removed.
			ObjectBucket bucket = m_listHolder[index];
			ObjectKeyInternal key = bucket.ObjectKey;

			m_listHolder.AddInRemoved(bucket); //! has to be called  before Remove(key);
			m_listHolder.Remove(key);

			OnRemoveBucketInternal(bucket);

			NotifyOnModified(ListModificationType.Removed, bucket);

			CheckIntegrity();
		}

		protected virtual bool IsCardinalityOne
		{
			get
			{
				return (false);
			}
		}


		/// <summary>
		/// complex algorithm for now, but hopefully it wont go back to db
		/// </summary>
		public void CheckStateAndLoad()
		{
			// Enumerable-only lists ignore m_isLoaded and re-query storage on every call. New
			// links from storage are added. Keys still marked persisting that storage no longer
			// returns are dropped, so the list mirrors the repository each time.
			if (m_isOnlyAccessedAsEnumerable)
			{
				// Load all existing, remove nonexisting.
				// Find loaded in db.
				if (Instance.IsPersistedInRepository)
				{
					// The keys are gathered first, because removing inside the GetBuckets walk
					// would make it throw.
					HashSet<ObjectKey> notSyncedKeys = new HashSet<ObjectKey>();
					foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
					{
						if (bucket.ObjectKey.IsPersisting)
						{
							notSyncedKeys.Add(bucket.ObjectKey);
						}
					}
					foreach (ObjectBucketInternal hb in Instance.LoadRelationships(Relation.DirectedRelationship, false))
					{
						if (!ContainsInternal(hb.ObjectKeyInternal))
						{
							// false: buckets read from storage are not put into the undo snapshot
							// as changes.
							AddBucketToList(new ObjectBucket(hb, this), false);
						}
						else
						{
							notSyncedKeys.Remove(hb.ObjectKeyInternal);
						}
					}
					// reduce to the existing.
					foreach (ObjectKey key in notSyncedKeys)
					{
						m_listHolder.Remove(key);
					}
				}
			}
			else
			{
				if (m_isLoaded)
				{
					return;
				}
				IEnumerable<ObjectBucketInternal> relInstances = Instance.LoadRelationships(Relation.DirectedRelationship, false);
				// The instance Data could change - lets check)
				CheckAndAddToSnapshot();
				foreach (ObjectBucketInternal hb in relInstances)
				{
					if (!ContainsInternal(hb.ObjectKeyInternal))
					{
						// For a cardinality-one list, only the first new related instance from
						// storage is kept. Any further ones are skipped.
						if (IsCardinalityOne && CountInternal != 0)
						{
							break;
						}
						ObjectBucket bucket = new ObjectBucket(hb, this);
						AddBucketToList(bucket, false);
					}
				}
				// IsLoaded is set only after all buckets are added. PurgeAllPersisted sets it back
				// to false so the next access reloads.
				IsLoaded = true;
				CheckIntegrity();
			}
		}


		/// <summary>
		/// Remove a value from the list by its key 
		/// the function should not use any outer (C# level) functionality, since it is called from
		/// outside
		/// </summary>
		public void RemoveByKey(ObjectKeyInternal key)
		{
			CheckAndAddToSnapshot();

			ObjectBucket bucket;
			if (m_listHolder.TryGetValue(key, out bucket))
			{
				m_listHolder.Remove(key);
				OnRemoveBucketInternal(bucket);
			}
			CheckIntegrity();
		}


		/// <summary>
		/// remove all entries that are persisted from the list
		/// </summary>
		public void PurgeAllPersisted()
		{
			CheckAndAddToSnapshot();

			List<ObjectBucket> tempList = new List<ObjectBucket>();
			foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
			{
				if (bucket.IsPersitedInRepository)
				{
					tempList.Add(bucket);
				}
			}
			// Removal runs over the copy, because removing during GetBuckets would throw.
			foreach (ObjectBucket bucket in tempList) // intentionally a copy
			{
				m_listHolder.Remove(bucket.ObjectKey);
				OnRemoveBucketInternal(bucket);
			}
			IsLoaded = false;
			CheckIntegrity();
		}

		public void MarkAsPersistedInRepository(ObjectKeyInternal ecKey)
		{
			ObjectBucket relatedKey;
			if (m_listHolder.TryGetValue(ecKey, out relatedKey))
			{
				relatedKey.IsPersitedInRepository = true;
			}
		}
		public void RemoveFromPoolOfPersistedInRepository(ObjectKeyInternal ecKey)
		{
			m_listHolder.RemoveFromPoolOfPersistedInRepository(ecKey);
		}

		public void MarkAsInChangeSetAsAddedOrModified(ObjectKeyInternal ecKey)
		{
			ObjectBucket relatedKey;
			if (m_listHolder.TryGetValue(ecKey, out relatedKey))
			{
				relatedKey.IsInChangeSetAsAddedOrModifed = true;
			}
		}

		/// <summary>
		/// Gets inner bucket at index
		/// </summary>
		/// <param name="index"></param>
		/// <returns></returns>
		public ObjectBucket GetBucketAt(int index)
		{
			return m_listHolder[index];
		}


		public void ReplaceKey(ObjectKeyInternal oldKey, ObjectKeyInternal newKey, IECRelationshipInstance relInstance)
		{
			CheckAndAddToSnapshot();
			m_listHolder.ReplaceKey(oldKey, newKey, relInstance);
			CheckIntegrity();
		}

		public void SetOrderIDOfKey(ObjectKeyInternal key, OrderIdHolder orderID)
		{
			ObjectBucket oldValue;
			if (m_listHolder.TryGetValue(key, out oldValue))
			{
				oldValue.OrderID = orderID;
			}
		}


		/// <summary>
		/// clears the removed list
		/// </summary>
		public void ClearRemoved()
		{
			m_listHolder.ClearRemoved();
		}

		protected void Remove(object value)
		{
			CheckAndAddToSnapshot();
			CheckStateAndLoad();

			// The key is resolved from the object. The bucket may be null if the value is not in
			// the list.
			ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(value, ObjectSpace, true);
			ObjectBucket bucketToRemove = GetBucketByKey(ecKey);
			m_listHolder.AddInRemoved(bucketToRemove); //! has to be called  before Remove(key);
			m_listHolder.Remove(ecKey);

			// for ObjectList instance we also handle the miniSize cache here    
			OnRemoveBucketInternal(bucketToRemove);

			NotifyOnModified(ListModificationType.Removed, bucketToRemove);
			CheckIntegrity();
		}

		protected void NotifyOnModified(ListModificationType type, ObjectBucket bucket)
		{
			// Because of this check, unresolved buckets never reach OnModified.
			if (bucket.IsUnresolved)
			{
				return;
			}

			// Unresolved buckets raise no events and do not touch the other side.
			ListModifedEventArgs eventInfo = OnModified(type, bucket);
			BaseObjectList opposite = this;
			// The other end is found through the inverse relationship. It is null when that side
			// is not held in memory, and then nothing is synchronized.
			BaseObjectList other = ObjectSpace.GetOtherSideOnModification(eventInfo.ObjectKey, eventInfo.Relation.ConstructInverse());
			// inverse could be null
			if (other != null)
			{
				// special scenario -
				// model/mapping has linked array (non model less inverse
				// relationship and we want to add items to that array. Currently this special
				// scenario is handling by Link class and only if the model/mapping has a ModelLess
				// relationship loading those items. 
				// So we need handle this by forcing b-side to load the relationship (i.e. 
				// the other side should be informed of b-side changes, loaded or not)
				if (!other.IsOnlyAccessedAsEnumerable)
				{
					// The other side is loaded before the change is applied. Otherwise the later
					// load would skip the key, or the change would be lost when the list is
					// reloaded.
					other.CheckStateAndLoad();
				}

				// The other side receives this owner's key, not the bucket's key. It adds or
				// removes the link back to this instance.
				other.SynchronizeWithOtherEndModification(eventInfo.ListModificationType, opposite.Instance.ObjectKey);
			}

		}
		#region IManagedRelationship membere
		StrengthType IManagedRelationship.StrengthType
		{
			get { return Relation.DirectedRelationship.RelationshipClass.Strength; }
		}
		public RelatedInstanceDirection StrengthDirection
		{
			get { return Relation.DirectedRelationship.RelationshipClass.StrengthDirection; }
		}
		RelatedInstanceDirection IManagedRelationship.RelationDirection
		{
			get { return Relation.DirectedRelationship.RelatedDirection; }
		}
		bool IManagedRelationship.ReverseDefaultDeepCopyProcessing
		{
			get { return ECHelpers.ReverseDefaultDeepCopyProcessing(Relation.DirectedRelationship);	}
		}

		string IManagedRelationship.RelationName
		{
			get
			{
				return Relation.DirectedRelationship.RelationshipClass.Name;
			}
		}
		#endregion IManagedRelationship membere

		protected bool Contains(object value)
		{
			CheckStateAndLoad();
			ObjectKey key = ObjectKeyInternal.GetKey(value, ObjectSpace, true);

			return ContainsInternal(key);
		}


		protected virtual void Clear()
		{
			CheckAndAddToSnapshot();
			CheckStateAndLoad();

			foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
			{
				// Each bucket is recorded and announced before the inner list is emptied.
				// Notification leaves the inner list unchanged, so the walk does not throw.
				m_listHolder.AddInRemoved(bucket); //! has to be called  before Clear());
				NotifyOnModified(ListModificationType.Removed, bucket);
			}

			m_listHolder.Clear();

			OnClearList();
			CheckIntegrity();
		}

		protected int IndexOf(object value)
		{
			CheckStateAndLoad();

			return (m_listHolder.IndexOfKey(ObjectKeyInternal.GetKey(value, ObjectSpace, true)));
		}


		protected int IndexOfKey(ObjectKey key)
		{
			CheckStateAndLoad();

			return (m_listHolder.IndexOfKey(key));
		}

		#region ICollection support
		public int Count
		{
			get
			{
				CheckStateAndLoad();
				return (m_listHolder.Count);
			}
		}
		bool ICollection.IsSynchronized
		{
			get
			{
				return (false);
			}
		}
		int ICollection.Count
		{
			get
			{
				return (Count);
			}
		}
		void ICollection.CopyTo(Array array, int index)
		{
			CheckStateAndLoad();
			foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
			{
				// Unlike the enumerator, this copies every bucket's object, including unresolved
				// and null ones. The array must have room for Count items from index on.
				array.SetValue(bucket.GetObject(), index++);
			}
		}
		object ICollection.SyncRoot
		{
			get
			{
				return (this);
			}
		}
		IEnumerator IEnumerable.GetEnumerator()
		{
			CheckStateAndLoad();
			foreach (ObjectBucket bucket in m_listHolder.GetBuckets())
			{
				// we do not yield unresolved objects
				if (!bucket.IsUnresolved)
				{
					// it is important  not to interfere with the avail cache yet
					object relatedObject = bucket.GetObject();
					if (relatedObject != null) // could be null in case of a missing, but allowed link inside a relationship
					{
						yield return (relatedObject);
					}
				}
			}
		}


		public IEnumerator<ObjectBucket> GetBucketEnumerator()
		{
			CheckStateAndLoad();
			return GetLoadBucketEnumerator();
		}

		public IEnumerable<ObjectBucket> GetBuckets()
		{
			IEnumerator<ObjectBucket> en = GetBucketEnumerator();
			while (en.MoveNext())
			{
				yield return en.Current;
			}
		}
		public IEnumerator<ObjectBucket> GetLoadBucketEnumerator()
		{
			return m_listHolder.GetBuckets().GetEnumerator();
		}

		public object this[int index]
		{
			get
			{
				return GetObjectAtIndex(index);
			}
			protected set
			{
				CheckStateAndLoad();

				ObjectBucket bucket = GetBucketAt(index);
				ObjectKeyInternal oldKey = bucket.ObjectKey;

				// Null is rejected only after the index is checked. A bad index fails first.
				if (value == null)
				{
					throw (ThrowingPolicy.Apply(new Exception("Member of list cannot be null.")));
				}
				ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(value, ObjectSpace, true);
				// if not equal, replace 
				if (!oldKey.Equals(ecKey))
				{
					ObjectBucket temp = new ObjectBucket(ecKey, this, false);
					ObjectSpace.CheckAndStartTracking(value); // check is it the case here
					RemoveByKey(oldKey);
					AddBucketToList(temp, true);

					// The old bucket is recorded as removed after the swap. Both changes are then
					// announced, removal before addition.
					m_listHolder.AddInRemoved(bucket);
					NotifyOnModified(ListModificationType.Removed, bucket);
					NotifyOnModified(ListModificationType.Added, temp);

				}
				CheckIntegrity();
			}
		}
		#endregion

		private bool IsDirty
		{
			get
			{
				return this.Instance.IsListDirty(Relation.DirectedRelationship);
			}
		}
		#region Undo support
		private void RestoreFromSnapshot(List<ObjectBucket.ObjectBucketSnapshot> list, List<ObjectBucket.ObjectBucketSnapshot> listRemoved, List<ObjectBucket.ObjectBucketSnapshot> listRemovedImplicit, List<ObjectBucket.ObjectBucketSnapshot> listRemovedInPool, List<ObjectBucket.ObjectBucketSnapshot> listInInnerCache, bool isLoaded, bool isDirty)
		{
			IsLoaded = isLoaded;
			m_listHolder.Reset(this, list, listRemoved, listRemovedImplicit, listRemovedInPool, isDirty);
			ResetInternalLists(listInInnerCache);
			CheckIntegrity();
		}

		internal void ClearHolder()
		{
			m_listHolder.Erase();
		}

		protected virtual void ResetInternalLists(List<ObjectBucket.ObjectBucketSnapshot> listInInnerCache)
		{
		}


		internal abstract class Snapshot
		{
			protected Snapshot()
			{
			}
			public abstract void Restore(BaseObjectList list);
		}

		internal class ManagedListSnapShot : Snapshot
		{
			public ManagedListSnapShot(BaseObjectList list)
			{
				// First determine whether dirty
				m_isDirty = list.IsDirty;
				list.CheckIntegrity();
				m_isLoaded = list.IsLoaded;
				m_list = new List<ObjectBucket.ObjectBucketSnapshot>();
				// The raw enumerator is used so taking a snapshot never loads from storage.
				// Together with m_isLoaded, it captures exactly the in-memory state.
				IEnumerator<ObjectBucket> iter = list.GetLoadBucketEnumerator();
				while (iter.MoveNext())
				{
					m_list.Add(new ObjectBucket.ObjectBucketSnapshot(iter.Current));
				}
				m_listRemoved = new List<ObjectBucket.ObjectBucketSnapshot>();
				foreach (ObjectBucket bucket in list.GetRemoved())
				{
					m_listRemoved.Add(new ObjectBucket.ObjectBucketSnapshot(bucket));
				}
				m_listRemovedImplicit = new List<ObjectBucket.ObjectBucketSnapshot>();
				foreach (ObjectBucket bucket in list.GetRemovedImplicit())
				{
					m_listRemovedImplicit.Add(new ObjectBucket.ObjectBucketSnapshot(bucket));
				}
				m_poolOfRemovedPersistedInRepository = new List<ObjectBucket.ObjectBucketSnapshot>();
				foreach (ObjectBucket bucket in list.GetPoolOfRemovedPersistedInRepository())
				{
					m_poolOfRemovedPersistedInRepository.Add(new ObjectBucket.ObjectBucketSnapshot(bucket));
				}
				m_nameObjectCache = new List<ObjectBucket.ObjectBucketSnapshot>();
				foreach (ObjectBucket bucket in list.GetBucketInNamedObjectCache())
				{
					m_nameObjectCache.Add(new ObjectBucket.ObjectBucketSnapshot(bucket));
				}
			}
			public override void Restore(BaseObjectList list)
			{
				// Set the state from the snapshot
				list.RestoreFromSnapshot(m_list, m_listRemoved, m_listRemovedImplicit, m_poolOfRemovedPersistedInRepository, m_nameObjectCache, m_isLoaded, m_isDirty);
			}
			private List<ObjectBucket.ObjectBucketSnapshot> m_list;
			private List<ObjectBucket.ObjectBucketSnapshot> m_listRemoved;
			private List<ObjectBucket.ObjectBucketSnapshot> m_listRemovedImplicit;
			private List<ObjectBucket.ObjectBucketSnapshot> m_poolOfRemovedPersistedInRepository;
			private List<ObjectBucket.ObjectBucketSnapshot> m_nameObjectCache;
			private bool m_isLoaded;
			private bool m_isDirty;

		}


		internal class UnManagedListSnapShot : Snapshot
		{
			private object m_originalList;
			public UnManagedListSnapShot(object originalList)
			{
				m_originalList = originalList;
			}
			public override void Restore(BaseObjectList list)
			{
				// Only lightweight classes can take the list back. For other classes, Restore
				// leaves the object unchanged.
				ModelLightweightClass lightweightClass = list.Instance.ECClass as ModelLightweightClass;
				DirectedRelationshipDescriptor relationInfo = list.Relation;
				object clrObject = list.Instance.CLRObject;
				if (lightweightClass != null)
				{
					lightweightClass.SetList(clrObject, m_originalList, relationInfo);
				}
			}
		}
		#endregion Undo support


		#region ListContainer
		/// <summary>
		/// Container for all non-specific logic fo the ObjectList and ObjectRelatedList
		/// This inner class will encapsulate the key specific list management for 
		/// the ObjectList and ObjectRelatedList
		/// </summary>
		private class ListDataHolder
		{
			#region private variables

			// inner list - contains keys and objects of the list.
			private ObjectBucketCollection m_list;

			// objects of the list which are removed from the list, but not deleted yet,
			// as we do not know when it will be deleted for sure (save of the object)
			// list objects have a link to the "main" list since these are in fact the same object
			private ObjectBucketCollection m_removed;
			// objects of the list which are removed from the list as a result of removal 
			// of some other instance e.g. of the model that forms the 1:NU relationship
			// e.g. if we delete a model from a mapping its classes has to be removed as well
			// this is a general scenario that could involve different kind of relationships/scenarios
			// all our scenarios are excluded (by assert below), could be a valid case in generic implementation
			// Ideal candidate is Project/GridModel/GridHolders relationship.
			private ObjectBucketCollection m_removedImplicit;

			/// <summary>
			/// Set by every change to m_list except Erase and RemoveDoNotMarkModified. GetBuckets
			/// uses it to detect changes during iteration.
			/// </summary>
			private bool m_modified;

			/// <summary>
			/// flag signifies that m_removed List was modified even though the count did not change!
			/// </summary>
			private bool m_removedListModified;


			/// <summary>
			/// pool for of removed properties that were persisted
			/// This must be very unique container since it is using a relaxed key copare. 
			/// Can contain possibly more than 1
			/// </summary>
			protected Dictionary<ObjectKey, ObjectBucket> m_poolOfRemovedPersistedInRepository = null;

			private DirectedRelationshipDescriptor m_relation;

			private Instance m_instance;
			// Cache for unresolved instances of this specific list. While the instance itself is unresolved.
			ObjectBucketCollection m_unresolved;
			#endregion
			private int m_expectedSize = 8;

			#region Constructor / Destructor

			/// <summary>
			/// constructor
			/// </summary>
			/// <param name="instance"> the instance that contains this list</param>
			/// <param name="relation"></param>
			/// <param name="expectedSize"> expected number of items in the list</param>
			public ListDataHolder(Instance instance, DirectedRelationshipDescriptor relation, int expectedSize)
			{
				m_expectedSize = expectedSize;
				m_list = new ObjectBucketCollection(expectedSize);
				m_instance = instance;
				m_relation = relation;
			}

			#endregion Constructor / Destructor

			#region Public Properties

			public Instance Instance
			{
				get
				{
					return m_instance;
				}
			}

			public int ExpectedSize
			{
				get
				{
					return m_expectedSize;
				}
			}
			public ObjectSpace ObjectSpace
			{
				get
				{
					return (m_instance.ObjectSpace);
				}
			}

			/// <summary>
			/// Ec info about the list
			/// </summary>
			public DirectedRelationshipDescriptor Relation
			{
				get
				{
					return (m_relation);
				}
			}
			#endregion
			#region Common Private Operations

			private void AddUnresolved(ObjectBucket bck)
			{
				if (bck.IsUnresolved)
				{
					if (m_unresolved == null)
					{
						m_unresolved = new ObjectBucketCollection(ExpectedSize);
					}
					m_unresolved.Add(bck);
					// The owner is told that this relationship holds unresolved links.
					// ClearRemoved tells it again when the last one goes.
					this.Instance.AddInUnresolvedRelationships(m_relation.DirectedRelationship);
				}
			}
			private void CheckOnAdd(ObjectBucket bck)
			{
				// We could add a bucket that was once deleted
				CheckAndRemoveFromRemoved(bck);
				// Only buckets not yet in the repository mark the relationship dirty on add.
				if (!bck.IsPersitedInRepository)
				{
					MarkAsDirty();
				}
				AddUnresolved(bck);
				m_modified = true;
			}
			#endregion

			/// <summary>
			/// returns true if it has unresolved references
			/// </summary>
			public bool ContainsUnresolved
			{
				get
				{
					// This holds because the set is nulled, not left empty, when its last bucket
					// is cleared.
					return m_unresolved != null;
				}
			}


			/// <summary>
			/// returns the additional messages of the unresolved references
			/// </summary>
			public List<string> AdditionalUnresolvedMessages
			{
				get
				{
					List<string> result = new List<string>();
					if (m_unresolved != null)
					{
						foreach (ObjectBucket bucket in m_unresolved)
						{
							if (!String.IsNullOrEmpty(bucket.AdditionalUnresolvedMessage))
							{
								result.Add(bucket.AdditionalUnresolvedMessage);
							}
						}
					}
					return result;
				}
			}
			/// <summary>
			/// add/insert into the inner list
			/// </summary>
			/// <param name="index"></param>
			/// <param name="bck"></param>
			public void Add(ObjectBucket bck)
			{
				CheckOnAdd(bck);
				m_list.Add(bck);
			}
			public void Insert(int index, ObjectBucket bck)
			{
				CheckOnAdd(bck);
				m_list.Insert(index, bck);
			}
			/// <summary>
			/// Gets count of elemnt in inner list
			/// </summary>
			public int Count
			{
				get
				{
					return (m_list.Count);
				}
			}

			/// <summary>
			/// returns the object bucket at the index
			/// </summary>
			/// <param name="index"></param>
			/// <returns></returns>
			public ObjectBucket this[int index]
			{
				get
				{
					return (m_list[index]);
				}
			}
			/// <summary>
			/// returns the object bucket for the key
			/// </summary>
			/// <param name="key"></param>
			/// <returns></returns>
			public ObjectBucket this[ObjectKey key]
			{
				get
				{
					return m_list[key];
				}
			}

			/// <summary>
			/// check key availability
			/// </summary>
			/// <param name="key"></param>
			/// <returns></returns>
			public bool Contains(ObjectKey key)
			{
				return m_list.Contains(key);
			}

			/// <summary>
			/// returns index of a bucket
			/// The method does not need the bucket to be loaded.
			/// </summary>
			/// <param name="value"></param>
			/// <returns></returns>
			public int IndexOfValue(ObjectBucket value)
			{
				return m_list.IndexOf(value);
			}
			/// <summary>
			/// clear container
			/// </summary>
			public void Clear()
			{
				m_list.Clear();
				m_modified = true;
			}


			/// <summary>
			/// Erase the inner list witrhout marking as modified
			/// </summary>
			public void Erase()
			{
				// Erase empties only the main list. Removed lists, unresolved entries and the pool
				// stay as they are, and no modification is flagged.
				m_list.Clear();
			}

			/// <summary>
			/// reset the whole list (state already restored) from its snapshot
			/// </summary>
			public void Reset(BaseObjectList owner, List<ObjectBucket.ObjectBucketSnapshot> list, List<ObjectBucket.ObjectBucketSnapshot> listRemoved, List<ObjectBucket.ObjectBucketSnapshot> listRemovedImplicit, List<ObjectBucket.ObjectBucketSnapshot> listRemovedInPool, bool isDirty)
			{
				(m_list).Clear();
				// Unresolved entries and the pool are rebuilt from the snapshot below, so they
				// start empty.
				m_unresolved = null;
				m_poolOfRemovedPersistedInRepository = null;
				if (m_removed != null)
				{
					(m_removed).Clear();
				}
				else
				{
					m_removed = new ObjectBucketCollection(ExpectedSize);
				}
				if (m_removedImplicit != null)
				{
					(m_removedImplicit).Clear();
				}
				else
				{
					m_removedImplicit = new ObjectBucketCollection(ExpectedSize);
				}
				foreach (ObjectBucket.ObjectBucketSnapshot snap in list)
				{
					ObjectBucket bucket = snap.CreateAndSet(owner);
					(m_list).Add(bucket);
					// Unresolved buckets are collected again from the restored list, but not from
					// the removed lists.
					AddUnresolved(bucket);
				}
				foreach (ObjectBucket.ObjectBucketSnapshot snap in listRemoved)
				{
					if (m_removed == null)
					{
						m_removed = new ObjectBucketCollection(ExpectedSize);
					}
					ObjectBucket bucket = snap.CreateAndSet(owner);
					(m_removed).Add(bucket);
				}
				foreach (ObjectBucket.ObjectBucketSnapshot snap in listRemovedImplicit)
				{
					if (m_removedImplicit == null)
					{
						m_removedImplicit = new ObjectBucketCollection(ExpectedSize);
					}
					ObjectBucket bucket = snap.CreateAndSet(owner);
					(m_removedImplicit).Add(bucket);
				}
				foreach (ObjectBucket.ObjectBucketSnapshot snap in listRemovedInPool)
				{
					if (m_poolOfRemovedPersistedInRepository == null)
					{
						this.m_poolOfRemovedPersistedInRepository = new Dictionary<ObjectKey, ObjectBucket>();
					}
					ObjectBucket bucket = snap.CreateAndSet(owner);
					// Dictionary.Add throws if the snapshot holds one key twice.
					this.m_poolOfRemovedPersistedInRepository.Add(bucket.ObjectKey, bucket);
				}
				m_modified = true;
				// Both flags are set, so any iteration still open across an undo throws.
				m_removedListModified = true;
				this.Instance.AddOrRemoveInDirtyRelationships(m_relation.DirectedRelationship, isDirty); // we need to mark as dirty after add...
			}

			public void Remove(ObjectKey key)
			{
				// No removed-list entry is made here. Callers that want the removal saved call
				// AddInRemoved first.
				m_list.Remove(key);
				m_modified = true;
			}

			/// <summary>
			/// remove item from the inner list without marking the list as modified
			/// </summary>
			public void RemoveDoNotMarkModified(ObjectKey key)
			{
				m_list.Remove(key);
			}
			public bool TryGetValue(ObjectKey ecKey, out ObjectBucket bck)
			{
				return m_list.TryGetValue(ecKey, out bck);
			}

			public int IndexOfKey(ObjectKey key)
			{
				return m_list.IndexOfKey(key);
			}

			/// <summary>
			/// clears the removed list and removes all items that is somehow linked( 1:N)
			/// to the passed in one in the removed list
			/// </summary>
			public void ClearRemoved()
			{
				// Implicit removals are dropped outright and never reach the pool.
				m_removedImplicit = null;
				if ((m_removed) == null)
				{
					return;
				}
				foreach (ObjectBucket bucket in m_removed)
				{
					if (m_poolOfRemovedPersistedInRepository == null)
					{
						m_poolOfRemovedPersistedInRepository = new Dictionary<ObjectKey, ObjectBucket>();
					}
					// Only removals already stored in the repository go into the pool. Removals of
					// never-saved links are simply forgotten.
					if (bucket.IsPersitedInRepository && !m_poolOfRemovedPersistedInRepository.ContainsKey(bucket.ObjectKey))
					{
						m_poolOfRemovedPersistedInRepository.Add(bucket.ObjectKey, bucket);
					}
					if ((m_unresolved != null) && m_unresolved.Contains(bucket))
					{
						// The unresolved set is nulled rather than emptied, so ContainsUnresolved
						// turns false and the owner is told.
						if (m_unresolved.Count == 1)
						{
							m_unresolved = null;
							this.Instance.RemoveUnresolvedRelationships(m_relation.DirectedRelationship);
						}
						else
						{
							m_unresolved.Remove(bucket);
						}
					}
				}
				m_removed = null;
				m_removedListModified = true;
				CheckIntegrity();
			}


			/// <summary>
			/// Add item to removed list
			/// </summary>
			/// <param name="bucket"></param>
			public void AddInRemoved(ObjectBucket bucket)
			{
				if (m_removed == null)
				{
					m_removed = new ObjectBucketCollection(ExpectedSize);
				}
				m_removed.Add(bucket);
				m_removedListModified = true;
				// Every explicit removal marks the relationship dirty. CheckIntegrity asserts that
				// this holds while m_removed is non-empty.
				MarkAsDirty();

			}

			public void AddInRemovedImplicit(ObjectBucket bucket)
			{
				if (m_removedImplicit == null)
				{
					m_removedImplicit = new ObjectBucketCollection(ExpectedSize);
				}
				m_removedImplicit.Add(bucket);
			}

			/// <summary>
			/// takes the bucket out of the removed lists, carrying over its persisted state
			/// </summary>
			/// <param name="bucket"></param>
			public void CheckAndRemoveFromRemoved(ObjectBucket bucket)
			{
				ObjectKey key = bucket.ObjectKey;
				bool removed = false;
				ObjectBucket foundBucket;
				if (m_removed != null)
				{
					if (m_removed.TryGetValue(key, out foundBucket))
					{
						// Propagate the values
						bucket.IsPersitedInRepository = foundBucket.IsPersitedInRepository;
						// A bucket re-added from the removed list counts as moved, so its order is
						// saved again.
						bucket.IsOrderModified = true;
						bucket.SetRelationFrom(foundBucket);
						m_removed.Remove(key);
						removed = true;
					}
					// The flag is set whenever m_removed exists, even if the key was not found. So
					// any Add or Insert during an open GetRemoved walk ends that walk with an
					// exception.
					m_removedListModified = true;
				}
				// The pool is checked only when the key was not in m_removed. The bucket found
				// there is taken out, so it is used at most once.
				if (!removed && (m_poolOfRemovedPersistedInRepository != null) && m_poolOfRemovedPersistedInRepository.TryGetValue(bucket.ObjectKey, out foundBucket))
				{
					bucket.IsPersitedInRepository = foundBucket.IsPersitedInRepository;
					// Pooled buckets come back marked data-modified as well, so their data is
					// written again.
					bucket.IsDataModified = true; // I presume that this one was updated as well.
					m_poolOfRemovedPersistedInRepository.Remove(bucket.ObjectKey);
					removed = true;
				}
				// Implicit removals are checked last and only if nothing earlier matched.
				if (!removed && (m_removedImplicit != null) && m_removedImplicit.TryGetValue(key, out foundBucket))
				{
					bucket.IsPersitedInRepository = foundBucket.IsPersitedInRepository;
					bucket.IsOrderModified = true;
					bucket.SetRelationFrom(foundBucket);
					m_removedImplicit.Remove(key);
				}
			}
			public IEnumerable<ObjectBucket> GetPoolOfRemovedPersistedInRepository()
			{
				if (m_poolOfRemovedPersistedInRepository == null)
				{
					yield break;
				}
				else
				{
					foreach (ObjectBucket bucket in m_poolOfRemovedPersistedInRepository.Values)
					{
						yield return bucket;
					}
				}
			}

			/// <summary>
			/// iterator for removed list
			/// </summary>
			/// <returns></returns>
			public IEnumerable<ObjectBucket> GetRemoved()
			{
				if (m_removed != null)
				{
					try
					{
						// The flag is cleared when enumeration starts. AddInRemoved, ClearRemoved
						// and CheckAndRemoveFromRemoved all set it. Any of them called while this
						// walk is open makes the finally block throw when the enumerator is
						// disposed.
						m_removedListModified = false;
						foreach (ObjectBucket bucket in m_removed)
						{
							yield return bucket;
						}
					}
					finally
					{
						if (m_removedListModified)
						{
							throw (ThrowingPolicy.Apply(new InvalidOperationException("Removed List was modified during iteration")));
						}
					}
				}
			}
			public IEnumerable<ObjectBucket> GetRemovedImplicit()
			{
				if (m_removedImplicit != null)
				{
					foreach (ObjectBucket bucket in m_removedImplicit)
					{
						yield return bucket;
					}
				}
			}
			/// <summary>
			/// enumerator
			/// </summary>
			/// <returns></returns>
			public IEnumerable<ObjectBucket> GetBuckets()
			{
				// Resetting m_modified starts a guarded pass. Any Add, Insert, Remove or Clear on
				// this holder sets the flag again. The loop then stops early, and the check below
				// throws. Callers that change the list while walking it must first copy what they
				// need, as PurgeAllPersisted and RevoveReferencesTo do.
				m_modified = false;
				for (int q = 0; (q < m_list.Count) && !m_modified; q++)
				{
					yield return m_list[q];
				}
				// The throw happens only after the loop has ended. A caller that changed the list
				// mid-walk still gets the buckets yielded before the change, and then the
				// exception.
				if (m_modified) // throw at the end of loop
				{
					throw (ThrowingPolicy.Apply(new InvalidOperationException("List was modified during iteration")));
				}
			}
			public void RemoveFromPoolOfPersistedInRepository(ObjectKeyInternal ecKey)
			{
				if (m_poolOfRemovedPersistedInRepository == null)
				{
					return;
				}
				if (m_poolOfRemovedPersistedInRepository.ContainsKey(ecKey))
				{
					m_poolOfRemovedPersistedInRepository.Remove(ecKey);
				}
			}
			public void ReplaceKey(ObjectKeyInternal oldKey, ObjectKeyInternal newKey, IECRelationshipInstance relInstance)
			{
				m_list.ReplaceKey(oldKey, newKey, relInstance);
			}
			public bool CheckIntegrity()
			{
				// The check fails only when removals are pending but the owner's dirty flag is
				// missing.
				if ((m_removed != null) && (m_removed.Count > 0) && !this.Instance.IsListDirty(Relation.DirectedRelationship))
				{
					Debug.Assert(false, "RemovedList is modified - IsDirty should be set in the owner");
					return (false);
				}
				return (true);
			}

			private void MarkAsDirty()
			{
				this.Instance.AddInDirtyRelationships(m_relation.DirectedRelationship);
			}

			private int CompareBucketOrderId(long orderIdResearch, int index)
			{
				// Out-of-range indexes and buckets without an order id compare as equal (0). In
				// the search, this makes them act as a match instead of stopping it.
				if ((index < 0) || (index >= m_list.Count))
				{
					return (0);
				}
				else
				{
					ObjectBucket bucket = m_list[index];
					if (bucket.OrderID != null)
					{
						return orderIdResearch.CompareTo((bucket).OrderID.OrderId);
					}
					else
					{
						return (0);
					}
				}
			}


			/// <summary>
			/// Binary search for the insertion position of orderId, assuming the list is sorted by
			/// order id. Example: with ids 10, 20, 30 and orderId 25, the midpoint 1 (id 20)
			/// compares greater, so smaller becomes 2, and 25 &lt; 30 gives index 2. An empty list
			/// gives 0, and orderId 5 against the same ids also gives 0.
			/// </summary>
			public int GetIndexOfOrderID(long orderId)
			{
				//implementation of devide to 2 algorithm of searching seond smaller then current or equal
				int index = 0;
				long researchedOrdered = orderId;

				int smaller = 0;
				int biger = m_list.Count;
				bool found = false;

				// result
				int mValue = 0;
				int comp = 0;

				while (!found)
				{
					// real devision
					mValue = smaller + (biger - smaller) / 2;
					//checking the special indexes
					if ((mValue == 0) || (mValue == (m_list.Count - 1)))
					{
						comp = this.CompareBucketOrderId(researchedOrdered, mValue);
						if (mValue == 0)
						{
							if (comp > 0) // the smallest one that is grater than all
							{ index = mValue + 1; }
							else
							{ index = mValue; }
						}
						else if (mValue == (m_list.Count - 1))
						{
							if (comp < 0) // if smaller than last insert before 
							{ index = (this.CompareBucketOrderId(researchedOrdered, mValue - 1) < 0) ? (mValue - 1) : mValue; }
							else
							{ index = mValue + 1; }
						}
						found = true;
					}
					else
					{
						comp = this.CompareBucketOrderId(researchedOrdered, mValue);
						if (comp > 0)
						{
							smaller = mValue + 1;
							comp = this.CompareBucketOrderId(researchedOrdered, smaller);
							if (comp < 0)
							{
								index = smaller;
								found = true;
							}
						}
						else // comp <= 0
						{
							biger = mValue - 1;
							comp = this.CompareBucketOrderId(researchedOrdered, biger);
							if (comp > 0)
							{
								index = mValue;
								found = true;
							}
						}
					}

				}
				// The search can compute a negative index, for example 2 - 2 on a one-item list.
				// It is clamped so Insert always gets a valid position.
				if (index < 0)
				{ index = 0; }
				return (index);
			}
		}
		#endregion // ListContainer
	}
	#endregion
}
