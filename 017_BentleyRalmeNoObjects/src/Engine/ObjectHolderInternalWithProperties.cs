using System;
using Bentley.RalmeNo.Objects.Data;
using Bentley.ECObjects.Instance;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// InternalObjectHolder implementation with properties of associations.
    /// </summary>
    internal class ObjectHolderInternalWithProperties : ObjectListWithProperties, IObjectHolderWithProperties
    {
        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        /// <param name="instance"></param>
        /// <param name="relation"></param>
        internal ObjectHolderInternalWithProperties(Instance instance, DirectedRelationshipDescriptor relation)
            : base(instance, relation)
        {
        }

        /// <summary>
        /// A holder keeps at most one bucket. This throws when CountInternal is already above one,
        /// before the base handling runs.
        /// </summary>
        protected override void OnAddBucket(ObjectBucket bucket)
        {
            if (CountInternal > 1)
            {
                throw ThrowingPolicy.Apply(new Exception("Object holder cannot contain more than one bucket."));
            }

            base.OnAddBucket(bucket);
        }

        protected override void UpdateInternalForAdd(string assocString, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            // Always replaces the current entry instead of adding one, so synchronization keeps
            // the single-link rule.
            ReplaceKeyAndCreateReplacedBucket(otherEcKey, modelRelationshipInfo, forSynchronization);
        }

        protected override void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            ReplaceKeyAndCreateReplacedBucket(otherEcKey, forSynchronization);
        }

        #region IObjectHolderWithProperties Members

        public object ObjectReference
        {
            get
            {
                // Empty gives null and one entry gives that object. More than one breaks the
                // holder rule and throws.
                switch (Count)
                {
                    case 0:
                        return null;
                    case 1:
                        return this[0];
                    default:
                        throw ThrowingPolicy.Apply(new Exception("Object holder that contains more than one object."));
                }
            }
            set
            {
                // Assigning the same object, or another object with the same key, is a no-op. A
                // different object replaces the entry through the indexer. Null removes it.
                if (Count == 1)
                {
                    // To maintain functional compatibility and equivalency, we shouldn't clear
                    // associations unless we are changing the object reference...
                    if (null != value)
                    {
                        // Changing from one object reference to another doesn't
                        // change the association, so clearing associations is
                        // not correct here either.
                        if (this[0] == value) return;

                        // We have to do this check in case the object was only reference by
                        // its ECInstance.
                        ObjectBucket bucket = GetBucketAt(0);
                        // GetKey is called only after the reference check fails, so the common
                        // same-object case skips the key lookup.
                        ObjectKeyInternal key = ObjectKeyInternal.GetKey(value, ObjectSpace, true);

                        if (bucket.ObjectKey.Equals(key)) return;

                        // It's actually changing to a new/different  object, so
                        // we can set it and clear the association.
                        this[0] = value;
                    }
                    else
                    {
                        // Adding a null reference clears the association...
                        RemoveAt(0);
                    }
                }
                else if (Count == 0)
                {
                    // Assigning null to an empty holder does nothing.
                    if (null != value)
                    {
                        Add(value);
                    }
                }
                else
                {
                    throw ThrowingPolicy.Apply(new Exception("Object holder that contained more than one object."));
                }
            }
        }

        public ModelRelationshipInfo ModelRelationshipInfo
        {
            get
            {
                // Follows the same count rules as ObjectReference.
                switch(Count)
                {
                    case 0:
                        return null;
                    case 1:
                        return GetBucketAt(0).ModelRelationshipInfo;
                    default:
                        throw ThrowingPolicy.Apply(new Exception("Object holder that contains more than one object."));
                }
            }
            set
            {
                if (Count == 1)
                {
                    ObjectBucket bucket = GetBucketAt(0);
                    // Reassigning the same info object skips SetProperties, so the bucket is not
                    // marked modified and no notification is raised. Null passes this check only
                    // when the current info is also null. Otherwise it reaches SetProperties and
                    // throws ArgumentNullException.
                    if (!ReferenceEquals(value, bucket.ModelRelationshipInfo))
                    {
                        // Passes the bucket's own object, which satisfies the reference check in
                        // SetProperties.
                        SetProperties(bucket.GetObject(), value);
                    }
                }
                else
                {
                    // Also reached with more than one entry, not only when the holder is empty.
                    throw ThrowingPolicy.Apply(new Exception("You need to set ObjectReference before the name."));
                }
            }
        }

        #endregion
    }
}
