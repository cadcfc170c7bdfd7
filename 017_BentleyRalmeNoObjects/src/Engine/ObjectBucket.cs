/*
 * Tracks one related object on one side of a relationship: its key, the list and instance that own
 * it, persistence and change flags, an order id, optional model relationship info, and a holder
 * that yields the EC relationship instance. GetObject loads the object lazily through the object
 * space. For persisted single-cardinality links it also registers this bucket on the other end.
 * Setting the order or data flag to true records the owner's relation as dirty on the instance.
 * The nested snapshot copies a bucket's state so that CreateAndSet can later rebuild an equivalent
 * bucket for a given owner.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Encapsulates the ECInstances and Objects and describes their relation.
    /// </summary>
    internal class ObjectBucket
    {
        #region Snapshot
        /// <summary>
        /// Captures a bucket's state when constructed so that CreateAndSet can produce a new bucket
        /// with the same key, flags, order id, holder and other-end name. The loaded object is not
        /// captured, so the rebuilt bucket loads it again on its first GetObject.
        /// </summary>
        public class ObjectBucketSnapshot
        {
            #region Fields
            private ObjectKeyInternal m_ecKey;
            private bool m_isPesistedInRepository;
            private bool m_isInChangeSetAsAddedOrModifed;
            private bool m_isOrderModified;
            private bool m_isDataModified;
            private bool m_isUnresolved;
            private string m_additionalUnresolvedMessage;
            private OrderIdHolder m_orderID;
            private RelationshipInstanceHolder m_relInstance;
            /// <summary>
            /// Successor relationship instances at each order end. They are read only when the
            /// holder yields a relationship instance; otherwise they stay null and nothing is
            /// restored for them.
            /// </summary>
            private IECRelationshipInstance m_nextRelInstanceSource;
            private IECRelationshipInstance m_nextRelInstanceTarget;
            private string m_namedRelation;
            private ModelRelationshipInfo m_modelRelationshipInfo;
            #endregion  

            #region CTOR
            public ObjectBucketSnapshot(ObjectBucket bucket)
            {
                m_ecKey = bucket.ObjectKey;
                m_isPesistedInRepository = bucket.IsPersitedInRepository;
                m_isInChangeSetAsAddedOrModifed = bucket.IsInChangeSetAsAddedOrModifed;
                m_isOrderModified = bucket.IsOrderModified;
                m_isDataModified = bucket.IsDataModified;
                m_isUnresolved = bucket.IsUnresolved;
                m_additionalUnresolvedMessage = bucket.AdditionalUnresolvedMessage;
                m_orderID = bucket.OrderID;
                // The holder reference is shared with the original bucket rather than recreated,
                // so a RelDescr holder keeps reading the key of the bucket it was built for.
                m_relInstance = bucket.RelationshipInstanceHolder;
                if (m_relInstance != null && m_relInstance.RelInstance != null)
                {
                    m_nextRelInstanceSource = OrderedECRelationshipHelper.GetNextRelationshipInstance(m_relInstance.RelInstance, OrderedECRelationshipHelper.OrderEnd.Source);
                    m_nextRelInstanceTarget = OrderedECRelationshipHelper.GetNextRelationshipInstance(m_relInstance.RelInstance, OrderedECRelationshipHelper.OrderEnd.Target);
                }
                m_namedRelation = bucket.NameOfOtherEnd;
                if (bucket.ModelRelationshipInfo != null)
                {
                    m_modelRelationshipInfo = bucket.ModelRelationshipInfo.Copy();
                }
            }
            #endregion

            #region Methods

            public ObjectBucket CreateAndSet(BaseObjectList owner)
            {
                // Goes through the private constructor, which gives an ObjectListWithProperties
                // owner a fresh empty info; that info is replaced further down by a copy of the
                // captured one, or by null.
                var bck = new ObjectBucket(m_ecKey, owner, m_isPesistedInRepository, m_isUnresolved, m_additionalUnresolvedMessage);
                bck.IsInChangeSetAsAddedOrModifed = m_isInChangeSetAsAddedOrModifed;
                // The modification flags are written to the fields directly instead of through the
                // IsOrderModified and IsDataModified setters, so restoring a true flag does not
                // call MarkAsDirty on the owner's instance.
                bck.m_isOrderModified = m_isOrderModified;
                bck.m_isDataModified = m_isDataModified;
                bck.m_orderID = m_orderID;

                bck.RelationshipInstanceHolder = m_relInstance;
                // This is null for a restored bucket that is unresolved, and for one without a
                // holder whose other end yields nothing; in those cases the order links are not
                // restored.
                if (bck.RelationshipInstance != null)
                {
                    if (m_nextRelInstanceSource != null)
                    {
                        OrderedECRelationshipHelper.SetNextRelationshipInstance(bck.RelationshipInstance, m_nextRelInstanceSource, OrderedECRelationshipHelper.OrderEnd.Source);
                    }
                    if (m_nextRelInstanceTarget != null)
                    {
                        OrderedECRelationshipHelper.SetNextRelationshipInstance(bck.RelationshipInstance, m_nextRelInstanceTarget, OrderedECRelationshipHelper.OrderEnd.Target);
                    }
                }

                bck.m_nameOfOtherEnd = m_namedRelation;
                // The setter assigns this bucket as owner of the info, so each rebuilt bucket
                // gets its own copy of the captured info.
                bck.ModelRelationshipInfo = m_modelRelationshipInfo != null ? m_modelRelationshipInfo.Copy() : null;
                return bck;
            }
            #endregion  
        }
        #endregion  
        #region Fields
        private ObjectKeyInternal m_ecKey;
        private BaseObjectList m_owner;
        /// <summary>
        /// Instance at this bucket's own end: either the owner's instance or the one passed to the
        /// ownerless constructor. GetObject and MarkAsDirty reach the object space through it.
        /// </summary>
        private Instance m_instance;
        private bool m_isPesistedInRepository;
        private bool m_isInChangeSetAsAddedOrModifed;
        private bool m_isOrderModified;
        private bool m_isDataModified;
        private OrderIdHolder m_orderID;
        private RelationshipInstanceHolder m_relInstance;
        private string m_nameOfOtherEnd;
        /// <summary>
        /// Cached result of GetObject; it stays null until the first successful load.
        /// </summary>
        private Object m_object;
        private ModelRelationshipInfo m_modelRelationshipInfo;
        /// <summary>
        /// Once true, GetObject and RelationshipInstance return null. GetObject sets it when the
        /// object space yields no object for the key.
        /// </summary>
        private bool m_isUnresolved;
        private string m_additionalUnresolvedMessage;
        #endregion

        #region CTOR
        /// <summary>
        /// Shared initialisation for every public constructor. With a null owner, m_owner and
        /// m_instance both stay null, so the ownerless constructor must set m_instance itself. Both
        /// modification flags start false.
        /// </summary>
        private ObjectBucket(ObjectKeyInternal key, BaseObjectList owner, bool isPesistedInRepository, bool isUnresolved, string additionalUnresolvedMessage)
        {
            m_ecKey = key;
            if (null != owner)
            {
                m_owner = owner;
                m_instance = owner.Instance;
            }
            m_isPesistedInRepository = isPesistedInRepository;
            m_isOrderModified = false;
            m_isDataModified = false;
            m_isUnresolved = isUnresolved;
            m_additionalUnresolvedMessage = additionalUnresolvedMessage;
            if (owner is ObjectListWithProperties)
            {
                this.ModelRelationshipInfo = new ModelRelationshipInfo();
            }
        }

        public ObjectBucket(ObjectKeyInternal key, BaseObjectList owner, bool isPesistedInRepository)
            : this(key, owner, isPesistedInRepository, false, null)
        {
        }

        public ObjectBucket(ObjectKeyInternal key, BaseObjectList owner, bool isPesistedInRepository, string name)
            : this(key, owner, isPesistedInRepository, false, null)
        {
            m_nameOfOtherEnd = name;
        }

        /// <summary>
        /// Builds an ownerless bucket from an internal bucket and always marks it as persisted.
        /// Unlike the owner-based overload, it creates the RelDescr holder even when the source
        /// bucket is unresolved.
        /// </summary>
        public ObjectBucket(ObjectBucketInternal bck, Instance instance)
           : this(bck.ObjectKeyInternal, null, true, bck.IsUnresolved, bck.AdditionalUnresolvedMessage)
        {
            m_instance = instance;
            m_nameOfOtherEnd = bck.NameOfOtherEnd;
            ModelRelationshipInfo info = bck.GetNewModelRelationshipInfo();
            // Without an owner no default info exists, so the bucket has info only when the
            // internal bucket supplies a new one.
            if (info != null)
                this.ModelRelationshipInfo = info;
            m_relInstance = new RelDescrRelationshipInstanceHolder(this, instance, bck.Relation);
            m_orderID = bck.OrderId;
        }

        public ObjectBucket(ObjectBucketInternal bck, BaseObjectList owner)
            : this(bck.ObjectKeyInternal, owner, true, bck.IsUnresolved, bck.AdditionalUnresolvedMessage)
        {
            m_nameOfOtherEnd = bck.NameOfOtherEnd;
            ModelRelationshipInfo info = bck.GetNewModelRelationshipInfo();
            if (info != null)
                this.ModelRelationshipInfo = info;
            // Unresolved buckets get no holder here, and RelationshipInstance returns null for
            // them before it would look at one.
            if (!m_isUnresolved)
                m_relInstance = new RelDescrRelationshipInstanceHolder(this, owner.Instance, bck.Relation);
            m_orderID = bck.OrderId;
        }
        #endregion

        #region Properties
        internal BaseObjectList Owner
        {
            get { return m_owner; }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Returns null without touching the object space when the key is null or the bucket is
        /// unresolved; otherwise it loads the object on the first call and caches it.
        /// </summary>
        public Object GetObject()
        {
            if (null == m_ecKey || m_isUnresolved)
                return null;

            if (m_object == null)
            {
                m_object = m_instance.ObjectSpace.GetObjectInternal(m_ecKey, false);
            }

            // The check applies to persisted links with cardinality one on a relation whose source
            // is unnamed and has no properties. For these, the loaded instance at the other end is
            // handed this bucket under the relationship with its direction flipped (for example,
            // Forward becomes Backward), so that the inverse side points back here. It runs on
            // every call, not only the first load, and is skipped for owners that are only
            // accessed as enumerable.
            if (m_owner != null && !m_owner.IsOnlyAccessedAsEnumerable)
                if ((m_ecKey.IsPersisting)
                    && (m_owner.Instance.ObjectKey.IsPersisting)
                    && (m_owner.Relation.IsThisCarinalityOne)
                    && (null != m_owner.Instance.HWClass)
                    && (!m_owner.Relation.IsSourceNamed)
                    && (!m_owner.Relation.HasSourceProperties)
                    && m_isPesistedInRepository)
                {
                    Instance other = m_instance.ObjectSpace.GetInstanceInternal(m_ecKey, false);
                    if (other != null)
                    {
                        DirectedRelationship r = new DirectedRelationship(ModelLightweightClass.GetHeavyweightRelationshipClass(m_owner.Relation.DirectedRelationship.RelationshipClass),
                                                                                (m_owner.Relation.DirectedRelationship.RelatedDirection == RelatedInstanceDirection.Forward) ? RelatedInstanceDirection.Backward : RelatedInstanceDirection.Forward);
                        other.SetRelated(r, this);
                    }
                }

            // A failed load marks the bucket unresolved, so later calls return null at once and
            // RelationshipInstance also yields null.
            if (m_object == null)
            {
                m_isUnresolved = true;
            }
            return m_object;
        }
        #endregion  

        #region Properties
        public bool IsUnresolved
        {
            get
            {
                return m_isUnresolved;
            }
        }

        /// <summary>
        /// With an owner, the answer comes from the owner's relation. An ownerless bucket falls
        /// back to the relation kept by its RelDescr holder, and a null relation gives false.
        /// </summary>
        public bool Holds
        {
            get
            {
                if (null != Owner)
                {
                    return Owner.Relation.Holds;
                }
                DirectedRelationship rel = (RelationshipInstanceHolder as RelDescrRelationshipInstanceHolder).Relation;
                return rel != null &&  rel.Holds;
            }
        }

        public String AdditionalUnresolvedMessage
        {
            get
            {
                return m_additionalUnresolvedMessage;
            }
        }

        public ObjectKeyInternal ObjectKey
        {
            get { return m_ecKey; }
            set { m_ecKey = value; }
        }

        /// <summary>
        /// Serializes the info against the lightweight form of the holder's relationship class. It
        /// returns null when there is no info, no holder, or an explicit holder, since only the
        /// RelDescr holder carries a class.
        /// </summary>
        public string GetAssociatedString()
        {
            if (this.ModelRelationshipInfo != null)
            {
                if (m_relInstance != null)
                {
                    var holder = m_relInstance as RelDescrRelationshipInstanceHolder;
                    if (holder != null)
                    {
                        return this.ModelRelationshipInfo.Serialize(ModelLightweightClass.GetLightweightRelationshipClass(holder.RelationshipClass));
                    }
                }
            }
            return null;
        }

        public bool IsPersitedInRepository
        {
            get { return m_isPesistedInRepository; }
            set { m_isPesistedInRepository = value; }
        }

        public RelationshipInstanceHolder RelationshipInstanceHolder
        {
            get { return m_relInstance; }
            set { m_relInstance = value; }
        }

        /// <summary>
        /// Without a holder, the instance is borrowed from the other end. If the object at m_ecKey
        /// is already loaded, its list for the inverse relation is looked up without creating it,
        /// and the bucket there that is keyed by this owner's instance supplies its holder's
        /// instance. For example, a holderless bucket in A's list pointing at B returns what B's
        /// bucket for A holds, or null when B is not loaded.
        /// </summary>
        public IECRelationshipInstance RelationshipInstance
        {
            get
            {
                if (m_isUnresolved)
                    return null;
                // when there is a relationship instance, use it
                if (m_relInstance == null)
                {
                    //get the relationship from the other end
                    Instance other = m_owner.ObjectSpace.GetInstanceIfLoaded(m_ecKey);
                    if (other != null)
                    {
                        BaseObjectList list = other.GetObjectListForRelation(m_owner.Relation.DirectedRelationship.ConstructInverse(), false);
                        if (list != null)
                        {
                            ObjectBucket bck = list.GetBucket(m_owner.Instance.ObjectKey);
                            if (bck != null)
                            {
                                if (bck.m_relInstance != null)
                                {
                                    return bck.m_relInstance.RelInstance;
                                }
                            }
                        }
                    }
                    return null;
                }
                return m_relInstance.RelInstance;
            }
        }        
        #endregion

        #region Internal Methods
        /// <summary>
        /// Shares the other bucket's holder object; a RelDescr holder keeps resolving through the
        /// bucket it was created for.
        /// </summary>
        public void SetRelationFrom(ObjectBucket other)
        {
            m_relInstance = other.m_relInstance;
        }

        /// <summary>
        /// Replaces any holder with one that always returns the given instance, so later reads no
        /// longer assemble it from the object space.
        /// </summary>
        public void SetExplicitRelation(IECRelationshipInstance rel)
        {
            m_relInstance = new ExplicitRelationshipInstanceHolder(rel);
        }

        #endregion

        #region ModelRelationshipInfo
        public ModelRelationshipInfo ModelRelationshipInfo
        {
            get { return m_modelRelationshipInfo; }
            // Every non-null info is told that this bucket owns it; assigning null just clears the
            // field.
            set
            {
                m_modelRelationshipInfo = value;
                if (m_modelRelationshipInfo != null)
                {
                    m_modelRelationshipInfo.SetOwner(this);
                }
            }
        }
        #endregion  

        #region ModifiedInfo
        public bool IsOrderModified
        {
            get { return m_isOrderModified; }
            // Setting false only clears the flag; the dirty mark already recorded on the instance
            // stays.
            set
            {
                m_isOrderModified = value;
                if (value)
                    MarkAsDirty();
            }
        }

        public bool IsDataModified
        {
            get { return m_isDataModified; }
            // A data change implies an order change: true also sets the order field directly, so
            // MarkAsDirty runs once. Setting false leaves the order flag as it was.
            set
            {
                m_isDataModified = value;
                if (value)
                {
                    m_isOrderModified = true;
                    MarkAsDirty();
                }
            }
        }

        public OrderIdHolder OrderID
        {
            get { return m_orderID; }
            set { m_orderID = value; }
        }

        public String NameOfOtherEnd
        {
            get { return m_nameOfOtherEnd; }
            set { m_nameOfOtherEnd = value; }
        }

        /// <summary>
        /// Records the owner's directed relationship as dirty on this end's instance, so it needs
        /// both an owner and an instance.
        /// </summary>
        private void MarkAsDirty()
        {
            m_instance.AddInDirtyRelationships(m_owner.Relation.DirectedRelationship);
        }
        #endregion

        #region IsInChangeSetAsAddedOrModifed
        public bool IsInChangeSetAsAddedOrModifed
        {
            get { return m_isInChangeSetAsAddedOrModifed; }
            set { m_isInChangeSetAsAddedOrModifed = value; }
        }
        #endregion

        #region ToString

        public override string ToString()
        {
            return m_ecKey.ToString();
        }
        #endregion  

        #region RelationshipInstanceHolders

        /// <summary>
        /// Assembles the relationship instance on each read from the relation, this holder's
        /// instance and the object at the parent bucket's key, instead of storing one.
        /// </summary>
        class RelDescrRelationshipInstanceHolder : RelationshipInstanceHolder
        {
            #region Fields
            ObjectBucket m_parent;
            Instance m_instance;
            DirectedRelationship m_rel;
            public override IECRelationshipInstance RelInstance
            {
                get
                {
                    IECInstance parent;
                    IECInstance self;
                    // The direction chooses the source: Forward makes this holder's instance the
                    // source and the object at the bucket's key the target, and Backward swaps
                    // them.
                    if (m_rel.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        parent = m_instance.ECInstance;
                        // If the object at the bucket's key is deleted, that end stays null and
                        // the getter returns null.
                        if (m_instance.ObjectSpace.IsObjectDeleted(m_parent.ObjectKey))
                        {
                            self = null;
                        }
                        else
                        {
                            self = m_instance.ObjectSpace.GetInstanceInternal(m_parent.ObjectKey, true).ECInstance;
                        }
                    }
                    else
                    {
                        if (m_instance.ObjectSpace.IsObjectDeleted(m_parent.ObjectKey))
                        {
                            parent = null;
                        }
                        else
                        {
                            parent = m_instance.ObjectSpace.GetInstanceInternal(m_parent.ObjectKey, true).ECInstance;
                        }
                        self = m_instance.ECInstance;
                    }
                    if (parent != null && self != null)
                    {
                        // A new instance is built on every read, so two reads give distinct
                        // objects. Source and target are set first because the instance id is
                        // computed from the assembled instance.
                        ECRelationshipInstance implicitInstance = new ECRelationshipInstance(ModelLightweightClass.GetLightweightRelationshipClass(m_rel.RelationshipClass));
                        implicitInstance.Source = parent;
                        implicitInstance.Target = self;
                        ((IECInstance)implicitInstance).InstanceId = InstanceIdHelper.CreateRelationshipInstanceId(implicitInstance);
                        return implicitInstance;
                    }
                    else
                    {
                        return null;
                    }
                }
            }

            #endregion

            #region CTOR
            public RelDescrRelationshipInstanceHolder(ObjectBucket parent, Instance instance, DirectedRelationship rel)
            {
                m_parent = parent;
                m_rel = rel;
                m_instance = instance;
            }
            #endregion

            public IECRelationshipClass RelationshipClass
            {
                get { return m_rel.RelationshipClass; }
            }

            public DirectedRelationship Relation
            {
                get { return m_rel; }
            }
        }

        /// <summary>
        /// Holds a relationship instance supplied through SetExplicitRelation and returns it
        /// unchanged.
        /// </summary>
        class ExplicitRelationshipInstanceHolder : RelationshipInstanceHolder
        {
            #region Fields
            private IECRelationshipInstance m_inst;
            public override IECRelationshipInstance RelInstance
            {
                get { return m_inst; }
            }
            #endregion

            #region CTOR
            public ExplicitRelationshipInstanceHolder(IECRelationshipInstance inst)
            {
                m_inst = inst;
            }
            #endregion
        }
        #endregion  

    }
}
