/*
 * Keeps, for each related object in a relationship list, a ModelRelationshipInfo holding the
 * properties of that association. Public members first call CheckStateAndLoad, then turn the
 * caller's item into a key with ObjectKeyInternal.GetKey. They find its bucket with GetBucketByKey
 * and read or replace the bucket's info. Writes mark the bucket with IsDataModified and call
 * NotifyOnModified, whose event arguments come from OnModified and carry the bucket's key and
 * info. Internal AddKey, InsertKey and ReplaceKeyAndCreateReplacedBucket build buckets from keys
 * with info attached; the UpdateInternalForAdd overrides use them when an association is added by
 * key.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Implementation of IListWithProperties.
    /// </summary>
    internal class ObjectListWithProperties : ObjectList, IListWithProperties
    {
        /// <summary>
        /// Create a list object.
        /// </summary>
        internal ObjectListWithProperties(Instance instance, DirectedRelationshipDescriptor relation)
            : base(instance, relation)
        {
        }

        /// <summary>
        /// Get an enumeration of all model relationships in the list.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ModelRelationshipInfo> GetModelRelationships()
        {
            // Lazy iterator: buckets are only walked as the caller enumerates, and each yielded
            // value is whatever info the bucket holds at that moment.
            IEnumerator<ObjectBucket> enumerator = GetBucketEnumerator();
            while (enumerator.MoveNext())
            {
                yield return enumerator.Current.ModelRelationshipInfo;
            }
        }

        /// <summary>
        /// Shared lookup for the four SetProperty overloads; it returns null when the item has no
        /// bucket in this list.
        /// </summary>
        ObjectBucket GetPropertyBucketForSettingProperty(object item, string nameProperty)
        {
            CheckStateAndLoad();
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(item, ObjectSpace, true);

            ObjectBucket bucket = GetBucketByKey(ecKey);

            if (bucket != null)
            {
                // The bucket is flagged as modified before AddProperty runs, so it stays flagged
                // even when the caller's AddProperty then returns false.
                bucket.IsDataModified = true;
            }
            return bucket;
        }

        /// <summary>
        /// Remove a property from an item by specifying the name.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="nameProperty"></param>
        /// <returns></returns>
        public void RemoveProperty(object item, string nameProperty)
        {
            // An item with no bucket is ignored here: nothing is flagged, changed or notified.
            CheckStateAndLoad();
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(item, ObjectSpace, true);

            ObjectBucket bucket = GetBucketByKey(ecKey);

            if (bucket != null)
            {
                bucket.IsDataModified = true;
                bucket.ModelRelationshipInfo.RemoveProperty(nameProperty);

                // Raised after the removal, so the event arguments from OnModified already carry
                // the reduced property set.
                NotifyOnModified(ListModificationType.Added, bucket);
            }
        }

        /// <summary>
        /// Get a property of an item from association by specifying the name.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="nameProperty"></param>
        /// <returns></returns>
        public object GetProperty(object item, string nameProperty)
        {
            CheckStateAndLoad();
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(item, ObjectSpace, true);

            ObjectBucket bucket = GetBucketByKey(ecKey);

            if (bucket != null)
            {
                return bucket.ModelRelationshipInfo.GetProperty(nameProperty);
            }

            // Reached only when no bucket matches the item's key.
            throw ThrowingPolicy.Apply(new Exception("Item not found."));
        }

        /// <summary>
        /// Get information about the association link of an item.
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public ModelRelationshipInfo GetModelRelationshipFromObject(object item)
        {
            // Two different failures are reported: no bucket for the item, or a bucket whose
            // ModelRelationshipInfo is null.
            CheckStateAndLoad();
            ModelRelationshipInfo legacyInfo = null;

            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(item, ObjectSpace, true);

            ObjectBucket bucket = GetBucketByKey(ecKey);

            if (bucket != null)
            {
                legacyInfo = bucket.ModelRelationshipInfo;
            }
            else
            {
                throw ThrowingPolicy.Apply(new Exception("Item not found."));
            }

            if (legacyInfo == null)
            {
                throw ThrowingPolicy.Apply(new Exception("Property information not found."));
            }

            return legacyInfo;
        }

        /// <summary>
        /// Set model relationship properties for an item.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="modelRelationshipInfo"></param>
        public void SetProperties(object item, ModelRelationshipInfo modelRelationshipInfo)
        {
            // Checked before CheckStateAndLoad, so a null argument fails without loading the list.
            if (null == modelRelationshipInfo)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("modelRelationshipInfo"));
            }

            CheckStateAndLoad();
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(item, ObjectSpace, true);

            ObjectBucket bucket = GetBucketByKey(ecKey);

            // The key lookup alone is not enough: the bucket's object must be the very same
            // instance as item, because == on object compares references. Another instance with an
            // equal key throws "Item not found".
            if (bucket != null && bucket.GetObject() == item)
            {
                bucket.IsDataModified = true;
                // The caller's instance is stored as given, so later changes to it show up through
                // this bucket.
                bucket.ModelRelationshipInfo = modelRelationshipInfo;

                NotifyOnModified(ListModificationType.Added, bucket);
            }
            else
            {
                throw ThrowingPolicy.Apply(new Exception("Item not found."));
            }
        }

        /// <summary>
        /// persisted is passed to the new bucket, and addToSnapShot is passed on to
        /// AddBucketToList.
        /// </summary>
        internal ObjectBucket AddKey(ObjectKeyInternal key, ModelRelationshipInfo modelRelationshipInfo, bool persisted, bool addToSnapShot)
        {
            if (null == modelRelationshipInfo)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("modelRelationshipInfo"));
            }

            ObjectBucket bucket = new ObjectBucket(key, this, persisted);
            bucket.ModelRelationshipInfo = modelRelationshipInfo;

            // Appends at the end; InsertKey is the ordered counterpart.
            AddBucketToList(bucket, addToSnapShot);
            return bucket;
        }

        internal ObjectBucket InsertKey(OrderIdHolder orderId, ObjectKeyInternal key, ModelRelationshipInfo modelRelationshipInfo, bool persisted)
        {
            if (null == modelRelationshipInfo)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("modelRelationshipInfo"));
            }

            ObjectBucket bucket = new ObjectBucket(key, this, persisted);
            bucket.ModelRelationshipInfo = modelRelationshipInfo;

            // orderId decides the position, so callers with an order id keep the stored ordering
            // rather than appending.
            InsertBucketToList(bucket, orderId);
            return bucket;
        }

        /// <summary>
        /// Builds a fresh bucket with info attached and lets ReplaceOrCreateBucketForHolder swap it
        /// in for the current one; used by the single-object holder subclass.
        /// </summary>
        protected void ReplaceKeyAndCreateReplacedBucket(ObjectKeyInternal ecKey, ModelRelationshipInfo modelRelationshipInfo, bool persisted)
        {
            if (null == modelRelationshipInfo)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("modelRelationshipInfo"));
            }

            ObjectBucket bucket = new ObjectBucket(ecKey, this, persisted);
            bucket.ModelRelationshipInfo = modelRelationshipInfo;

            ReplaceOrCreateBucketForHolder(bucket, persisted);
        }

        /// <summary>
        /// Same as the overload above but attaches no ModelRelationshipInfo to the new bucket.
        /// </summary>
        protected void ReplaceKeyAndCreateReplacedBucket(ObjectKeyInternal ecKey, bool persisted)
        {
            ObjectBucket bucket = new ObjectBucket(ecKey, this, persisted);

            ReplaceOrCreateBucketForHolder(bucket, persisted);
        }

        internal ObjectBucket AddWithoutNotification(object value, ModelRelationshipInfo modelRelationshipInfo, ObjectKeyInternal key)
        {
            if (null == modelRelationshipInfo)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("modelRelationshipInfo"));
            }

            // Both flags are false: the bucket is created as not persisted and AddBucketToList is
            // told not to add it to the snapshot.
            return AddKey(key, modelRelationshipInfo, false, false);
        }

        /// <summary>
        /// Always true here, which tells the base list that its buckets carry association
        /// properties.
        /// </summary>
        protected override bool HasProperties
        {
            get
            {
                return true;
            }
        }

        internal void UpdateModelRelationshipByKey(ObjectKey key, ModelRelationshipInfo modelRelationshipInfo)
        {
            if (null == modelRelationshipInfo)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("modelRelationshipInfo"));
            }

            ObjectBucket bucket = GetBucketByKey(key);

            // The existing bucket must already hold non-null info. A key whose bucket has null
            // info throws the same "Item not found" as a missing key.
            if (bucket != null && bucket.ModelRelationshipInfo != null)
            {
                bucket.ModelRelationshipInfo = modelRelationshipInfo;
            }
            else
            {
                throw ThrowingPolicy.Apply(new Exception("Item not found."));
            }
        }

        /// <summary>
        /// Unlike the base event, the arguments include the bucket's ModelRelationshipInfo so
        /// listeners can see the association properties.
        /// </summary>
        protected override ListModifedEventArgs OnModified(ListModificationType type, ObjectBucket bucket)
        {
            return new ListModifedEventArgs(type, Relation.DirectedRelationship, bucket.ObjectKey, bucket.ModelRelationshipInfo);
        }

        protected override void UpdateInternalForAdd(string nameOfOtherEnd, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // A new key is inserted at orderId when one is given, otherwise appended with
            // addToSnapShot true. For a key already present, the info is only replaced when the
            // new value is non-null.
            if (!ContainsInternal(otherEcKey))
            {
                if (orderId != null)
                {
                    InsertKey(orderId, otherEcKey, modelRelationshipInfo, forSynchronization);
                }
                else
                {
                    AddKey(otherEcKey, modelRelationshipInfo, forSynchronization, true);
                }
            }
            else
            {
                // A null info leaves the existing bucket untouched. A non-null one goes through
                // UpdateModelRelationshipByKey, which throws if the existing bucket's info is
                // null.
                if (modelRelationshipInfo != null)
                {
                    UpdateModelRelationshipByKey(otherEcKey, modelRelationshipInfo);
                }
            }
        }

        protected override void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            if (!ContainsInternal(otherEcKey))
            {
                // Keys already present are left as they are; a new key is added with no
                // ModelRelationshipInfo.
                AddKey(otherEcKey, forSynchronization, true);
            }
        }

        /// <summary>
        /// Add an object to the list of objects.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="properties"></param>
        /// <returns></returns>
        public int AddAndSetProperties(object value, ModelRelationshipInfo properties)
        {
            // If properties is null, SetProperties throws after Add has already placed the item in
            // the list.
            int index = Add(value);
            SetProperties(value, properties);
            return index;
        }

        /// <summary>
        /// Insert an object to the list of objects.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        /// <param name="properties"></param>
        /// <returns></returns>
        public void InsertAndSetProperties(int index, object value, ModelRelationshipInfo properties)
        {
            // Insert runs first so that SetProperties can find the new bucket by key and instance.
            Insert(index, value);
            SetProperties(value, properties);
        }

        #region IObjectListWithProperties Members

        /// <summary>
        /// Returns null when GetBucketAt yields no bucket, rather than throwing.
        /// </summary>
        ModelRelationshipInfo IListWithProperties.GetModelRelationshipAt(int index)
        {
            ObjectBucket bucket = GetBucketAt(index);
            if (bucket != null)
            {
                return bucket.ModelRelationshipInfo;
            }

            return null;
        }

        /// <summary>
        /// Read straight through from the relation descriptor the list was built with.
        /// </summary>
        public IECRelationshipClass RelationshipClass
        {
            get
            {
                return Relation.DirectedRelationship.RelationshipClass;
            }
        }

        /// <summary>
        /// Set an association property of an item in this list by spesifying the name and value of the property.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="nameProperty"></param>
        /// <param name="valueProperty"></param>
        /// <returns></returns>
        bool IListWithProperties.SetProperty(object item, string nameProperty, int valueProperty)
        {
            ObjectBucket bucket = GetPropertyBucketForSettingProperty(item, nameProperty);
            // A false result covers both an item with no bucket and an AddProperty call that
            // returns false. Only a true result raises the notification.
            if (bucket != null && bucket.ModelRelationshipInfo.AddProperty(nameProperty, valueProperty))
            {
                NotifyOnModified(ListModificationType.Added, bucket);
                return true;
            }

            return false;
        }

        bool IListWithProperties.SetProperty(object item, string nameProperty, long valueProperty)
        {
            ObjectBucket bucket = GetPropertyBucketForSettingProperty(item, nameProperty);
            if (bucket != null && bucket.ModelRelationshipInfo.AddProperty(nameProperty, valueProperty))
            {
                NotifyOnModified(ListModificationType.Added, bucket);
                return true;
            }

            return false;
        }

        bool IListWithProperties.SetProperty(object item, string nameProperty, string valueProperty)
        {
            ObjectBucket bucket = GetPropertyBucketForSettingProperty(item, nameProperty);
            if (bucket != null && bucket.ModelRelationshipInfo.AddProperty(nameProperty, valueProperty))
            {
                NotifyOnModified(ListModificationType.Added, bucket);
                return true;
            }

            return false;
        }

        bool IListWithProperties.SetProperty(object item, string nameProperty, double valueProperty)
        {
            ObjectBucket bucket = GetPropertyBucketForSettingProperty(item, nameProperty);
            if (bucket != null && bucket.ModelRelationshipInfo.AddProperty(nameProperty, valueProperty))
            {
                NotifyOnModified(ListModificationType.Added, bucket);
                return true;
            }

            return false;
        }

        IEnumerator<KeyValuePair<object, ModelRelationshipInfo>> IListWithProperties.GetObjectModelRelationshipEnumerator()
        {
            // Pairs each bucket's object with its info in list order; like GetModelRelationships
            // it runs lazily as the caller enumerates.
            IEnumerator<ObjectBucket> enumerator = GetBucketEnumerator();
            while (enumerator.MoveNext())
            {
                yield return new KeyValuePair<object, ModelRelationshipInfo>(enumerator.Current.GetObject(), enumerator.Current.ModelRelationshipInfo);
            }
        }

        #endregion
    }

}
