/*
 * Wraps an engine object space behind IObjectSpace and IObjectTracker so that subclasses can add
 * their own behavior. Nearly every member forwards straight to the wrapped engine space, and the
 * virtual ones can be overridden. The constructor keeps only an Engine.ObjectSpace; any other
 * IObjectSpace is stored as null. The engine's change, clear, transient-mode and undo/redo events
 * are hooked and raised again to the wrapper's own subscribers. Dispose unhooks those events,
 * disposes the engine space and drops the reference. After that, forwarding members fail, while
 * IsDisposed and ClearAll still work.
 */
using System;
using System.Collections.Generic;
using Bentley.ECSystem.Repository;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Encapsulation
{
    public abstract class ObjectSpaceEncapsulation : IObjectSpace, IObjectTracker, IDisposable
    {
        #region Constructors

        /// <summary>
        /// The argument may be null or a non-engine space. The wrapper then holds null, and each
        /// forwarding member will throw on use.
        /// </summary>
        protected ObjectSpaceEncapsulation(IObjectSpace realObjectSpace)
        {
            this.SetRealObjectSpace(realObjectSpace);
        }

        #endregion

        #region Real ObjectSpace Management

        /// <summary>
        /// Real object space used by the engine
        /// </summary>
        protected internal IObjectSpace RealObjectSpace
        {
            get { return m_realObjectSpace; }
        }

        /// <summary>
        /// The cast keeps only an Engine.ObjectSpace. Events are hooked only when that cast
        /// succeeds.
        /// </summary>
        protected void SetRealObjectSpace(IObjectSpace realObjectSpace)
        {
            m_realObjectSpace = realObjectSpace as Bentley.RalmeNo.Objects.Engine.ObjectSpace;
            if (m_realObjectSpace != null)
            {
                m_realObjectSpace.Cleared += RealObjectSpace_Cleared;
                m_realObjectSpace.TransientModeChanged += RealObjectSpace_TransientModeChanged;
                m_realObjectSpace.UndoRedoFinished += RealObjectSpace_UndoRedoFinished;
                m_realObjectSpace.ObjectsChanged += RealObjectSpace_ObjectsChanged;
                m_realObjectSpace.ObjectChanged += RealObjectSpace_ObjectChanged;
            }
        }

        /// <summary>
        /// Raises the event again with the engine's sender and arguments, so subscribers see the
        /// engine space, not the wrapper, as sender.
        /// </summary>
        private void RealObjectSpace_ObjectChanged(object sender, ObjectChangeEventArgs e)
        {
            if (m_objectChanged != null)
                m_objectChanged(sender, e);
        }

        /// <summary>
        /// Same relay as for ObjectChanged; nothing is raised when the wrapper has no subscribers.
        /// </summary>
        private void RealObjectSpace_ObjectsChanged(object sender, ObjectsChangedEventArgs e)
        {
            if (m_objectsChanged != null)
                m_objectsChanged(sender, e);
        }

        private void RealObjectSpace_UndoRedoFinished(object sender, UndoRedoFinishedEventArgs e)
        {
            if (m_undoRedoFinished != null)
                m_undoRedoFinished(sender, e);
        }

        private void RealObjectSpace_TransientModeChanged(object sender, TransientModeChangedEventArgs e)
        {
            if (m_transientModeChanged != null)
                m_transientModeChanged(sender, e);
        }

        private void RealObjectSpace_Cleared(object sender, EventArgs e)
        {
            if (m_cleared != null)
                m_cleared(sender, e);
        }

        #endregion

        #region ObjectSapce specific

        /// <summary>
        /// Check the object's persistency state and start tracking it.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        internal Bentley.RalmeNo.Objects.Engine.ObjectKeyInternal CheckAndStartTracking(object obj)
        {
            // Goes to the engine field directly rather than through the property.
            return m_realObjectSpace.CheckAndStartTracking(obj);
        }

        public delegate string CurrentToolDelegate();
        /// <summary>
        /// Static, so one delegate is shared by every wrapper.
        /// </summary>
        static CurrentToolDelegate s_CurrentToolDelegate;
        /// <summary>
        /// Gets or sets the current tool displayed in the Change Summary dialog.
        /// </summary>
        public static CurrentToolDelegate CurrentTool
        {
            get { return s_CurrentToolDelegate; }
            set { s_CurrentToolDelegate = value; }
        }

        #endregion

        #region IObjectSpace Members

        public IEnumerable<object> GetObjects(IEnumerable<ObjectKey> ecKeys)
        {
            return RealObjectSpace.GetObjects(ecKeys);
        }

        public ObjectSet GetObjectSet(Type type)
        {
            return RealObjectSpace.GetObjectSet(type);
        }

        public ObjectSet GetCachedObjectSet(Type type)
        {
            return RealObjectSpace.GetCachedObjectSet(type);
        }

        public ObjectSet GetObjectSet(ModelScanningCriteria criteria, ObjectTypeFilter filter)
        {
            return RealObjectSpace.GetObjectSet(criteria, filter);
        }

        public ObjectSet GetObjectSet(ObjectTypeFilter filter)
        {
            return RealObjectSpace.GetObjectSet(filter);
        }

        /// <summary>
        /// Virtual so subclasses can change how a transaction is closed.
        /// </summary>
        public virtual void CloseCurrentTransaction()
        {
            RealObjectSpace.CloseCurrentTransaction();
        }

        public IECSchema[] Schemas
        {
            get
            {
                return RealObjectSpace.Schemas;
            }
        }

        public bool NoException
        {
            get
            {
                return RealObjectSpace.NoException;
            }
        }

        public Type GetCLRType(IECClass ecClass)
        {
            return RealObjectSpace.GetCLRType(ecClass);
        }

        public void Dump()
        {
            RealObjectSpace.Dump();
        }

        /// <summary>
        /// Unless overridden, returns the engine's isolated copy itself, not a new wrapper around
        /// it.
        /// </summary>
        public virtual IObjectSpace GetIsolated()
        {
            return RealObjectSpace.GetIsolated();
        }

        public ModelIntegrityReport CheckIntegrity(object obj, bool checkPersistence)
        {
            return RealObjectSpace.CheckIntegrity(obj, checkPersistence);
        }

        public void EraseAll()
        {
            RealObjectSpace.EraseAll();
        }

        public virtual void StartTransientMode()
        {
            RealObjectSpace.StartTransientMode();
        }

        public virtual void PersistTransients()
        {
            RealObjectSpace.PersistTransients();
        }

        public virtual void ReleaseTransients()
        {
            RealObjectSpace.ReleaseTransients();
        }

        public void DetachTransientObject(object obj)
        {
            RealObjectSpace.DetachTransientObject(obj);
        }

        public IEnumerable<IECInstance> GetTransientECInstances()
        {
            return RealObjectSpace.GetTransientECInstances();
        }

        public void Scan(object rootObject, IObjectScannerHandler handler)
        {
            RealObjectSpace.Scan(rootObject, handler);
        }

        public bool IsRelatedTo(IObjectSpace objectSpace)
        {
            return RealObjectSpace.IsRelatedTo(objectSpace);
        }

        public bool IsMasterObjectSpace
        {
            get { return RealObjectSpace.IsMasterObjectSpace; }
        }

        public bool IsDisposed
        {
            // m_disposed is tested first; after an explicit dispose the engine reference is null,
            // and the short-circuit avoids touching it.
            get { return m_disposed || RealObjectSpace.IsDisposed; }
        }

        /// <summary>
        /// StartBulkMode and PersistBulk form a pair; ModelEntityHandlerManager calls them at the
        /// start and end of an agenda operation.
        /// </summary>
        public void StartBulkMode()
        {
            RealObjectSpace.StartBulkMode();
        }

        public void PersistBulk()
        {
            RealObjectSpace.PersistBulk();
        }

        /// <summary>
        /// Forwards to the engine's variant that persists the bulk changes without dependency
        /// processing.
        /// </summary>
        public void PersistBulkNoDependencyProcessing()
        {
            RealObjectSpace.PersistBulkNoDependencyProcessing();
        }

        public bool ReadOnly
        {
            get { return RealObjectSpace.ReadOnly; }
        }

        #endregion

        #region Events


        /// <summary>
        /// Event that occurred when object space cleared.
        /// </summary>
        private event ClearedEventHandler m_cleared;
        /// <summary>
        /// Subscribers attach to the wrapper's private event, which the engine handlers raise.
        /// Their lifetime is therefore tied to the wrapper, not the engine.
        /// </summary>
        public event ClearedEventHandler Cleared
        {
            add { m_cleared += value; }
            remove { m_cleared -= value; }
        }

        /// <summary>
        /// Event that occurred when object space content changes.
        /// </summary>
        private event ObjectsChangedEventHandler m_objectsChanged;
        public event ObjectsChangedEventHandler ObjectsChanged
        {
            add { m_objectsChanged += value; }
            remove { m_objectsChanged -= value; }
        }

        private event TransientModeChangedEventHandler m_transientModeChanged;
        public event TransientModeChangedEventHandler TransientModeChanged
        {
            add { m_transientModeChanged += value; }
            remove { m_transientModeChanged -= value; }
        }

        /// <summary>
        /// Event that occurred when end undo and redo transaction in the current block.
        /// </summary>
        private event EventHandler<UndoRedoFinishedEventArgs> m_undoRedoFinished;
        public event EventHandler<UndoRedoFinishedEventArgs> UndoRedoFinished
        {
            add { m_undoRedoFinished += value; }
            remove { m_undoRedoFinished -= value; }
        }

        #endregion

        #region Member variables

        /// <summary>
        /// Real object space used by the engine
        /// </summary>
        private Bentley.RalmeNo.Objects.Engine.ObjectSpace m_realObjectSpace;

        #endregion

        #region IObjectSpace Members


        public void SetRuleEvaluatorFilter(RuleEvaluatorFilter ruleFilter)
        {
            RealObjectSpace.SetRuleEvaluatorFilter(ruleFilter);
        }

        public void ReleaseFilteredRules()
        {
            RealObjectSpace.ReleaseFilteredRules();
        }

        public void RepairAll()
        {
            RealObjectSpace.RepairAll();
        }

        public string GetDynamicInstanceId(ObjectKey ecKey)
        {
            return RealObjectSpace.GetDynamicInstanceId(ecKey);
        }

        /// <summary>
        /// Virtual so subclasses can add their own steps around persisting an object's changes.
        /// </summary>
        public virtual void PersistChanges(object obj)
        {
            RealObjectSpace.PersistChanges(obj);
        }

        public object GetObject(ObjectKey ecKey)
        {
            return RealObjectSpace.GetObject(ecKey);
        }

        public ModelLightweightClass GetECClass(Type clrType)
        {
            return RealObjectSpace.GetECClass(clrType);
        }

        public ObjectKey GetObjectKey(object obj)
        {
            return RealObjectSpace.GetObjectKey(obj);
        }

        public void MarkForDeletion(object obj)
        {
            RealObjectSpace.MarkForDeletion(obj);
        }

        public bool IsMarkForDeletion(object obj)
        {
            return RealObjectSpace.IsMarkForDeletion(obj);
        }

        public ModelIntegrityReport GetInstanceReport(object obj)
        {
            return RealObjectSpace.GetInstanceReport(obj);
        }

        public TransactionState CurrentTransactionState
        {
            get { return RealObjectSpace.CurrentTransactionState; }
        }

        public IEnumerable<ObjectChangeInfo> GetParentsChangeInfos(ObjectChangeInfo chg)
        {
            return RealObjectSpace.GetParentsChangeInfos(chg);
        }

        public bool IsTracked(object obj)
        {
            return RealObjectSpace.IsTracked(obj);
        }

        public bool IsReadOnly(object obj)
        {
            return RealObjectSpace.IsReadOnly(obj);
        }

        public bool IsNative(object obj)
        {
            return RealObjectSpace.IsNative(obj);
        }

        public IECInstance GetHWInstance(ObjectKey objectKey)
        {
            return RealObjectSpace.GetHWInstance(objectKey);
        }

        public Bentley.ECObjects.Lightweight.LightweightInstance GetLWInstance(ObjectKey objectKey)
        {
            return RealObjectSpace.GetLWInstance(objectKey);
        }


        public bool IsObjectDeleted(ObjectKey key)
        {
            return RealObjectSpace.IsObjectDeleted(key);
        }

        public bool IsObjectUnresolved(object obj)
        {
            return RealObjectSpace.IsObjectUnresolved(obj);
        }


        private event ObjectChangeEventHandler m_objectChanged;
        public event ObjectChangeEventHandler ObjectChanged
        {
            add { m_objectChanged += value; }
            remove { m_objectChanged -= value; }
        }

        #endregion

        #region IObjectSpace Members


        /// <summary>
        /// StartDynamicTransaction takes the stop check; either End call or the Suspend/Resume pair
        /// follows it on the same engine space.
        /// </summary>
        public void StartDynamicTransaction(CheckStopProcessingRule checkStop)
        {
            RealObjectSpace.StartDynamicTransaction(checkStop);
        }

        public void EndDynamicTransaction()
        {
            RealObjectSpace.EndDynamicTransaction();
        }

        public void EndDynamicTransactionAndMergeChanges()
        {
            RealObjectSpace.EndDynamicTransactionAndMergeChanges();
        }

        public void SuspendDynamicTransaction()
        {
            RealObjectSpace.SuspendDynamicTransaction();
        }

        public void ResumeDynamicTransaction()
        {
            RealObjectSpace.ResumeDynamicTransaction();
        }

        #endregion

        #region IObjectTracker Members

        /// <summary>
        /// The type parameter is named Type, so inside these two methods it hides System.Type.
        /// </summary>
        public bool TryGetExtendedData<Type>(object obj, out Type data) where Type : class
        {
            return RealObjectSpace.TryGetExtendedData<Type>(obj, out data);
        }

        public void SetExtendedData<Type>(object obj, IExtendedDataProvider<Type> data) where Type : class
        {
            RealObjectSpace.SetExtendedData<Type>(obj, data);
        }

        public IObjectSpace ObjectSpace_TempDoNotUse
        {
            get { return RealObjectSpace.ObjectSpace_TempDoNotUse; }
        }

        public Bentley.ECSystem.Repository.RepositoryConnection ECConnection
        {
            get { return RealObjectSpace.ECConnection; }
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Set by Dispose(bool) on both the explicit and finalizer paths, so cleanup never runs
        /// twice.
        /// </summary>
        private bool m_disposed;
        /// <summary>
        /// Runs at most once. An explicit dispose unhooks the engine events, disposes the engine
        /// space and drops the reference. After that, every member that dereferences
        /// RealObjectSpace throws, while IsDisposed reports true. The finalizer path skips the engine, which
        /// may already be finalized.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!m_disposed)
            {
                if (disposing)
                {
                    m_realObjectSpace.Cleared -= RealObjectSpace_Cleared;
                    m_realObjectSpace.TransientModeChanged -= RealObjectSpace_TransientModeChanged;
                    m_realObjectSpace.UndoRedoFinished -= RealObjectSpace_UndoRedoFinished;
                    m_realObjectSpace.ObjectsChanged -= RealObjectSpace_ObjectsChanged;
                    m_realObjectSpace.ObjectChanged -= RealObjectSpace_ObjectChanged;
                    m_realObjectSpace.Dispose();
                    m_realObjectSpace = null;
                }
                m_disposed = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // The finalizer is suppressed because the explicit path has already released the
            // engine space.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Runs Dispose(false), which only sets the flag and leaves the engine space alone.
        /// </summary>
        ~ObjectSpaceEncapsulation()
        {
            Dispose(false);
        }

        #endregion

        #region IObjectSpace Members


        public ModelIntegrityReport RefetchInstanceReport(object obj)
        {
            return RealObjectSpace.RefetchInstanceReport(obj);
        }

        #endregion

        #region IObjectSpace Members


        public void SuspendDependencyProcessing()
        {
            RealObjectSpace.SuspendDependencyProcessing();
        }

        public void ResumeDependencyProcessing()
        {
            RealObjectSpace.ResumeDependencyProcessing();
        }

        #endregion
        #region IObjectSpace Members

        public DataAccess.DataConnection Connection { get { return RealObjectSpace.Connection; } }

        #endregion

        #region IObjectTracker Members

        /// <summary>
        /// Implemented explicitly, so pinning is reachable only through an IObjectTracker
        /// reference.
        /// </summary>
        void IObjectTracker.PinObject(object obj)
        {
            RealObjectSpace.PinObject(obj);
        }

        #endregion

        uint IObjectTracker.ID
        {
            get { return RealObjectSpace.ID; }
        }

        /// <summary>
        /// The null check lets ClearAll run harmlessly after an explicit dispose, unlike the
        /// members that forward unchecked.
        /// </summary>
        void IObjectSpace.ClearAll()
        {
            if (RealObjectSpace != null)
                RealObjectSpace.ClearAll();
            return;
        }
    }
}
