using static Bentley.RalmeNo.Objects.DataAccess.InstanceCache;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Bucket to manage extra informations like AssociatedStringOfOtherEnd in the same container as the ECInstance.
    /// </summary>
    internal class ObjectBucketInternal
    {
        /// <summary>
        /// Cache this bucket belongs to; its IsNamed, IsOrdered and HasProperties flags decide what
        /// NameOfOtherEnd, OrderId and GetNewModelRelationshipInfo expose.
        /// </summary>
        private RelationshipCache m_cache;
        private ObjectKeyInternal m_objectKey;
        private string m_assocString;
        private OrderIdHolder m_orderId;
        private bool m_isUnresolved;
        private string m_missingReference;

        private ObjectBucketInternal(RelationshipCache cache, RelationDescriptor relationDescriptor, bool isUnresolved)
        {
            m_cache = cache;
            // An unresolved relation only keeps the instance id, because there is no target class
            // to look up a lightweight class for.
            if (!isUnresolved)
            {
                m_objectKey = new ObjectKeyInternal(relationDescriptor.InstanceId, ObjectSpace.GetLightweightClass(relationDescriptor.TargetClass));
            }
            else
            {
                m_objectKey = new ObjectKeyInternal(relationDescriptor.InstanceId);
            }
            m_assocString = relationDescriptor.AssociatedStringOfOtherEnd;
            m_isUnresolved = isUnresolved;
            // OrderId is kept only for ordered caches, so it stays null for unordered ones even if
            // the descriptor carries one.
            m_orderId = m_cache.IsOrdered ? relationDescriptor.OrderId : null;
            m_missingReference = relationDescriptor.MissingReference;
        }

        /// <summary>
        /// Factory method
        /// </summary>
        /// <param name="cache"></param>
        /// <param name="relationDescriptor"></param>
        /// <param name="isUnresolved"></param>
        /// <returns></returns>
        public static ObjectBucketInternal Create(RelationshipCache cache, RelationDescriptor relationDescriptor, bool isUnresolved)
        {
            return new ObjectBucketInternal(cache, relationDescriptor, isUnresolved);
        }

        /// <summary>
        /// ObjectKeyInternal contained in the bucket
        /// </summary>
        public ObjectKeyInternal ObjectKeyInternal => m_objectKey;

        /// <summary>
        /// Name of the OtherEnd (only for named lists)
        /// </summary>
        public string NameOfOtherEnd
        {
            get
            {
                if (!m_cache.IsNamed)
                {
                    return null;
                }
                return m_assocString;
            }
        }

        /// <summary>
        /// Set AssociatedString and OrderID of corresponding relationDescriptor
        /// </summary>
        /// <param name="relationDescriptor"></param>
        public void SetAssociatedStringAndOrderIdFromDescriptor(RelationDescriptor relationDescriptor)
        {
            m_assocString = relationDescriptor.AssociatedStringOfOtherEnd;
            // The descriptor's OrderId replaces the stored one only when it is non-null and
            // differs, and only for ordered caches.
            if (m_cache.IsOrdered && relationDescriptor.OrderId != null && (m_orderId == null || m_orderId.OrderId != relationDescriptor.OrderId.OrderId))
            {
                m_orderId = relationDescriptor.OrderId;
            }
        }

        /// <summary>
        /// Return true if OrderID is different from OrderID of relationDescriptor
        /// </summary>
        /// <param name="relationDescriptor"></param>
        /// <returns></returns>
        public bool IsOrderIdDifferentFromDescriptor(RelationDescriptor relationDescriptor)
        {
            // A null descriptor OrderId never counts as a difference, so a descriptor without
            // ordering, or an unordered cache, leaves the bucket as it is.
            if (m_cache.IsOrdered && relationDescriptor.OrderId != null && (m_orderId == null || m_orderId.OrderId != relationDescriptor.OrderId.OrderId))
            {
                return true;
            }
            return false;
        }

        public DirectedRelationship Relation => m_cache.Relation;

        public bool IsUnresolved => m_isUnresolved;

        public string AdditionalUnresolvedMessage => m_missingReference;

        /// <summary>
        /// Returns null when the cache holds no relationship properties, so callers must handle a
        /// missing persistency info.
        /// </summary>
        public ModelRelationshipInfo GetNewModelRelationshipInfo()
        {
            if (!m_cache.HasProperties)
            {
                return null;
            }

            return new ModelRelationshipInfo(m_assocString, m_cache.Relation.RelationshipClass);
        }

        public OrderIdHolder OrderId => m_orderId;

        /// <summary>
        /// Two buckets are equal only when key, associated string, OrderId (both null or equal) and
        /// unresolved state all match.
        /// </summary>
        public override bool Equals(object obj)
        {
            ObjectBucketInternal other = obj as ObjectBucketInternal;

            if (other == null)
            {
                return false;
            }

            if (!m_objectKey.Equals(other.m_objectKey))
            {
                return false;
            }

            if (m_assocString != other.m_assocString)
            {
                return false;
            }

            if (m_orderId == null || other.m_orderId == null)
            {
                if (m_orderId != other.m_orderId)
                {
                    return false;
                }
            }
            else if (!m_orderId.Equals(other.m_orderId))
            {
                return false;
            }

            return m_isUnresolved == other.m_isUnresolved;
        }

        /// <summary>
        /// Hashes on the key alone; this is consistent with Equals because equal buckets always
        /// have equal keys.
        /// </summary>
        public override int GetHashCode()
        {
            return m_objectKey.GetHashCode();
        }
    }
}
