/*
 * Holds the single object at one end of a directed relationship and exposes it as one reference
 * instead of a list. Reads return the first element, or null, empty or false when the holder is
 * empty. The setter adds, replaces or removes that element depending on the current count, and
 * goes through ThrowingPolicy when more than one is present. Name and Info take the related
 * object's key, fetch the inverse relationship list for it, and read the bucket that points back
 * to this instance. Every add from the base class turns into building a new bucket and handing it
 * to ReplaceOrCreateBucketForHolder.
 */
#pragma warning disable CS1591
namespace Bentley.RalmeNo.Objects.Engine
{
    using System ;
    using Bentley.Exceptions ;

    /// <summary>
    /// Defines the <see cref="ObjectHolderInternal" />
    /// </summary>
    internal class ObjectHolderInternal : ObjectList, IObjectHolder
    {
        internal ObjectHolderInternal(Instance instance, DirectedRelationshipDescriptor relation)
         : base(instance, relation, 1)
        {
        }

        /// <summary>
        /// Getter gives null for an empty holder, otherwise element 0.
        /// </summary>
        public object ObjectReference
        {
            get
            {
                if (this.Count == 0)
                {
                    return null ;
                }

                var count = Count ;
                return this[0] ;
            }

            set
            {
                // With one stored object, a non-null value replaces it and a null value removes
                // it.
                if (this.Count == 1)
                {
                    if (value != null)
                    {
                        // The reference check comes first and skips key lookup when the same
                        // instance is assigned again.
                        if (this[0] == value)
                        {
                            return;
                        }

                        var existingBucket = this.GetBucketAt(0) ;
                        // The stored bucket's key is compared with the key derived for the new
                        // value, so a different instance with an equal key leaves the holder
                        // untouched.
                        var newOtherEcKey = ObjectKeyInternal.GetKey(value, this.ObjectSpace, true) ;
                        if (existingBucket.ObjectKey.Equals(newOtherEcKey))
                        {
                            return;
                        }

                        this[0] = value ;
                    }
                    else
                    {
                        this.RemoveAt(0) ;
                    }
                }
                else if (this.Count == 0)
                {
                    // On an empty holder, assigning null does nothing and any other value is
                    // added.
                    if (value != null)
                    {
                        Add(value) ;
                    }
                }
                else
                {
                    // More than one element breaks the single-object rule, so whatever
                    // ThrowingPolicy.Apply returns is thrown.
                    throw ThrowingPolicy.Apply( new Exception("Object holder that contained more than one object.")) ;
                }
            }
        }

        public string Name
        {
            get
            {
                if (this.Count == 0)
                {
                    return string.Empty ;
                }

                var bucket = this.GetBucketAt(0) ;
                // The inverse relationship from the related object's side is looked up; if that
                // list is not a NamedObjectList, the result is an empty string.
                var relatedObjectList = this.ObjectSpace.GetObjectListForRelation(bucket.ObjectKey, this.Relation.DirectedRelationship.ConstructInverse(), true) as NamedObjectList ;
                if (relatedObjectList != null)
                {
                    // CheckStateAndLoad runs before GetBucket, which searches by this instance's
                    // key for the bucket on the far end.
                    relatedObjectList.CheckStateAndLoad() ;
                    var inverseBucket = relatedObjectList.GetBucket(this.Instance.ObjectKey) ;
                    if (inverseBucket!= null)
                    {
                        return inverseBucket.NameOfOtherEnd;
                    }

                    return string.Empty ;
                }

                return string.Empty ;
            }
        }

        public ModelRelationshipInfo Info
        {
            get
            {
                if (this.Count == 0)
                {
                    return null ;
                }

                var bucket = this.GetBucketAt(0);
                // Same path as Name, but casting to ObjectListWithProperties and falling back to
                // null instead of an empty string.
                var relatedObjectList = this.ObjectSpace.GetObjectListForRelation(bucket.ObjectKey, this.Relation.DirectedRelationship.ConstructInverse(), true) as ObjectListWithProperties ;
                if (relatedObjectList != null)
                {
                    relatedObjectList.CheckStateAndLoad() ;
                    var inverseBucket = relatedObjectList.GetBucket(this.Instance.ObjectKey) ;
                    if (inverseBucket != null)
                    {
                        return inverseBucket.ModelRelationshipInfo ;
                    }

                    return null ;
                }

                return null ;
            }
        }

        /// <summary>
        /// Zero gives false, one gives true, and any larger count goes through ThrowingPolicy.
        /// </summary>
        public bool IsReferenceDefined
        {
            get
            {
                if (this.Count == 0)
                {
                    return false ;
                }

                if (this.Count == 1)
                {
                    return true ;
                }

                throw ThrowingPolicy.Apply( new Exception("Object holder that contains more than one object.")) ;
            }
        }

        public bool IsReferenceUnresolved
        {
            get
            {
                if (this.Count == 0)
                {
                    return false ;
                }

                if (this.Count == 1)
                {
                    // For one element the answer is that bucket's IsUnresolved flag.
                    var returnList = this.GetBucketAt(0) ;
                    return returnList.IsUnresolved ;
                }

                throw ThrowingPolicy.Apply( new Exception("Object holder that contains more than one object.")) ;
            }
        }

        protected override void OnAddBucket(ObjectBucket bucket)
        {
            var count = this.CountInternal ;
            base.OnAddBucket(bucket) ;
        }

        /// <summary>
        /// The association string, relationship info and order id are discarded; only the key and
        /// synchronization flag reach the replacement path.
        /// </summary>
        protected override void UpdateInternalForAdd(string assocString, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            this.ReplaceKeyAndCreateReplacedBucket(otherEcKey,forSynchronization) ;
        }

        /// <summary>
        /// This overload routes to the same replacement path.
        /// </summary>
        protected override void UpdateInternalForAdd(ObjectKeyInternal otherEcKey, bool forSynchronization)
        {
            this.ReplaceKeyAndCreateReplacedBucket(otherEcKey,forSynchronization) ;
        }

        /// <summary>
        /// Always true, reporting single cardinality to the base list.
        /// </summary>
        protected override bool IsCardinalityOne
        {
            get
            {
                return true ;
            }
        }

        /// <summary>
        /// The flag arrives as forSynchronization from both add overloads and is passed both to the
        /// new bucket and to ReplaceOrCreateBucketForHolder.
        /// </summary>
        internal void ReplaceKeyAndCreateReplacedBucket(ObjectKeyInternal ecKey, bool persisted)
        {
            var bucket = new ObjectBucket(ecKey, this, persisted) ;
            this.ReplaceOrCreateBucketForHolder(bucket, persisted) ;
        }
    }
}
