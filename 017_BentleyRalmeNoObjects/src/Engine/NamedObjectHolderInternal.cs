/*
 * Keeps at most one object in a named relationship list and exposes it through ObjectReference and
 * Name. Both getters return null when the list is empty, return the single entry when there is
 * one, and throw through ThrowingPolicy when there are more. Setting ObjectReference adds,
 * replaces or removes the entry. Name can only be set once an object is stored. The
 * UpdateInternalForAdd overrides build a new bucket and pass it to ReplaceOrCreateBucketForHolder.
 */
#nullable enable
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Holder object for named bentley lists.
    /// </summary>
    internal class NamedObjectHolderInternal : NamedObjectList, INamedObjectHolder
    {
        #region Internal properties.

        /// <summary>
        /// Passed as the name argument to Add whenever ObjectReference stores an object; the Name
        /// setter can later rename it.
        /// </summary>
        private const string InternalNameRelationship = "__INTERNAL__";

        #endregion

        #region Constructors.

        /// <summary>
        /// Base constructor.
        /// </summary>
        /// <param name="instance">Class object context.</param>
        /// <param name="relation">Relationship descriptor for internal relationship.</param>
        internal NamedObjectHolderInternal(Instance instance, DirectedRelationshipDescriptor relation)
            : base(instance, relation)
        {
        }

        #endregion

        #region Properties INamedObjectHolder.

        /// <summary>
        /// Gets or sets an object held in this ObejctHolder.  Null if the stored object does not exist.
        /// </summary>
        public object? ObjectReference
        {
            get
            {
                if (this.Count == 0)
                    return null;
                if (this.Count == 1)
                    return this[0];

                // More than one entry breaks the holder's single-object rule, so the caller gets
                // an exception instead of an arbitrary pick.
                throw ThrowingPolicy.Apply(new Exception("Object holder that contains more than one object."));
            }
            set
            {
                if (this.Count == 1)
                {
                    if (value != null)
                    {
                        // Because the static type is object, == compares references; an identical
                        // instance needs no change.
                        if (this[0]! == value)
                            return;

                        // A different instance may still stand for the same stored object, so its
                        // key from ObjectKeyInternal.GetKey is compared with the current bucket's
                        // key, and a match leaves the holder as it is.
                        var bucket = GetBucketAt(0)!;
                        var key = ObjectKeyInternal.GetKey(value, ObjectSpace, true)!;
                        if (bucket.ObjectKey!.Equals(key))
                            return;
                        // The new object is added while the old entry is still present, and the
                        // add path's bucket replacement keeps the holder at one entry.
                        this.Add(value!, InternalNameRelationship);
                     }
                    else
                        this.Remove(this[0]!);
                }
                else if (this.Count == 0)
                {
                    // When the holder is empty, assigning null does nothing.
                    if (value != null)
                        this.Add(value, InternalNameRelationship);
                }
                else
                    throw ThrowingPolicy.Apply(new Exception("Object holder that contained more than one object."));
            }
        }

        /// <summary>
        /// Gets or sets the name of the object held in this ObjectHolder. Null if this ObjectHolder does not store a reference to an object.
        /// </summary>
        public string? Name
        {
            get
            {
                if (this.Count == 0)
                    return null;
                if (this.Count == 1)
                {
                    var bucket = GetBucketAt(0)!;
                    return bucket.NameOfOtherEnd;
                }

                throw ThrowingPolicy.Apply(new Exception("Object holder that contains more than one object."));
            }
            set
            {
                if (this.Count == 1)
                {
                    var bucket = GetBucketAt(0)!;
                    // Rename is called only when the name actually differs, and it is keyed by the
                    // current name.
                    if (value != bucket.NameOfOtherEnd)
                        this.Rename(bucket.NameOfOtherEnd!, value!);
                }
                else
                    throw ThrowingPolicy.Apply(new Exception("You need to set ObjectReference before the name."));
            }
        }
        #endregion

        #region Event handlers.
        /// <inheritdoc/>
        protected override void OnAddBucket(ObjectBucket bucket)
        {
            // Throws only once CountInternal exceeds one; a count of exactly one passes through to
            // the base handler.
            if (this.CountInternal > 1)
            {
                throw ThrowingPolicy.Apply(new Exception("Object holder cannot contain more than one bucket."));
            }
            base.OnAddBucket(bucket);
        }

        /// <inheritdoc/>
        protected override void UpdateInternalForAdd(string nameOfOtherEnd, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // The model relationship info and order id are not used; only the key, the name and
            // the synchronization flag go into the new bucket.
            this.ReplaceKeyAndCreateReplacedBucket(otherEcKey, nameOfOtherEnd, forSynchronization);
        }

        /// <inheritdoc/>
        protected override void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // Without a name, the new bucket's NameOfOtherEnd is null, so Name reads null
            // afterwards.
            this.ReplaceKeyAndCreateReplacedBucket(otherEcKey, forSynchronization);
        }

        private void ReplaceKeyAndCreateReplacedBucket(ObjectKeyInternal ecKey, string nameOfOtherEnd, bool persisted)
        {
            // The synchronization flag doubles as the bucket's persisted flag.
            ObjectBucket replacedBucket = new ObjectBucket(ecKey, this, persisted, nameOfOtherEnd);
            this.ReplaceOrCreateBucketForHolder(replacedBucket, persisted);
        }

        private void ReplaceKeyAndCreateReplacedBucket(ObjectKeyInternal ecKey, bool persisted)
        {
            ObjectBucket replacedBucket = new ObjectBucket(ecKey, this, persisted, null);
            this.ReplaceOrCreateBucketForHolder(replacedBucket, persisted);
        }

        #endregion
    }
}
