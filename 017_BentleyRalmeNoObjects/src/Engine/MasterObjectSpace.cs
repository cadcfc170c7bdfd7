/*
 * Implements the single root object space of a connection, which owns the shared Context, a
 * per-type cache of object key sets and every isolated space created from it. Change notifications
 * arrive in a fixed order. OnInstanceChanges and OnRelationshipChanges, or OnDependentChange,
 * build up one pending event aggregation and an old-to-new key map. OnTransactionEnd or
 * OnEndOfDependencyWave then consumes that state and resets it. Undo/redo, synchronization, reload
 * and detach work is applied to the master first and then repeated on each isolated space. Any
 * object change or reload drops the cached key sets so stale scans are not reused.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.Exceptions;
using Bentley.EC.Persistence;
using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects.Engine
{
    class MasterObjectSpace : ObjectSpace
    {
        #region MEMBERS

        /// <summary>
        /// Set by OnReloadReference and reset only in the finally block of OnEndOfDependencyWave.
        /// </summary>
        internal bool IsOnReloadReference { get; private set; }

        /// <summary>
        /// Raised by both OnTransactionEnd and PostProcessSynchronization, so every completed
        /// transaction gets a fresh number.
        /// </summary>
        int m_transactionNumber;

        ChangeClassification m_changeClassification;

        IsolatedObjectSpaces m_isolatedObjectSpaces = new IsolatedObjectSpaces();

        /// <summary>
        /// Pending changes collected since the last transaction end or dependency wave; null means
        /// nothing is pending.
        /// </summary>
        InstanceChangeEventAggregation m_eventAggregation;

        /// <summary>
        /// Maps each changed instance's key before the change to its key after it, for the pending
        /// undo/redo batch; reset to null at transaction end.
        /// </summary>
        Dictionary<ObjectKeyInternal, ObjectKeyInternal> m_keyMap;

        /// <summary>
        /// At most one record per type and ModelFilter pair, which AddCachedObjectSet enforces by
        /// replacing an existing record's keys.
        /// </summary>
        IDictionary<Type, List<ObjectSetRecord>> m_cachedObjectSet = new Dictionary<Type, List<ObjectSetRecord>>();
        string[] m_applType = { "Bentley.EC.Persistence.InstanceChangedEvent", "Bentley.EC.Persistence", "Bentley.DgnECPlugin" };

        Context m_context;

        #endregion

        #region CONSTRUCTION

        internal MasterObjectSpace(RepositoryConnection connection)
            : base(connection.GetDataConnectionInternal())
        {
            // Registers this space with the data broker before the Context is built.
            DataConnection.ObjectSpaceDataBroker.SetObjectSpace(this);

            m_context = new Context(connection, new List<TransactionChangeHandlerDescriptor>());

            if (connection == null)
            {
                throw new ArgumentNullException("connection").Throw();
            }
        }

        #endregion

        #region PROPERTIES

        internal override Context Context
        {
            get { return m_context; }
        }

        internal override MasterObjectSpace Master
        {
            get { return this; }
        }

        #endregion

        #region PUBLIC METHODS

        /// <summary>
        /// Searches the type's records for one with the same ModelFilter and replaces its keys. If
        /// none matches, it appends a record, creating the type's list on first use.
        /// </summary>
        public void AddCachedObjectSet(Type type, ModelScanningCriteria criteria, List<ObjectKeyInternal> keys)
        {
            List<ObjectSetRecord> records;
            if (m_cachedObjectSet.TryGetValue(type, out records))
            {
                for (int i = 0; i < records.Count; i++)
                {
                    ObjectSetRecord rec = records[i];
                    if (rec.ModelFilter == criteria.ModelFilter)
                    {
                        rec.Keys = keys;
                        // ObjectSetRecord is a struct, so the modified copy must be written back
                        // into the list or the new keys would be lost.
                        records[i] = rec;
                        return;
                    }
                }
                ObjectSetRecord item = new ObjectSetRecord();
                item.Keys = keys;
                item.ModelFilter = criteria.ModelFilter;
                records.Add(item);
                return;
            }
            ObjectSetRecord newRec = new ObjectSetRecord();
            newRec.Keys = keys;
            newRec.ModelFilter = criteria.ModelFilter;
            records = new List<ObjectSetRecord>();
            records.Add(newRec);
            m_cachedObjectSet.Add(type, records);
        }

        /// <summary>
        /// A null type, or a type with no cache entry, is ignored.
        /// </summary>
        public void RemoveCachedObjectSet(Type type)
        {
            if (type != null && m_cachedObjectSet.ContainsKey(type))
            {
                m_cachedObjectSet.Remove(type);
            }
        }

        /// <summary>
        /// Returns null when nothing is cached for the type and filter, which callers treat as a
        /// cache miss. A null type makes Dictionary.TryGetValue throw ArgumentNullException.
        /// </summary>
        internal List<ObjectKeyInternal> GetCachedObjectSet(ModelScanningCriteria criteria, Type type)
        {
            List<ObjectSetRecord> records;
            if (m_cachedObjectSet.TryGetValue(type, out records))
            {
                foreach (ObjectSetRecord rec in records)
                {
                    if (rec.ModelFilter == criteria.ModelFilter)
                    {
                        return rec.Keys;
                    }
                }
            }
            return null;
        }

        public void  ClearCachedObjectSet()
        {
            m_cachedObjectSet.Clear();
        }
        #endregion

        /// <summary>
        /// Each call creates a new space on the shared DataConnection and registers it under its
        /// ID. Dictionary.Add throws if that ID is already registered.
        /// </summary>
        public override IObjectSpace GetIsolated()
        {
            CheckDisposed();

            var isolatedObjectSpace = new IsolatedObjectSpace(this, DataConnection);
            m_isolatedObjectSpaces.Add(isolatedObjectSpace);
            return isolatedObjectSpace;
        }

        internal void DisposeIsolated(IsolatedObjectSpace isolatedObjectSpace)
        {
            m_isolatedObjectSpaces.DisposeIsolated(isolatedObjectSpace);
        }

        /// <summary>
        /// After the base handling, drops every cached key set for the changed object's type,
        /// whatever its model filter.
        /// </summary>
        protected internal override void OnObjectChange(Objects.ObjectChangeInfo changeInfo, TransactionType transactionType)
        {
            base.OnObjectChange(changeInfo, transactionType);
            RemoveCachedObjectSet(changeInfo.ObjectType);
        }

        protected internal override void OnUndoRedoFinished(bool isUndo)
        {
            base.OnUndoRedoFinished(isUndo);

            // Iteration runs over a snapshot list returned by IsolatedObjectSpaces, so the set may
            // change during the loop.
            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.OnUndoRedoFinished(isUndo);
            }
        }

        protected internal override void ObjectUndoRedoHandler(InstanceChange info, ChangeClassification transactionType, int transactionNumber, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            base.ObjectUndoRedoHandler(info, transactionType, transactionNumber, keyMap);

            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.ObjectUndoRedoHandler(info, transactionType, transactionNumber, keyMap);
            }
        }

        protected internal override void RelationshipUndoRedoHandler(RelationshipChange info, ChangeClassification transactionType, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            base.RelationshipUndoRedoHandler(info, transactionType, keyMap);

            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.RelationshipUndoRedoHandler(info, transactionType, keyMap);
            }
        }

        /// <summary>
        /// Example: if the last number was 4, this synchronizes with 5 and returns 5.
        /// </summary>
        protected internal int PostProcessSynchronization(InstanceChangeEventAggregation eventArgs, bool raiseChanges)
        {
            m_transactionNumber++;
            SynchronizeCachedInstances(eventArgs, m_transactionNumber, raiseChanges);
            return m_transactionNumber;
        }

        protected internal override void SynchronizeCachedInstances(InstanceChangeEventAggregation eventArgs, int transactionNumber, bool raiseChanges)
        {
            base.SynchronizeCachedInstances(eventArgs, transactionNumber, raiseChanges);

            // Disposed isolated spaces are skipped. For any other isolated space, a Dispose
            // triggered by a change during the loop does not disturb the iteration, because it
            // runs over a copied list.
            foreach (var isolatedObjectSpace in new List<IsolatedObjectSpace>(m_isolatedObjectSpaces))
            {
                if (isolatedObjectSpace.IsDisposed == false)
                {
                    isolatedObjectSpace.SynchronizeCachedInstances(eventArgs, transactionNumber, raiseChanges);
                }
            }
        }

        public override void Dispose()
        {
            // The master lives as long as its connection; it is torn down only through
            // DisposeInternal.
            throw new InvalidOperationException("Cannot Dispose the MasterObjectSpace of the Connection").Throw();
        }

        public void DisposeInternal()
        {
            ClearCachedObjectSet();
            // Each child's Dispose calls DisposeIsolated, which removes it from the set, so the
            // loop walks a copy.
            foreach (IsolatedObjectSpace child in new List<IsolatedObjectSpace>(m_isolatedObjectSpaces))
            {
                child.Dispose();
            }

            InternalDispose();
        }

         /// <summary>
         /// Drops the cached key sets and clears instances in the master and in every isolated
         /// space.
         /// </summary>
         internal void ReloadHandler()
        {
            ClearCachedObjectSet();
            ClearInstances(true);

            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.ClearInstances(true);
            }
        }

        public string[] ApplicationTypes
        {
            get { return m_applType; }
        }
        #region ECEVENTS

        /// <summary>
        /// Deleted during a non-archive change gives the deleted form of the key. Deleted during
        /// ArchiveXml gives the new form. Any other state keeps the key as built from the change.
        /// </summary>
        ObjectKeyInternal GetNewKey(InstanceChange info, ChangeClassification changeClass)
        {
            bool isArchived = changeClass == ChangeClassification.ArchiveXml;
            ObjectKeyInternal newKey = null;
            if (!isArchived && info.InstanceChangeType == ChangeSetElementState.Deleted)
            {
                newKey = new ObjectKeyInternal(this, info).GetObjectKeyForDeleted();
            }
            else if (isArchived && info.InstanceChangeType == ChangeSetElementState.Deleted)
            {
                newKey = new ObjectKeyInternal(this, info).GetObjectKeyForNew();
            }
            else
            {
                newKey = new ObjectKeyInternal(this, info);
            }
            return newKey;
        }

        void UpdateKeyMap(IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap, IEnumerable<InstanceChange> list, ChangeClassification changeClass)
        {
            foreach (InstanceChange info in list)
            {
                ObjectKeyInternal oldKey = new ObjectKeyInternal(this, info);
                ObjectKeyInternal newKey = GetNewKey(info, changeClass);
                // Once an old key is mapped, only a later Deleted or New change replaces the
                // mapping. Example: New then Modified for the same key leaves the mapping from the
                // New change.
                if (keyMap.ContainsKey(oldKey))
                {
                    if (info.InstanceChangeType == ChangeSetElementState.Deleted ||
                        info.InstanceChangeType == ChangeSetElementState.New)
                    {
                        keyMap[oldKey] = newKey;
                    }
                }
                else
                {
                    keyMap.Add(oldKey, newKey);
                }
            }
        }
        /// <summary>
        /// Only ArchiveXml and PredefinedXml changes are gathered for undo/redo; every other
        /// classification returns without recording anything.
        /// </summary>
        public void OnInstanceChanges(IEnumerable<InstanceChange> records, ChangeClassification changeClassification)
        {
            switch (changeClassification)
            {
                default: 
                    return;
                case (ChangeClassification.ArchiveXml):
                case (ChangeClassification.PredefinedXml):
                    HandleUndoRedo(records, new List<RelationshipChange>(), changeClassification);
                    break;
            }
        }

        public void OnRelationshipChanges(IEnumerable<RelationshipChange> records, ChangeClassification changeClassification)
        {
            switch (changeClassification)
            {
                default:
                    return;
                case (ChangeClassification.ArchiveXml):
                case (ChangeClassification.PredefinedXml):
                    // Relationship-only batches pass an empty instance list, so they add events
                    // but leave the key map unchanged.
                    HandleUndoRedo(new List<InstanceChange>(), records, changeClassification);
                    break;
            }
        }

        /// <summary>
        /// Applies a single relationship change at once, outside any transaction, with transaction
        /// number -1 and without raising change events.
        /// </summary>
        public void OnRelationshipChange(RelationshipChange info)
        {
            InstanceChangeEventAggregation aggregation = new InstanceChangeEventAggregation(ChangeClassification.Default);
            aggregation.AddEvent(info);
            SynchronizeCachedInstances(aggregation, -1, false);
        }

        internal void OnTransactionStart(ChangeClassification changeClassification)
        {
            m_changeClassification = changeClassification;
        }

        void HandleUndoRedo(IEnumerable<InstanceChange> records, IEnumerable<RelationshipChange> relRecords, ChangeClassification changeClassification)
        {
            // The aggregation takes the classification of the first batch in the transaction;
            // later batches are added to it without changing that classification.
            if (m_eventAggregation == null)
            {
                m_eventAggregation = new InstanceChangeEventAggregation(changeClassification);
            }

            m_eventAggregation.AddEvent(records, relRecords);

            if (m_keyMap == null)
            {
                m_keyMap = new Dictionary<ObjectKeyInternal, ObjectKeyInternal>();
            }

            UpdateKeyMap(m_keyMap, records, changeClassification);
        }

        /// <summary>
        /// Replays the pending batch in this order: deletions, creations, modifications, then
        /// relationships, all with the shared key map. The master's ObjectUndoRedoHandler and
        /// RelationshipUndoRedoHandler overrides also forward each call to every isolated space.
        /// Afterwards the data broker is refreshed with the relationship changes.
        /// </summary>
        private void ProcessUndoRedo()
        {
            if (m_keyMap == null)
            {
                m_keyMap = new Dictionary<ObjectKeyInternal, ObjectKeyInternal>();
            }

            foreach (InstanceChange info in m_eventAggregation.DeletedInstances)
            {
                ObjectUndoRedoHandler(info, m_eventAggregation.ChangeClassification, m_transactionNumber, m_keyMap);
            }

            foreach (InstanceChange info in m_eventAggregation.CreatedInstances)
            {
                ObjectUndoRedoHandler(info, m_eventAggregation.ChangeClassification, m_transactionNumber, m_keyMap);
            }

            foreach (InstanceChange info in m_eventAggregation.ModifiedInstances)
            {
                ObjectUndoRedoHandler(info, m_eventAggregation.ChangeClassification, m_transactionNumber, m_keyMap);
            }

            foreach (RelationshipChange info in m_eventAggregation.RelationshipChanges)
            {
                RelationshipUndoRedoHandler(info, m_eventAggregation.ChangeClassification, m_keyMap);
            }

            Connection.ObjectSpaceDataBroker.Refresh(m_eventAggregation.RelationshipChanges, true);
        }
        #endregion
        internal void OnTransactionEnd()
        {
            // The number advances even when no changes are pending, so transaction numbers can
            // skip.
            m_transactionNumber++;
            if (m_eventAggregation == null)
            {
                return;
            }

            // ProcessUndoRedo runs through the exception manager, with ClearAll passed as the
            // second delegate.
            ExceptionManager.Instance.ManagedVoidCallBack(
                new VoidDelegate(() => { ProcessUndoRedo(); }), new VoidDelegate(() => { ClearAll(); }));

            // ArchiveXml batches are reported as Physical transactions and every other
            // classification as Virtual, to the master first and then to each isolated space.
            OnObjectsChanged(m_eventAggregation, m_eventAggregation.ChangeClassification == ChangeClassification.ArchiveXml ? TransactionType.Physical : TransactionType.Virtual, m_transactionNumber);
            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.OnObjectsChanged(m_eventAggregation, m_eventAggregation.ChangeClassification == ChangeClassification.ArchiveXml ? TransactionType.Physical : TransactionType.Virtual, m_transactionNumber);
            }
            IEnumerable<ObjectChangeInfo> changeList = m_eventAggregation.GetChangeList(this, m_transactionNumber, false);
            ECHelpers.CallListener(this, changeList);
            // Resetting both fields here lets the next transaction start a new aggregation and key
            // map.
            m_eventAggregation = null;
            m_keyMap = null;
        }

        internal void OnEndOfDependencyWave()
        {
            try
            {
                if (m_eventAggregation == null)
                {
                    // An empty UserSpecified aggregation is used when no dependent change arrived,
                    // so the synchronizer always receives a batch.
                    m_eventAggregation = new InstanceChangeEventAggregation(ChangeClassification.UserSpecified);
                }
                ExternalChangesModelSynchronizer synchronizer = new ExternalChangesModelSynchronizer(this);
                synchronizer.ProcessChanges(m_eventAggregation);
                synchronizer.PersistChanges();
                synchronizer.Dispose();
            }
            finally
            {
                // Runs even if processing or persisting throws, so the reload flag and pending
                // batch never carry over to the next wave.
                IsOnReloadReference = false;
                m_eventAggregation = null;
            }
        }

        internal void OnDependentChange(InstanceChangeEventArguments instanceChangedEvent)
        {
            // Dependent changes are ignored on a read-only context, so no aggregation is started.
            if (Context.IsReadOnly)
            {
                return;
            }
            if (m_eventAggregation == null)
            {
                m_eventAggregation = new InstanceChangeEventAggregation(instanceChangedEvent);
            }
            else
            {
                m_eventAggregation.AddEvents(instanceChangedEvent);
            }
        }
        internal void OnCompress()
        {
            ReloadHandler();
        }
        internal void OnReloadReference()
        {
            ReloadHandler();
            // The flag is set after the reload so that the following dependency wave can see it.
            IsOnReloadReference = true;
        }
        internal void OnSchemaDeleted()
        {
            ReloadHandler();
        }

        #region ObjectSpace Overrides

        private class IsolatedObjectSpaces : IEnumerable<IsolatedObjectSpace>
        {
            /// <summary>
            /// Keyed by each space's ID, so a space can be registered once and removed once.
            /// </summary>
            IDictionary<uint, IsolatedObjectSpace> m_isolatedObjectSpaces = new Dictionary<uint, IsolatedObjectSpace>();

            public void Add(IsolatedObjectSpace objectSpace)
            {
                m_isolatedObjectSpaces.Add(objectSpace.ID, objectSpace);
            }

            public IsolatedObjectSpace Get(uint id)
            {
                IsolatedObjectSpace objectSpace = null;
                m_isolatedObjectSpaces.TryGetValue(id, out objectSpace);
                return objectSpace;
            }

            public int Count
            {
                get { return m_isolatedObjectSpaces.Count; }
            }

            internal void DisposeIsolated(IsolatedObjectSpace isolatedObjectSpace)
            {
                if (m_isolatedObjectSpaces.ContainsKey(isolatedObjectSpace.ID))
                {
                    m_isolatedObjectSpaces.Remove(isolatedObjectSpace.ID);
                }
                else
                {
                    throw new SystemException("Isolated ObjectSpace was already disposed.").Throw();
                }
            }

            IEnumerator<IsolatedObjectSpace> IEnumerable<IsolatedObjectSpace>.GetEnumerator()
            {
                // Both enumerators return a copy of the values, so callers may add or dispose
                // spaces while iterating.
                return new List<IsolatedObjectSpace>(m_isolatedObjectSpaces.Values).GetEnumerator();
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return new List<IsolatedObjectSpace>(m_isolatedObjectSpaces.Values).GetEnumerator();
            }

        }

        /// <summary>
        /// IsolatedObjectSpace.ClearAll also calls this method, so clearing from any space reloads
        /// the master and every isolated space.
        /// </summary>
        protected internal override void ClearAll()
        {
            ReloadHandler();
        }
        #endregion

        /// <summary>
        /// Drops the cached key sets first, then detaches in the master and each isolated space
        /// using the same prefix.
        /// </summary>
        internal void OnDetachReference(string instanceIdPrefix)
        {
            ClearCachedObjectSet();
            OnDetachReferenceInternal(instanceIdPrefix);
            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.OnDetachReferenceInternal(instanceIdPrefix);
            }
        }
        /// <summary>
        /// Only the isolated spaces are notified here; the master's own attach handling is not
        /// called from this method.
        /// </summary>
        internal void OnAttachReference()
        {
            foreach (var isolatedObjectSpace in m_isolatedObjectSpaces)
            {
                isolatedObjectSpace.OnAttachReferenceInternal();
            }
        }
        /// <summary>
        /// A value type, so copies read from the list must be stored back after modification.
        /// </summary>
        struct ObjectSetRecord
        {
            public ModelScanningCriteria.ModelFilterType ModelFilter;
            public List<ObjectKeyInternal> Keys;
        }
    }
}
