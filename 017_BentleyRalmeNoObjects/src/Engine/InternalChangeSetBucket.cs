/*
 * Groups the lightweight instances and relationships of one save, each paired with its
 * persistence-side HWInstance, together with the EC change set they came from. The IReadChangeSet
 * members only forward state queries and enumeration to that change set. Each bucket keeps the ids
 * it had before persistence. This lets callers build keys for both the old and the new ids after
 * SynchronizeFromPersistence copies property values and the persisted id onto the lightweight
 * side. GetChangeRecord turns a bucket into an InstanceChange or RelationshipChange that uses the
 * lightweight instance's current id.
 */
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using Bentley.EC.Persistence;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Engine
    {
    internal class InternalChangeSetBucket : IReadChangeSet
        {
        List<InstanceBucket> instanceBuckets;
        List<RelationshipBucket> relationshipBuckets;
        /// <summary>
        /// Wrapped change set; deletion marks and element states are read from it.
        /// </summary>
        ChangeSet m_ecChangeSet;

        public InternalChangeSetBucket(ChangeSet ecChangeSet)
            {
            m_ecChangeSet = ecChangeSet;
            instanceBuckets = new List<InstanceBucket>();
            relationshipBuckets = new List<RelationshipBucket>();
            }

        public List<InstanceBucket> Instances
            {
            get
                {
                return instanceBuckets;
                }
            }

        public List<RelationshipBucket> Relationships
            {
            get
                {
                return relationshipBuckets;
                }
            }

        public ChangeSet ECChangeSet
            {
            get
                {
                return m_ecChangeSet;
                }
            }


        /// <summary>
        /// Copies relationship order ids from each persisted relationship onto its lightweight
        /// counterpart. Relationships whose HWInstance is marked for deletion in the change set are
        /// skipped.
        /// </summary>
        public void AssignOrderIds()
            {
            foreach (RelationshipBucket rb in Relationships)
                {
                if (m_ecChangeSet.IsMarkedForDeletion(rb.HWInstance))
                    continue;

                IECRelationshipClass relationshipClass = rb.HWInstance.ClassDefinition as IECRelationshipClass;

                long orderId;

                // Each end is handled on its own. For example, a class ordered only on its target
                // copies just the target order id, and only if the HW instance has one.
                if (OrderedECRelationshipHelper.SupportsOrderedRelationshipsOnTarget(relationshipClass)
                    && OrderedECRelationshipHelper.TryGetRelationshipOrderId(rb.HWInstance, OrderedECRelationshipHelper.OrderEnd.Target, out orderId))
                    OrderedECRelationshipHelper.SetRelationshipOrderId(rb.Instance, orderId, OrderedECRelationshipHelper.OrderEnd.Target);

                if (OrderedECRelationshipHelper.SupportsOrderedRelationshipsOnSource(relationshipClass)
                    && OrderedECRelationshipHelper.TryGetRelationshipOrderId(rb.HWInstance, OrderedECRelationshipHelper.OrderEnd.Source, out orderId))
                    OrderedECRelationshipHelper.SetRelationshipOrderId(rb.Instance, orderId, OrderedECRelationshipHelper.OrderEnd.Source);
                }
            }

        #region IReadChangeSet Members

        ChangeSetElementState IReadChangeSet.GetState(IECInstance instance)
            {
            return m_ecChangeSet.GetState(instance);
            }

        IEnumerator<IECInstance> IEnumerable<IECInstance>.GetEnumerator()
            {
            return m_ecChangeSet.GetEnumerator();
            }

        IEnumerator IEnumerable.GetEnumerator()
            {
            return m_ecChangeSet.GetEnumerator();
            }

        #endregion
        }

    /// <summary>
    /// Pairs a lightweight instance with its persistence-side instance, the change action and the
    /// id the instance had before saving.
    /// </summary>
    [DebuggerDisplay("ID={OldInstanceId}, Class={HWInstance.ClassDefinition.Name}, ChangeAction={ChangeAction}")]
    internal class InstanceBucket
        {
        IECInstance m_lwInstance;

        public InstanceBucket (IECInstance instance, IECInstance hwInstance, ChangeSetElementState changeAction, string oldId)
            {
            m_lwInstance = instance;
            HWInstance = hwInstance;
            ChangeAction = changeAction;
            OldInstanceId = oldId;
            }

        /// <summary>
        /// Builds a key from the saved old id, while ObjectKey uses the lightweight instance's
        /// current id.
        /// </summary>
        public ObjectKeyInternal GetOldObjectKey()
            {
            return new ObjectKeyInternal(OldInstanceId, m_lwInstance.ClassDefinition);
            }

        /// <summary>
        /// After this call the lightweight instance carries the persisted values and id, so
        /// ObjectKey and GetChangeRecord give the new id.
        /// </summary>
        public void SynchronizeFromPersistence()
            {
            ModelLightweightClass.CopyPropertyValues(m_lwInstance, HWInstance);
            m_lwInstance.InstanceId = HWInstance.InstanceId;
            }

        public ObjectKeyInternal ObjectKey
            {
            get
                {
                return new ObjectKeyInternal(m_lwInstance);
                }
            }

        public IECInstance HWInstance;
        public ChangeSetElementState ChangeAction;
        public string OldInstanceId;

        /// <summary>
        /// A deletion passes the HW instance itself; any other action passes only its class
        /// definition. Both use the lightweight instance's current id.
        /// </summary>
        public InstanceChange GetChangeRecord()
            {
            if (ChangeAction == ChangeSetElementState.Deleted)
                return new InstanceChange(ChangeAction, m_lwInstance.InstanceId, HWInstance, DependencyChangeStatus.None);
            else
                return new InstanceChange(ChangeAction, HWInstance.ClassDefinition, m_lwInstance.InstanceId, DependencyChangeStatus.None);
            }
        }

    /// <summary>
    /// Relationship counterpart of InstanceBucket, keeping the source and target ids the
    /// lightweight ends had at construction.
    /// </summary>
    [DebuggerDisplay("SourceID={OldSourceId}, TargetID={OldTargetId}, Class={HWInstance.ClassDefinition.Name}, ChangeAction={ChangeAction}")]
    internal class RelationshipBucket
        {
        public IECRelationshipInstance Instance;
        public IECRelationshipInstance HWInstance;
        public ChangeSetElementState ChangeAction;
        public string OldSourceId;
        public string OldTargetId;

        /// <summary>
        /// The old end ids are read here, so the bucket must be built before those ends get their
        /// persisted ids.
        /// </summary>
        public RelationshipBucket(IECRelationshipInstance instance, IECRelationshipInstance hwInstance, ChangeSetElementState changeAction)
            {
            Instance = instance;
            HWInstance = hwInstance;
            OldSourceId = instance.Source.InstanceId;
            OldTargetId = instance.Target.InstanceId;
            ChangeAction = changeAction;
            }

        public ObjectKeyInternal GetOldSourceObjectKey()
            {
            return new ObjectKeyInternal(OldSourceId, Instance.Source.ClassDefinition);
            }

        public ObjectKeyInternal GetOldTargetObjectKey()
            {
            return new ObjectKeyInternal(OldTargetId, Instance.Target.ClassDefinition);
            }

        public void SynchronizeFromPersistence()
            {
            ModelLightweightClass.CopyPropertyValues(Instance, HWInstance);
            Instance.InstanceId = HWInstance.InstanceId;
            }

        /// <summary>
        /// A new relationship is described by its relationship class; any other state passes the HW
        /// instance. Each call makes a fresh GUID string, so two calls never share an id. End ids
        /// come from the lightweight ends, and end classes come from the HW ends.
        /// </summary>
        public RelationshipChange GetChangeRecord()
            {
            RelationshipChange change = null;
            if (ChangeAction != ChangeSetElementState.New)
                {
                change = new RelationshipChange(ChangeAction, HWInstance, System.Guid.NewGuid().ToString(), 
                    Instance.Source.InstanceId, HWInstance.Source.ClassDefinition,
                    Instance.Target.InstanceId, HWInstance.Target.ClassDefinition);
                }
            else
                {
                change = new RelationshipChange(ChangeAction, (IECRelationshipClass)HWInstance.ClassDefinition, System.Guid.NewGuid().ToString(), 
                    Instance.Source.InstanceId, HWInstance.Source.ClassDefinition, 
                    Instance.Target.InstanceId, HWInstance.Target.ClassDefinition);
                }
            return change;
            }
        }
    }
