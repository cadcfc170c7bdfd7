/*
 * Completes Instance with the loggers shared from ObjectSpace, the constructor for new CLR
 * objects, and helpers that read or adjust one bound relationship list. The key-based helpers
 * check their arguments, look up the list bound for the directed relationship and return quietly
 * when none is bound or it was set to null by a detach; otherwise they forward the key operation
 * to that list. SyncronizeOtherList instead works on the inverse list held by the other object.
 */
using System;
using System.Collections.Generic;

using Bentley.Exceptions;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.EC.Persistence;
using Bentley.Collections;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Objects.Engine
{
internal partial class Instance
    {
        #region "Logger"
        /// <summary>
        /// Both loggers are the ObjectSpace's static ones.
        /// </summary>
        private static Logger Logger { get { return ObjectSpace.Logger; } }
        private static Logger ListLogger { get { return ObjectSpace.ListLogger; } }
        #endregion "Logger"
        
        #region Ctor

        // Constructor for new instances.
        public Instance(object obj, ObjectSpace objectSpace) : this(obj, objectSpace, ObjectKeyInternal.GetKey(obj, objectSpace, true))
        {
        }
        #endregion Ctor
 
        #region Public Methods

        #region GetObjectListForRelation
        /// <summary>
        /// Returns a list of objects to the other side of the relationship <paramref name="rel"/>.
        /// </summary>
        /// <param name="rel">The relationship to retrieve the list for.</param>
        /// <param name="forceLoad">A flag to fetch the related objects if they are not already loaded.</param>
        /// <note>
        /// The return type is generic IList because there are multiple implementation of the returned list.
        /// Some implementations work for a relationship with cardinality one while others
        /// work with cardinality N.
        /// </note>
        /// <returns>
        /// A collection of objects to the other side
        /// </returns>
        public BaseObjectList GetObjectListForRelation(DirectedRelationship rel, bool forceLoad)
        {
            // forceLoad loads the CLR object first, which binds its relation lists from
            // persistence when it gets created; null is returned for a relationship not bound or
            // set to null by a detach.
            if (rel == null) throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            if (forceLoad)
            {
                LoadCLRObjectIfNotLoaded();
            }

            if (m_relations == null) return null;

            BaseObjectList list;
            m_relations.TryGetValue(rel, out list);
            
            return list;
        }
        #endregion GetObjectListForRelation

        /// <summary>
        /// Initializes the inverse list on the other object after this side added it: the
        /// ObjectSpace finds that list from the object's key and the inverse relationship, then the
        /// list receives the name, properties, order id and this side's key.
        /// </summary>
        public void SyncronizeOtherList(object obj, DirectedRelationship rel, string assocString, ModelRelationshipInfo modelRelationshipInfo, OrderIdHolder orderId, ObjectKeyInternal otherEcKey)
        {
            BaseObjectList otherList = this.m_objectSpace.GetOtherSideOnModification(ObjectKeyInternal.GetKey(obj,m_objectSpace,true), rel.ConstructInverse());
            // No inverse list means nothing to synchronize; otherEcKey is required only once such
            // a list exists.
            if (otherList == null)
                return;
            if (otherEcKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("otherEcKey")); 
            otherList.Initialize(assocString, modelRelationshipInfo, orderId, otherEcKey);
        }

        /// <summary>
        /// Replaces oldKey by newKey in the bound list together with the given relationship
        /// instance; all three key and relationship arguments must be non-null.
        /// </summary>
        public void UpdateInstanceIdInRelationship(DirectedRelationship rel, ObjectKeyInternal oldKey, ObjectKeyInternal newKey, IECRelationshipInstance relInstance)
        {
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            if (oldKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("oldKey"));
            if (newKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("newKey"));
            if (m_relations == null)
                return;

            BaseObjectList list = m_relations[rel];
            if (list == null)
                return;
            list.ReplaceKey(oldKey, newKey, relInstance);
        }

        /// <summary>
        /// Stores a new order id for the entry with the given key in the bound list.
        /// </summary>
        public void UpdateOrderIDInRelationship(DirectedRelationship rel, ObjectKeyInternal ecKey, OrderIdHolder orderID)
        {
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            if (ecKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            if (m_relations == null)
                return;

            BaseObjectList list = m_relations[rel];
            if (list == null)
                return;
            list.SetOrderIDOfKey(ecKey, orderID);
        }

        /// <summary>
        /// Marks the entry with relKey as stored in the repository, which later decides whether
        /// removals write a deleted relationship instance.
        /// </summary>
        public void MarkRelationshipAsPersistedInRepository(DirectedRelationship rel, ObjectKeyInternal relKey)
        {
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            if (relKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("relKey"));
            if (m_relations == null)
                return;

            BaseObjectList list = m_relations[rel];
            if (list == null)
                return;
            list.MarkAsPersistedInRepository(relKey);
        }

        /// <summary>
        /// Takes relKey out of the list's record of entries stored in the repository.
        /// </summary>
        public void RemoveFromPoolOfPersistedInRepository(DirectedRelationship rel, ObjectKeyInternal relKey)
        {
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            if (relKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("relKey"));
            if (m_relations == null)
                return;

            BaseObjectList list = m_relations[rel];
            if (list == null)
                return;
            list.RemoveFromPoolOfPersistedInRepository(relKey);
        }

        /// <summary>
        /// Flags the entry with relKey as added or modified in the current change set, as
        /// PersistRelationshipsChangeSet does for the other end of each link it writes.
        /// </summary>
        public void MarkRelationshipAsInChangeSetAsAddedOrModified(DirectedRelationship rel, ObjectKeyInternal relKey)
        {
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            if (relKey == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("relKey"));
            if (m_relations == null)
                return;

            BaseObjectList list = m_relations[rel];
            if (list == null)
                return;
            list.MarkAsInChangeSetAsAddedOrModified(relKey);
        }
        #endregion Public Methods
    }

}
