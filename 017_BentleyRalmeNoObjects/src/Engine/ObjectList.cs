using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Engine
{

    /// <summary>
    /// Encapsulate all the InstanceIds of related objects. This class is instantiated
    /// with a Relationship class whose "OtherEnd" is keeped.    
    /// </summary>
    internal class ObjectList : BaseObjectList, IList
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ObjectList class.
        /// </summary>
        internal ObjectList(Instance instance, DirectedRelationshipDescriptor relation)
            : base(instance, relation, 8)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ObjectList class with the expected size.
        /// </summary>
        internal ObjectList(Instance instance, DirectedRelationshipDescriptor relation, int expectedSize)
            : base(instance, relation, expectedSize)
        {
        }
        #endregion

        #region Override Methods

        protected override bool IsNamed
        {
            get
            {
                return false;
            }
        }

        protected override bool HasProperties
        {
            get
            {
                return false;
            }
        }

        protected override void OnAddBucket(ObjectBucket bucket)
        {
            //Nothing to do
        }

        protected override void OnRemoveBucket(ObjectBucket bucket)
        {
            //Nothing to do
        }

        protected override void OnClearList()
        {
            //Nothing to do
        }

        protected override ListModifedEventArgs OnModified(ListModificationType type, ObjectBucket bucket)
        {
            return new ListModifedEventArgs(type, this.Relation.DirectedRelationship, bucket.ObjectKey);
        }

        /// <summary>
        /// Duplicate keys are skipped, so adding an object that is already present leaves the list
        /// as it is.
        /// </summary>
        protected override void UpdateInternalForAdd(String nameOfOtherEnd, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // Add the object key. Note: We do not want to
            // store duplicates if adding to an ordered list.
            if (!ContainsInternal(otherEcKey))
            {
                // An order id puts the key at that position; without one the key is added at the
                // end.
                if (orderId != null)
                {
                    InsertKey(orderId, otherEcKey, forSynchronization);
                }
                else
                {
                    AddKey(otherEcKey, forSynchronization, true);
                }
            }
        }

        protected override void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // Add the object key. Note: We do not want to
            // store duplicates if adding to an ordered list.
            if (!ContainsInternal(otherEcKey))
            {
                AddKey(otherEcKey, forSynchronization, true);
            }
        }

        #endregion

        #region Bucket Methods
        /// <summary>
        /// Explicitly adds an object key to the internal list of keys.
        /// For use when the caller must control the actual object key
        /// which is used. This method should not normally be needed.
        /// </summary>
        internal ObjectBucket AddKey(ObjectKeyInternal key, bool persisted, bool addToSnapShot)
        {
            ObjectBucket bck = new ObjectBucket(key, this, persisted);
            this.AddBucketToList(bck, addToSnapShot);
            CheckIntegrity();
            return bck;
        }

        internal ObjectBucket InsertKey(OrderIdHolder orderId, ObjectKeyInternal key, bool persisted)
        {
            ObjectBucket bck = new ObjectBucket(key, this, persisted);
            InsertBucketToList(bck, orderId);
            CheckIntegrity();
            return bck;
        }
        #endregion

        #region AddWithoutNotification
        /// <summary>
        /// Adds the specified value to the bucket without signaling the list modified event.
        /// </summary>
        /// <param name="value">the object to add</param>
        /// <param name="key">the associated ObjectKey</param>
        internal ObjectBucket AddWithoutNotification(object value, ObjectKeyInternal key)
        {
            ObjectBucket cb = AddKey(key, false, false);
            CheckIntegrity();
            return cb;
        }
        #endregion

        #region IList Members
        /// <summary>
        /// Starts tracking the value in the object space before the bucket is added; new buckets
        /// are never marked as persisted.
        /// </summary>
        protected int Add(Object value)
        {
            ObjectBucket cb = new ObjectBucket(this.ObjectSpace.CheckAndStartTracking(value), this, false);
            int retVal = AddBucket(cb);
            CheckIntegrity();
            return retVal;
        }

        protected void Insert(int index, Object value)
        {
            ObjectBucket cb = new ObjectBucket(this.ObjectSpace.CheckAndStartTracking(value), this, false);
            InsertBucketAtIndex(index, cb);
            CheckIntegrity();
        }


        Object IList.this[int index]
        {
            get
            {
                return this[index];
            }
            set
            {
                this[index] = value;
            }
        }

        bool IList.IsReadOnly
        {
            get { return false; }
        }

        void IList.Insert(int index, object value)
        {
            ObjectBucket cb = new ObjectBucket(this.ObjectSpace.CheckAndStartTracking(value), this, false);
            InsertBucketAtIndex(index, cb);
            CheckIntegrity();
        }

        int IList.Add(object value)
        {
            return Add(value);
        }

        bool IList.IsFixedSize
        {
            get { return false; }
        }

        void IList.Remove(object obj)
        {
            Remove(obj);
        }

        bool IList.Contains(object value)
        {
            return Contains(value);
        }

        void IList.Clear()
        {
            Clear();
        }

        int IList.IndexOf(Object value)
        {
            // A value with no id gets a new one from GetKey, so asking for the index of an
            // untracked object also assigns it an id.
            ObjectKey key = ObjectKeyInternal.GetKey(value, this.ObjectSpace, false);
            return IndexOfKey(key);
        }

        #endregion
    }
}
