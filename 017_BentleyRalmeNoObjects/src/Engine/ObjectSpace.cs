using Bentley.ECObjects.Instance;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.Logs;
using Bentley.ECSystem;
using Bentley.ECSystem.Repository;
using Bentley.ECObjects.Lightweight;
using Bentley.Logging;
using Bentley.ECObjects.Instance.Validation;
using Bentley.ECObjects.Instance.Filtering;
using Bentley.ECObjects;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.Collections;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Abstract base class. Subclasses supply Context, Master, ClearAll, GetIsolated and Dispose.
    /// All tracking, mode switching and commit logic lives here and reads the subclass's Context
    /// for its mapper, its schemas and its list of rule handlers.
    /// </summary>
    internal abstract class ObjectSpace
        : IObjectSpace, IObjectTracker, IDisposable
    {
        #region Private API
        /// <summary>
        /// Created by the first PersistChanges call made while change-set building is suspended,
        /// then drained by ReleaseChangeSetBuild or PostProcessCommit. Null means nothing has been
        /// buffered since the last release of bulk mode.
        /// </summary>
        private ObjectSpace.BulkInstancesBuffer m_instancesToAddToChangeSet;
        /// <summary>
        /// Ordered buffer of instances whose persistence was requested in bulk mode or while rules
        /// run, with no key stored twice. It is also indexed by EC class so object-set queries can
        /// pick out the pending instances of one class.
        /// </summary>
        private class BulkInstancesBuffer
        {
            /// <summary>
            /// Primary store keyed by object key. The first Instance added for a key is kept, and
            /// later adds with the same key are ignored.
            /// </summary>
            private Dictionary<ObjectKeyInternal, Instance> m_instancesToAddToChangeSet;
            /// <summary>
            /// Per-class lists of keys in insertion order. Each key appears once, because Add only
            /// indexes keys that are new to the primary store.
            /// </summary>
            private Dictionary<IECClass, List<ObjectKeyInternal>> m_ecClassObjectKeyListMap;

            /// <summary>
            /// Creates both maps on first use. Example: adding k1 of class A, then k2 of class B,
            /// then k1 again stores two instances and builds A→[k1], B→[k2]; the repeated add
            /// changes nothing.
            /// </summary>
            public void Add(ObjectKeyInternal ecKey, Instance inst)
            {
                if (m_instancesToAddToChangeSet == null)
                {
                    m_instancesToAddToChangeSet = new Dictionary<ObjectKeyInternal, Instance>();
                }

                if (!m_instancesToAddToChangeSet.ContainsKey(ecKey))
                {
                    m_instancesToAddToChangeSet.Add(ecKey, inst);

                    if (m_ecClassObjectKeyListMap == null)
                    {
                        m_ecClassObjectKeyListMap = new Dictionary<IECClass, List<ObjectKeyInternal>>();
                    }

                    List<ObjectKeyInternal> objectKeys;
                    // Groups the key under the ECClass the instance reports at the moment it is
                    // added.
                    if (!m_ecClassObjectKeyListMap.TryGetValue(inst.ECClass, out objectKeys))
                    {
                        objectKeys = new List<ObjectKeyInternal>();
                        m_ecClassObjectKeyListMap.Add(inst.ECClass, objectKeys);
                    }
                    objectKeys.Add(ecKey);
                }
            }

            /// <summary>
            /// Iterator. A null class yields every buffered instance. Otherwise it yields, in
            /// insertion order, the instances filed under that exact class key, and nothing if no
            /// class has been indexed yet.
            /// </summary>
            public IEnumerable<Instance> GetForClass(IECClass cl)
            {
                if (cl == null)
                {
                    // Reads through Instances, which accesses the primary map directly, so this
                    // path needs Add to have run at least once.
                    foreach (Instance inst in Instances)
                    {
                        yield return inst;
                    }
                }
                else
                {
                    if (m_ecClassObjectKeyListMap == null)
                    {
                        yield break;
                    }

                    List<ObjectKeyInternal> objectKeys;
                    if (m_ecClassObjectKeyListMap.TryGetValue(cl, out objectKeys))
                    {
                        foreach (ObjectKeyInternal objectKey in objectKeys)
                        {
                            yield return m_instancesToAddToChangeSet[objectKey];
                        }
                    }
                }
            }

            /// <summary>
            /// Exposes the live value collection of the dictionary, not a copy, so the buffer must
            /// not be added to while a caller enumerates it.
            /// </summary>
            public IEnumerable<Instance> Instances
            {
                get
                {
                    return m_instancesToAddToChangeSet.Values;
                }
            }

            /// <summary>
            /// Empties both maps but keeps the map objects. Both must already exist, which holds
            /// whenever Add has run.
            /// </summary>
            public void Clear()
            {
                m_instancesToAddToChangeSet.Clear();
                m_ecClassObjectKeyListMap.Clear();
            }
        }

        /// <summary>
        /// Number taken from the static m_nextId counter when the space is built. IsTracked
        /// compares it with InstanceIdDescriptor.ObjectSpaceId, and ToString prints it.
        /// </summary>
        private uint m_id;
        /// <summary>
        /// Bulk flag. While it is true, PersistChanges(key) buffers the instance instead of
        /// building and processing a change set. StartBulk, ApplyBusinessRules and
        /// PostProcessCommit set it; ReleaseChangeSetBuild and PostProcessCommit clear it.
        /// </summary>
        private bool m_suspendChangeSetBuild = false;
        /// <summary>
        /// True only while PostProcessCommit runs the handlers' post-commit step. Its negation is
        /// passed to Master.PostProcessSynchronization.
        /// </summary>
        private bool m_inPostCommit = false;
        /// <summary>
        /// Forwarded to every handler's ProcessWave. It is set only for the duration of
        /// PersistBulk(false).
        /// </summary>
        private bool m_noDependencyProcessing;
        /// <summary>
        /// Holds the exception built when a rule handler rejects a wave with HaveThrow set.
        /// PersistChanges(object) resets it before persisting and throws it afterwards.
        /// </summary>
        private PersistChangeException m_persistChangeException = null;
        /// <summary>
        /// Depth of nested in-memory waves. Zero means the outermost ProcessChangeSet call, the
        /// only level that pre-extends and extends graphics; ApplyBusinessRules treats values above
        /// 1 as nested waves.
        /// </summary>
        private int m_inMemoryWaveCount = 0;
        /// <summary>
        /// Accumulated transient change set. MergeChangeSet fills it while m_inMemory is true;
        /// PersistTransients or the direct-commit path commits it, and it is reset to null
        /// afterwards.
        /// </summary>
        private InternalChangeSet m_changeSetToPersist = null;
        /// <summary>
        /// During a dynamic transaction, holds the transient change set that was active when
        /// dynamics began. EndDynamics restores it, and EndDynamicsAndMergeChanges merges the
        /// dynamic changes into it.
        /// </summary>
        private InternalChangeSet m_savedChangeSetToPersist = null;
        /// <summary>
        /// Upper bound on m_inMemoryWaveCount, checked in ProcessChangeSetInMemory.
        /// </summary>
        private const int MaxMemoryWaveCount = 200000;
        /// <summary>
        /// True in transient and dynamic modes and for the duration of a direct commit. It routes
        /// ProcessChangeSet to the merging branch and selects the Transient processing mode for
        /// dependency cycles.
        /// </summary>
        private bool m_inMemory = false;
        private const string IS_UNRESOLVED_STATE = "IS_UNRESOLVED_STATE";
        /// <summary>
        /// Set by InternalDispose. From then on every CheckDisposed call throws.
        /// </summary>
        private bool m_disposed = false;
        /// <summary>
        /// True only while the broker commit call runs. While it is set, SynchronizeCachedInstances
        /// skips its instance and relationship synchronization and only builds, and optionally
        /// raises, the change list.
        /// </summary>
        private bool m_inCommitChangeSet = false;
        /// <summary>
        /// True while PostProcessCommitChangeSet runs. It has the same effect on
        /// SynchronizeCachedInstances as m_inCommitChangeSet.
        /// </summary>
        private bool m_inPostProcessSynchronization = false;
        /// <summary>
        /// Backs NoException and SuppressExceptions. CheckIntegrity sets it for the duration of one
        /// report lookup.
        /// </summary>
        private bool m_noException = false;
        /// <summary>
        /// Created when a dynamic transaction starts or restarts and cleared by EndDynamics.
        /// UndoDynamicTransactionChanges restores the instances captured in it.
        /// </summary>
        private DynamicTransactionSnapshot m_dynamicTransactionSnapshot = null;
        /// <summary>
        /// Mode that was active before the first StartDynamics, either DirectCommit or Transient;
        /// EndDynamics returns to it.
        /// </summary>
        private TransactionMode m_modeBeforeDynamics;
        /// <summary>
        /// Connection given at construction. Connection and DataConnection both return it, and its
        /// broker performs every query and commit made here.
        /// </summary>
        private DataConnection m_dataConnection;
        /// <summary>
        /// Instance-id prefix that IsNative tests with StartsWith against the whole id, not against
        /// one split field.
        /// </summary>
        private const string IMPLICITPROVIDER_ID_PREFIX = ":5961"; //IMPLICIT:CONTENTID:JOBID:INSTANCEID
        /// <summary>
        /// Filter passed to each handler's PreProcessDependencyCycle. It is set through
        /// IObjectSpace.SetRuleEvaluatorFilter and is null until then.
        /// </summary>
        private RuleEvaluatorFilter m_ruleEvaluatorFilter;
        /// <summary>
        /// Shared counter starting at 1. Each constructor takes the current value and increments
        /// it, so spaces get ids 1, 2, 3 in creation order.
        /// </summary>
        private static uint m_nextId = 1u;

        /// <summary>
        /// Registry of every tracked or looked-up instance, keyed by object key.
        /// GetInstanceInternal adds entries on a miss, UpdateKey re-keys them, and ClearInstances
        /// replaces the registry with a new dictionary or with null.
        /// </summary>
        private System.Collections.Generic.IDictionary<ObjectKeyInternal, Instance> m_instances = new ChunkyDictionary<ObjectKeyInternal, Instance>();

        /// <summary>
        /// Cache of QualifiedInstanceId objects per key and per associated string, so repeated
        /// requests return the same object. UpdateKey moves an entry to the new key and rewrites
        /// the ids it holds.
        /// </summary>
        private System.Collections.Generic.IDictionary<ObjectKeyInternal, IDictionary<string, QualifiedInstanceId>> m_qualifiedIds
            = new ChunkyDictionary<ObjectKeyInternal, IDictionary<string, QualifiedInstanceId>>();

        /// <summary>
        /// Keys pinned through PinObject. The set is cleared after each PersistChanges(key) that is
        /// not buffered, and when bulk mode is released; IsPinned reports membership.
        /// </summary>
        private HashSet<ObjectKeyInternal> m_pinnedInstances = new HashSet<ObjectKeyInternal>();

        /// <summary>
        /// Visited set for Scan. It holds each root reached during the current scan and is cleared
        /// when the scan completes.
        /// </summary>
        private System.Collections.Generic.IDictionary<ObjectKeyInternal, Object> m_dumpedInstances = new ChunkyDictionary<ObjectKeyInternal, Object>();

        /// <summary>
        /// Current Mode and Status, exposed through IObjectTracker.CurrentTransactionState. Only
        /// the transition handler and the helpers it calls change them.
        /// </summary>
        private TransactionState m_processingState = new TransactionState();

        /// <summary>
        /// Logger switches from this transient logger to the persisting one while
        /// ProcessRepositoryChanges runs, and back in its finally block.
        /// </summary>
        private static Logger s_loggerTransient = new Logger("Objects.Engine.ObjectSpace.Transient");
        private static Logger s_loggerPersisting = new Logger("Objects.Engine.ObjectSpace.Persisting");

        /// <summary>
        /// The property is static, so the switch made in ProcessRepositoryChanges affects logging
        /// for every object space until it is restored.
        /// </summary>
        internal static Logger Logger { get; private set; } = s_loggerTransient;

        internal static Logger ListLogger { get; } = new Logger("Objects.Engine.ObjectSpace.List");

        internal static Logger UndoRedoLogger { get; } = new Logger("Objects.Engine.ObjectSpace.UndoRedo");

        /// <summary>
        /// Callback given to StartDynamicTransaction and passed to each handler's ProcessWave. It
        /// is cleared when dynamics end.
        /// </summary>
        private event CheckStopProcessingRule CheckStop;
        /// <summary>
        /// Keeps CheckStop across SuspendDynamicTransaction so that ResumeDynamicTransaction can
        /// reinstate it.
        /// </summary>
        private event CheckStopProcessingRule m_checkStopBeforeSuspend;

        /// <summary>
        /// Assigns the next id and registers the space in ObjectSpacesDictionary; InternalDispose
        /// later asks that dictionary to drop it.
        /// </summary>
        protected ObjectSpace(DataConnection dataConnection)
        {
            m_dataConnection = dataConnection;
            m_id = m_nextId++;

            ObjectSpacesDictionary.Instance.Add(this);
            CheckStop = null;
        }

        protected internal abstract void ClearAll();

        internal abstract Context Context
        {
            get;
        }

        public abstract IObjectSpace GetIsolated();

        public abstract void Dispose();

        internal abstract MasterObjectSpace Master
        {
            get;
        }

        /// <summary>
        /// Explicit interface member that forwards to the abstract ClearAll of the subclass.
        /// </summary>
        void IObjectSpace.ClearAll()
        {
            ClearAll();
        }

        IObjectSpace IObjectTracker.ObjectSpace_TempDoNotUse
        {
            get
            {
                return this;
            }
        }

        public DataConnection Connection
        {
            get
            {
                return m_dataConnection;
            }
        }

        protected internal DataConnection DataConnection
        {
            get
            {
                return m_dataConnection;
            }
        }

        /// <summary>
        /// DisableDependencyChanges and EnableDependencyChanges toggle m_noDependencyProcessing
        /// around PersistBulk(false).
        /// </summary>
        private void DisableDependencyChanges()
        {
            m_noDependencyProcessing = true;
        }

        private void EnableDependencyChanges()
        {
            m_noDependencyProcessing = false;
        }

        /// <summary>
        /// Allowed only from DirectCommit outside bulk mode, so transient mode cannot start with
        /// buffered instances pending. It sets Processing status, the in-memory flag and Transient
        /// mode.
        /// </summary>
        private void InitTransientMode()
        {
            if (m_processingState.Mode != TransactionMode.DirectCommit || m_suspendChangeSetBuild)
            {
                throw ThrowingPolicy.Apply(new InvalidOperationException("Cannot start transient mode if not in normal mode."));
            }
            m_processingState.Status = TransactionStatus.Processing;
            m_inMemory = true;
            m_processingState.Mode = TransactionMode.Transient;
        }

        /// <summary>
        /// Discards transient work by rolling the registry back for every instance in the
        /// accumulated change set. The finally block then drops the set and returns to DirectCommit
        /// with Processing status, even if the rollback throws; with no change set the rollback is
        /// skipped but the reset still runs.
        /// </summary>
        private void ReleaseTransientMode()
        {
            if (m_processingState.Mode != TransactionMode.Transient)
            {
                throw ThrowingPolicy.Apply(new TransientModeException("Impossible to ReleaseTransient: You have not called StartTransientMode() before."));
            }
            // Checked after the mode test, so a disposed space in the wrong mode reports the mode
            // error first.
            CheckDisposed();
            try
            {
                if (m_changeSetToPersist == null)
                {
                    return;
                }
                RestoreStateBeforeTransient(m_changeSetToPersist);
            }
            finally
            {
                m_changeSetToPersist = null;
                m_inMemory = false;
                m_processingState.Mode = TransactionMode.DirectCommit;
                m_processingState.Status = TransactionStatus.Processing;
            }
        }

        /// <summary>
        /// Common tail of both ways of ending dynamics: clears the saved set and the snapshot, then
        /// returns to the mode that was active before dynamics.
        /// </summary>
        private void EndDynamics()
        {
            m_savedChangeSetToPersist = null;
            m_dynamicTransactionSnapshot = null;
            m_processingState.Status = TransactionStatus.Processing;
            // If dynamics began from DirectCommit, the transient mode that StartDynamics opened
            // must be released. ReleaseTransientMode insists on Transient mode, so the mode is set
            // to Transient just before the call.
            if (m_modeBeforeDynamics != TransactionMode.Transient)
            {
                m_processingState.Mode = TransactionMode.Transient;
                ReleaseTransientMode();
            }
            // When dynamics began in Transient mode this restores Transient, leaving the outer
            // transient session open with its change set.
            m_processingState.Mode = m_modeBeforeDynamics;
            CheckStop = null;
        }

        /// <summary>
        /// Single state machine for all mode changes. StartTransient runs from DirectCommit;
        /// PersistTransients and ReleaseTransient from Transient; StartDynamics from DirectCommit,
        /// Transient or Dynamics; EndDynamics, EndDynamicsAndMergeChanges and CheckStop from
        /// Dynamics. StartBulk needs bulk mode off and EndBulk needs it on. Invalid transitions
        /// throw through ThrowingPolicy.
        /// </summary>
        private void HandlePersistenceModeTransition(PersistenceModeTransition transition)
        {
            CheckDisposed();
            switch (transition)
            {
                case PersistenceModeTransition.StartTransient:
                    InitTransientMode();
                    break;
                case PersistenceModeTransition.PersistTransients:
                    {
                        if (m_processingState.Mode != TransactionMode.Transient)
                        {
                            throw ThrowingPolicy.Apply(new TransientModeException("Impossible to PersistTransients: You have not called StartTransientMode() before."));
                        }
                        CheckDisposed();
                        bool commitFailed = false;
                        InstanceChangeEventArguments args = null;
                        try
                        {
                            // A CheckStop or circular-dependency interruption during the session
                            // leaves the transient set uncommittable, so the registry is rolled
                            // back and nothing is committed.
                            if (m_processingState.Status != TransactionStatus.Processing)
                            {
                                RestoreStateBeforeTransient(m_changeSetToPersist);
                                commitFailed = true;
                            }
                            else
                            {
                                // Processing an empty set gives the rule handlers one more wave
                                // with no new changes, and runs graphics extension over the whole
                                // accumulated set before the commit.
                                InternalChangeSet changeSet = new InternalChangeSet(this);
                                PreProcessDependencyCycle(new DependencyCycleInfo(DependencyCycleInfo.ProcessingMode.Persisting), m_ruleEvaluatorFilter);
                                ProcessChangeSet(changeSet);
                                Logger.Log("PersistChanges: End");
                                // Either failure, no change set or a null result, only skips
                                // PostProcessCommit; the finally block below resets the mode in
                                // every case.
                                if (m_changeSetToPersist == null)
                                {
                                    commitFailed = true;
                                }
                                else
                                {
                                    args = CommitChangeSet(m_changeSetToPersist, false);
                                    if (args == null)
                                    {
                                        commitFailed = true;
                                    }
                                }
                            }
                        }
                        finally
                        {
                            // Runs even when the commit throws, so the space always leaves
                            // transient mode after PersistTransients.
                            m_changeSetToPersist = null;
                            m_inMemory = false;
                            m_processingState.Mode = TransactionMode.DirectCommit;
                            m_processingState.Status = TransactionStatus.Processing;
                        }
                        if (!commitFailed)
                        {
                            // Post-commit handlers run after the mode is back to DirectCommit.
                            // args is non-null here because commitFailed is false.
                            PostProcessCommit(args.GetChangeList(this, 0, true));
                        }
                        break;
                    }
                case PersistenceModeTransition.ReleaseTransient:
                    ReleaseTransientMode();
                    break;
                // Calling StartDynamics while already in Dynamics restarts the dynamic
                // transaction: its changes are undone and a fresh change set begins, while the
                // saved outer set and the mode from before dynamics are kept.
                case PersistenceModeTransition.StartDynamics:
                    if (m_processingState.Mode != TransactionMode.DirectCommit && m_processingState.Mode != TransactionMode.Transient && m_processingState.Mode != TransactionMode.Dynamics)
                    {
                        throw ThrowingPolicy.Apply(new TransientModeException("You need to be in transient mode to start a dynamic transaction."));
                    }
                    if (m_processingState.Mode == TransactionMode.Dynamics)
                    {
                        UndoDynamicTransactionChanges();
                        m_changeSetToPersist = new InternalChangeSet(this);
                    }
                    else
                    {
                        // First entry into dynamics: remembers the outer mode, opens transient
                        // mode if needed, parks the outer transient change set and starts an empty
                        // one for the dynamic changes.
                        m_modeBeforeDynamics = m_processingState.Mode;
                        if (m_processingState.Mode != TransactionMode.Transient)
                        {
                            InitTransientMode();
                        }
                        m_savedChangeSetToPersist = m_changeSetToPersist;
                        m_changeSetToPersist = new InternalChangeSet(this);
                    }
                    m_processingState.Mode = TransactionMode.Dynamics;
                    m_processingState.Status = TransactionStatus.Processing;
                    // The snapshot starts empty. AddAndGet and AddAndGetOnStartTracking fill it,
                    // and UndoDynamicTransactionChanges restores from it.
                    m_dynamicTransactionSnapshot = new DynamicTransactionSnapshot(this);
                    break;
                // Discards the dynamic changes and reinstates the outer change set before the
                // common tail.
                case PersistenceModeTransition.EndDynamics:
                    if (m_processingState.Mode != TransactionMode.Dynamics)
                    {
                        throw ThrowingPolicy.Apply(new TransientModeException("There is no dynamic transaction active."));
                    }
                    UndoDynamicTransactionChanges();
                    m_changeSetToPersist = m_savedChangeSetToPersist;
                    EndDynamics();
                    break;
                // Keeps the dynamic changes by merging them into the outer set, or by adopting
                // them when there is no outer set. When dynamics began from DirectCommit,
                // EndDynamics then releases transient mode, and that release rolls back this
                // merged set.
                case PersistenceModeTransition.EndDynamicsAndMergeChanges:
                    {
                        if (m_processingState.Mode != TransactionMode.Dynamics)
                        {
                            throw ThrowingPolicy.Apply(new TransientModeException("There is no dynamic transaction active."));
                        }
                        InternalChangeSet dynamicChanges = m_changeSetToPersist;
                        m_changeSetToPersist = m_savedChangeSetToPersist;
                        MergeChangeSet(dynamicChanges);
                        EndDynamics();
                        break;
                    }
                // Reached from ApplyBusinessRules when a handler reports Stopped. It marks the
                // status so later in-memory waves skip rule processing; outside Dynamics it
                // throws.
                case PersistenceModeTransition.CheckStop:
                    if (m_processingState.Mode != TransactionMode.Dynamics)
                    {
                        throw ThrowingPolicy.Apply(new TransientModeException("There is no dynamic transaction active."));
                    }
                    m_processingState.Status = TransactionStatus.InterruptedByCheckStop;
                    Logger.Log("ApplyBusinessRules: stopped");
                    break;
                // Fatal in DirectCommit. Otherwise it marks the status, after which
                // PersistChanges(key), ReleaseChangeSetBuild and ProcessChangeSet do nothing and
                // PersistTransients rolls back.
                case PersistenceModeTransition.CircularDependency:
                    if (m_processingState.Mode == TransactionMode.DirectCommit)
                    {
                        throw ThrowingPolicy.Apply(new PersistChangeException("Circular Dependency detected in Direct Mode."));
                    }
                    m_processingState.Status = TransactionStatus.InterruptedByCircularDependency;
                    Logger.Log("Circular dependency detected");
                    break;
                // Sets the bulk flag. No mode is required, so bulk mode can run inside transient
                // mode, but not inside another bulk session.
                case PersistenceModeTransition.StartBulk:
                    if (m_suspendChangeSetBuild)
                    {
                        throw ThrowingPolicy.Apply(new InvalidOperationException("Bulk mode was already set."));
                    }
                    CheckDisposed();
                    SuspendChangeSetBuild();
                    break;
                // Prepares the handlers for a dependency cycle in the current processing mode,
                // then builds and processes one change set from everything buffered.
                case PersistenceModeTransition.EndBulk:
                    if (!m_suspendChangeSetBuild)
                    {
                        throw ThrowingPolicy.Apply(new InvalidOperationException("Bulk mode was not set."));
                    }
                    PreProcessDependencyCycle(new DependencyCycleInfo(m_inMemory ? DependencyCycleInfo.ProcessingMode.Transient : DependencyCycleInfo.ProcessingMode.Persisting), m_ruleEvaluatorFilter);
                    ReleaseChangeSetBuild();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Walks every instance in all models, registering each one and refreshing it from
        /// persistence. A corrupted orphan is either repaired or marked for deletion, and then
        /// persistence of its object graph is requested. RepairAll calls this inside transient and
        /// bulk mode, so those persist requests are only buffered here.
        /// </summary>
        private void RepairRepositoryModel()
        {
            // Exceptions propagate unless NoException is set, in which case the scan just stops at
            // the failing instance.
            try
            {
                ECQuery q = new ECQuery();
                q.SelectClause.SelectAllProperties = true;
                ModelScanningCriteria sc = new ModelScanningCriteria();
                sc.SetScanAllModels();
                List<Instance> l = new List<Instance>();

                // ElementsInAllPages pages through the whole result; the using block disposes the
                // results afterwards.
                using (var results = DataConnection.ObjectSpaceDataBroker.GetInstancesOfAnyClass(sc))
                {
                    foreach (var ecInst in results.ElementsInAllPages)
                    {
                        ObjectKeyInternal key = new ObjectKeyInternal(ecInst);
                        Instance inst = GetInstanceInternal(key, true);
                        inst.SetECInstanceFromPersistence(ecInst);
                        InternalChangeSet changeSet = new InternalChangeSet(this);

                        // Only instances that are both orphaned and reported corrupted are
                        // changed; the others are merely loaded into the registry.
                        if (inst.IsOrphan && inst.Report.Status == ModelIntegrityStatus.IsCorrupted)
                        {
                            if (!inst.Repair())
                            {
                                inst.MarkForDeletion();
                            }
                            PersistChanges(key, PersistDepth.ObjectGraph);
                        }
                    }
                }
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Opens transient and then bulk mode, and always closes them in reverse order.
        /// PersistBulk(true) processes the buffered repairs with dependency rules, and
        /// PersistTransients then commits everything.
        /// </summary>
        void IObjectSpace.RepairAll()
        {
            try
            {
                StartTransientMode();
                StartBulkMode();
                RepairRepositoryModel();
            }
            finally
            {
                PersistBulk(true);
                PersistTransients();
            }
        }

        internal uint ID
        {
            get { return m_id; }
        }

        uint IObjectTracker.ID
        {
            get { return ID; }
        }

        /// <summary>
        /// Example: a MasterObjectSpace with id 3 prints MasterObjectSpace::3.
        /// </summary>
        public override string ToString()
        {
            return GetType().Name + "::" + m_id;
        }

        /// <summary>
        /// Returns null instead of throwing, but only while SuppressExceptions is set.
        /// </summary>
        object IObjectTracker.GetObject(ObjectKey ecKey)
        {
            try
            {
                return GetObject(ecKey);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }
        }

        /// <summary>
        /// When the instance is not yet registered, the lookup requires a key whose id begins with
        /// ':'; otherwise GetInstanceInternal throws.
        /// </summary>
        internal object GetObject(ObjectKey ecKey)
        {
            CheckDisposed();
            return GetObjectInternal(ecKey, true);
        }

        /// <summary>
        /// Lazily loads one batch of ids with a single broker call. Each result is keyed by its
        /// lightweight form, registered or reused, filled from bulk persistence, and its CLR object
        /// yielded. The query stays open until enumeration ends.
        /// </summary>
        private IEnumerable<object> LoadObjects(IEnumerable<string> ids)
        {
            using (var results = m_dataConnection.ObjectSpaceDataBroker.GetInstancesByInstanceIds(ids))
            {
                foreach (var ecInst in results.ElementsInAllPages)
                {
                    Bentley.ECObjects.Instance.IECInstance lwInst = ModelLightweightClass.GetLightweightInstance(ecInst);
                    ObjectKeyInternal key = new ObjectKeyInternal(lwInst);
                    Instance i = GetInstanceInternal(key, true);
                    i.SetECInstanceFromBulkPersistence(ecInst);
                    yield return i.CLRObject;
                }
            }
        }

        IEnumerable<object> IObjectSpace.GetObjects(IEnumerable<ObjectKey> ecKeys)
        {
            try
            {
                return GetObjects(ecKeys);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }
        }

        /// <summary>
        /// Yields already-registered objects at once and batches the rest, loading them whenever
        /// more than 100 ids are pending and once more at the end. Because this is an iterator, the
        /// null check and the key checks only run when enumeration starts, not at the call.
        /// </summary>
        private System.Collections.Generic.IEnumerable<object> GetObjects(IEnumerable<ObjectKey> ecKeys)
        {
            if (ecKeys == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKeys"));
            }
            this.CheckDisposed();
            List<string> instanceIds = new List<string>();

            foreach (var ecKeyUnknown in ecKeys)
            {
                ObjectKeyInternal ecKey = ecKeyUnknown as ObjectKeyInternal;

                if (ecKey == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentException("Not a correct key"));
                }

                Instance existing = GetInstanceIfLoaded(ecKey);

                if (existing != null)
                {
                    yield return existing.CLRObject;
                }
                else
                {
                    instanceIds.Add(ecKey.InstanceId);
                    // A batch is flushed at 101 ids. Example: 250 unloaded keys give batches of
                    // 101, 101 and a final 48. Objects of a batch come after any loaded objects
                    // met earlier, so the output order can differ from the key order.
                    if (instanceIds.Count > 100)
                    {
                        foreach (var o in LoadObjects(instanceIds))
                        {
                            yield return o;
                        }

                        instanceIds.Clear();
                    }
                }
            }

            if (instanceIds.Count > 0)
            {
                foreach (var o in LoadObjects(instanceIds))
                {
                    yield return o;
                }
            }
        }

        /// <summary>
        /// Taken from the subclass's context, not from m_dataConnection.
        /// </summary>
        public Bentley.ECSystem.Repository.RepositoryConnection ECConnection
        {
            get
            {
                return Context.ECConnection;
            }
        }

        /// <summary>
        /// Resolves the key through the registry, creating a new entry when needed. An entry whose
        /// ECClass is still null yields null instead of an object; otherwise the CLR object is
        /// materialized on demand.
        /// </summary>
        internal object GetObjectInternal(ObjectKey ecKey, bool persisting)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }
            ObjectKeyInternal key = ecKey as ObjectKeyInternal;
            if (key == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentException("Not a correct key"));
            }
            Instance inst = GetInstanceInternal(key, persisting);

            if (inst.ECClass == null)
            {
                return null;
            }
            inst.LoadCLRObjectIfNotLoaded();
            return inst.CLRObject;
        }

        void IObjectTracker.PersistChanges(object obj)
        {
            try
            {
                CheckDisposed();
                PersistChanges(obj, PersistDepth.ObjectGraph);
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Starts tracking the object if needed and persists its whole object graph. A rule
        /// rejection recorded in m_persistChangeException is then turned into a thrown exception
        /// after the registry is dropped.
        /// </summary>
        private void PersistChanges(object obj, PersistDepth persistDepth)
        {
            //Relationships cannot be persisted, only relationship instances can
            if (obj is IModelRelationshipInfoHolder)
            {
                // A null obj is not an IModelRelationshipInfoHolder, so it passes this test and is
                // caught by the null check below.
                throw ThrowingPolicy.Apply(new ArgumentException("obj"));
            }
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            }
            // Reset first, so an exception left over from an earlier call is not thrown again.
            m_persistChangeException = null;
            ObjectKeyInternal ecKey = CheckAndStartTracking(obj);
            PersistChanges(ecKey, persistDepth);

            if (m_persistChangeException != null)
            {
                // ClearInstances(false) disposes every instance and sets the registry to null
                // rather than to an empty dictionary.
                ClearInstances(false);
                throw ThrowingPolicy.Apply(m_persistChangeException);
            }
        }

        /// <summary>
        /// Splits the id on ':' and tests the third field. Example: 'a:b:c12' with prefix 'c1'
        /// splits into a, b and c12 and returns true. 'a:b' has only two fields and returns false,
        /// as does a null or empty id.
        /// </summary>
        internal static Boolean InstanceIdMatchesPrefix(string instanceId, string prefix)
        {
            if (string.IsNullOrEmpty(instanceId))
            {
                return false;
            }

            string[] parts = instanceId.Split(':');
            if (parts.Length < 3)
            {
                return false;
            }

            return parts[2].StartsWith(prefix);
        }

        /// <summary>
        /// Drops every registered instance whose id matches the prefix and strips references to
        /// that prefix from all the others. Listeners hear about the detach while the removed keys
        /// are still registered. Removal happens afterwards, outside the loop over m_instances, so
        /// the dictionary is not changed while being read.
        /// </summary>
        internal void OnDetachReferenceInternal(string instanceIdPrefix)
        {
            List<ObjectKeyInternal> toRemove = new List<ObjectKeyInternal>();

            foreach (Instance inst in m_instances.Values)
            {
                if (inst.InstanceIdMatchesPrefix(instanceIdPrefix))
                {
                    toRemove.Add(inst.ObjectKey);
                }
                else
                {
                    inst.RevoveReferencesTo(instanceIdPrefix);
                }
            }

            OnReferencesChanged(ReferenceAttachOperation.Detach, toRemove);
            foreach (ObjectKeyInternal key in toRemove)
            {
                m_instances.Remove(key);
            }
        }

        /// <summary>
        /// Raises a single Attach change that carries no key list.
        /// </summary>
        internal void OnAttachReferenceInternal()
        {
            OnReferencesChanged(ReferenceAttachOperation.Attach, null);
        }

        /// <summary>
        /// The lookup does not require persistence, so an unregistered key gets a new entry instead
        /// of causing an error.
        /// </summary>
        void IObjectTracker.MarkForDeletion(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
                GetInstanceInternal(ecKey, false).MarkForDeletion();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        bool IObjectTracker.IsMarkForDeletion(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
                return GetInstanceInternal(ecKey, false).IsMarkedForDeletion;
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        /// <summary>
        /// A null object yields a fresh report holding one logged entry instead of an exception.
        /// Under SuppressExceptions any other failure returns a similar report.
        /// </summary>
        ModelIntegrityReport IObjectTracker.GetInstanceReport(object obj)
        {
            try
            {
                if (obj == null)
                {
                    ModelIntegrityReport modelIntegrityReport = new ModelIntegrityReport(this);
                    modelIntegrityReport.AddLog(true, null, "Report requested for a null/undefined object");
                    return modelIntegrityReport;
                }

                CheckDisposed();
                ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
                return GetInstanceInternal(ecKey, false).Report;
            }
            catch (Exception) when (SuppressExceptions)
            {
                ModelIntegrityReport modelIntegrityReport = new ModelIntegrityReport(this);
                modelIntegrityReport.AddLog(true, null, "Excpetion when reporting");
                return modelIntegrityReport;
            }
        }

        /// <summary>
        /// Like GetInstanceReport, but asks the instance to rebuild its report first.
        /// </summary>
        ModelIntegrityReport IObjectTracker.RefetchInstanceReport(object obj)
        {
            try
            {
                if (obj == null)
                {
                    ModelIntegrityReport modelIntegrityReport = new ModelIntegrityReport(this);
                    modelIntegrityReport.AddLog(true, null, "Report requested for a null/undefined object");
                    return modelIntegrityReport;
                }

                CheckDisposed();
                ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
                Instance inst = GetInstanceInternal(ecKey, false);
                inst.RefetchReport();

                return inst.Report;
            }
            catch (Exception) when (SuppressExceptions)
            {
                ModelIntegrityReport modelIntegrityReport = new ModelIntegrityReport(this);
                modelIntegrityReport.AddLog(true, null, "Excpetion when reporting");
                return modelIntegrityReport;
            }
        }

        /// <summary>
        /// On a suppressed exception the caller gets an empty set, never null.
        /// </summary>
        ObjectSet IObjectSpace.GetObjectSet(ModelScanningCriteria criteria, ObjectTypeFilter filter)
        {
            try
            {
                return GetObjectSet(filter, criteria, false);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return new ObjectSetInternal();
            }
        }

        ObjectSet IObjectSpace.GetObjectSet(ObjectTypeFilter filter)
        {
            try
            {
                return GetObjectSet(filter, null, false);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return new ObjectSetInternal();
            }
        }

        /// <summary>
        /// Adds pending, not yet committed instances to a query result: the outer dynamic set
        /// first, then the current transient set, then the bulk buffer. Range-based criteria skip
        /// all three, so pending changes never appear in range queries. A null class means all
        /// classes.
        /// </summary>
        private void GetOnSetInternal(ObjectSetInternal set, IECClass ecClass, ModelScanningCriteria criteria)
        {
            bool useRange = false;
            if (criteria != null && criteria.UseRange)
            {
                useRange = true;
            }

            if (m_savedChangeSetToPersist != null && !useRange)
            {
                m_savedChangeSetToPersist.GetOnSet(set, ecClass);
            }

            if (m_changeSetToPersist != null && !useRange)
            {
                m_changeSetToPersist.GetOnSet(set, ecClass);
            }

            if (m_instancesToAddToChangeSet != null && !useRange)
            {
                GetOnSetBulkInstances(set, ecClass);
            }
        }

        /// <summary>
        /// Null when the relationship instance carries no order id at the requested end; otherwise
        /// the id wrapped in an OrderIdHolder.
        /// </summary>
        internal static OrderIdHolder GetOrderId(IECRelationshipInstance instance, OrderedECRelationshipHelper.OrderEnd orderEnd)
        {
            long result = 0;
            if (OrderedECRelationshipHelper.TryGetRelationshipOrderId(instance, orderEnd, out result))
            {
                return new OrderIdHolder(result);
            }
            return null;
        }

        /// <summary>
        /// Fills the set from the repository and then overlays pending changes. For an any-type
        /// filter it first queries every class once. Then, for each mapped type, it either reuses
        /// keys cached on the master space or queries the type's heavyweight class, together with
        /// its native equivalent when there is one, and caches the keys it found.
        /// </summary>
        private void AddObjectsToSet(ObjectSetInternal set, ObjectTypeFilter filter, ModelScanningCriteria criteria, bool cached)
        {
            if (filter.AcceptAnyType)
            {
                using (var results = DataConnection.ObjectSpaceDataBroker.GetInstancesOfAnyClass(criteria))
                {
                    foreach (var ecInst in results.ElementsInAllPages)
                    {
                        Bentley.ECObjects.Instance.IECInstance lwInst = ModelLightweightClass.GetLightweightInstance(ecInst);
                        // Results with no lightweight form are skipped, and in this branch only
                        // instances whose CLR object is already loaded are added.
                        if (lwInst != null)
                        {
                            ObjectKeyInternal key = new ObjectKeyInternal(lwInst);
                            Instance inst = GetInstanceInternal(key, true);
                            inst.SetECInstanceFromPersistence(ecInst);

                            if (inst.IsObjectLoaded && !set.ContainsKey(inst.ObjectKey))
                            {
                                set.Add(inst.ObjectKey, inst.CLRObject);
                            }
                        }
                    }
                }
                this.GetOnSetInternal(set, null, criteria);
            }

            foreach (var type in filter.GetTypes())
            {
                var schema = Context.Mapper.GetECClass(type);
                if (schema != null)
                {
                    MasterObjectSpace mos = this.Master;
                    // A cached list with no keys counts as a miss and falls through to the
                    // repository query.
                    if (cached && mos != null)
                    {
                        List<ObjectKeyInternal> l = mos.GetCachedObjectSet(criteria, type);
                        if (l != null && l.Count > 0)
                        {
                            foreach (ObjectKeyInternal key in l)
                            {
                                Instance inst = GetInstanceInternal(key, true);
                                inst.LoadCLRObjectIfNotLoaded();
                                set.Add(inst.ObjectKey, inst.CLRObject);
                            }
                            GetOnSetInternal(set, schema, criteria);
                            // continue skips both the query and the cache update for this type.
                            continue;
                        }
                    }

                    QueryResults results = null;
                    List<ObjectKeyInternal> ol = new List<ObjectKeyInternal>();
                    try
                    {
                        IECClass ecClass = schema.HeavyweightClass;
                        IECClass nativeEc = schema.EquivalentNativeHeavyweightClass;
                        if (ecClass == null)
                        {
                            // The finally block still runs with results null, and the overlay and
                            // cache update for this type are skipped.
                            continue;
                        }

                        if (nativeEc == null)
                        {
                            results = DataConnection.ObjectSpaceDataBroker.GetInstancesByClass(ecClass, criteria);
                        }
                        else
                        {
                            results = DataConnection.ObjectSpaceDataBroker.GetInstancesByClasses(new IECClass[] { ecClass, nativeEc }, criteria);
                        }
                        foreach (var ecInst in results.ElementsInAllPages)
                        {
                            ObjectKeyInternal key = new ObjectKeyInternal(ecInst.InstanceId);
                            // Objects already in the set, for example from the any-type pass or an
                            // earlier type, are not added again and are not recorded in the cache
                            // list ol.
                            if (set.ContainsKey(key))
                            {
                                continue;
                            }
                            Instance inst = GetInstanceInternal(key, true);
                            ol.Add(key);
                            inst.SetECInstanceFromPersistence(ecInst);
                            set.Add(inst.ObjectKey, inst.CLRObject);
                        }
                    }
                    finally
                    {
                        if (results != null)
                            results.Dispose();
                    }
                    GetOnSetInternal(set, schema, criteria);
                    if (cached && mos != null)
                    {
                        // Caches only the keys this query added, so keys skipped as duplicates are
                        // missing from the cached list.
                        mos.AddCachedObjectSet(type, criteria, ol);
                    }
                }
            }
        }

        /// <summary>
        /// cached=true lets AddObjectsToSet read and write the master space's per-type key cache.
        /// </summary>
        private ObjectSet GetObjectSet(ObjectTypeFilter filter, ModelScanningCriteria criteria, bool cached)
        {
            CheckDisposed();
            ObjectSetInternal set = new ObjectSetInternal();

            AddObjectsToSet(set, filter, criteria, cached);

            return set;
        }

        /// <summary>
        /// Limited to the active model and never cached.
        /// </summary>
        ObjectSet IObjectSpace.GetObjectSet(Type type)
        {
            try
            {
                ObjectTypeFilter filter = new ObjectTypeFilter();
                filter.AddType(type);
                ModelScanningCriteria criteria = new ModelScanningCriteria();
                criteria.SetInActiveModel();

                return GetObjectSet(filter, criteria, false);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return new ObjectSetInternal();
            }
        }

        /// <summary>
        /// Cached variant. It limits the query to the active model only when the context uses the
        /// active connection; otherwise the default criteria apply.
        /// </summary>
        ObjectSet IObjectSpace.GetCachedObjectSet(Type type)
        {
            try
            {
                ObjectTypeFilter filter = new ObjectTypeFilter();
                filter.AddType(type);
                ModelScanningCriteria criteria = new ModelScanningCriteria();
                if (Context.IsActiveConnection)
                {
                    criteria.SetInActiveModel();
                }
                return GetObjectSet(filter, criteria, true);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return new ObjectSetInternal();
            }
        }

        /// <summary>
        /// Writes a framed listing of every registered instance to the current Logger, which is the
        /// persisting logger if this is called during ProcessRepositoryChanges.
        /// </summary>
        public void Dump()
        {
            CheckDisposed();
            Logger.Log("======================================================");
            Logger.Log("START DUMP of ObjectSpace");
            Logger.Log("======================================================");
            Logger.Log("Number of objects: {0}", m_instances.Count);
            foreach (Instance inst in m_instances.Values)
            {
                inst.Dump(Logger);
            }

            Logger.Log("======================================================");
            Logger.Log("END DUMP of ObjectSpace");
            Logger.Log("======================================================");
        }

        /// <summary>
        /// Returns the instance's stored report while NoException is on, so interface members
        /// called during the lookup swallow their exceptions. The finally block clears the flag
        /// even on error.
        /// </summary>
        public ModelIntegrityReport CheckIntegrity(object obj, bool checkPersistence)
        {
            CheckDisposed();
            try
            {
                NoException = true;
                ObjectKeyInternal key = GetObjectKeyInternal(obj, true, false);
                return GetInstanceInternal(key, false).Report;
            }
            finally
            {
                NoException = false;
            }
        }

        ObjectKey IObjectTracker.GetObjectKey(object obj)
        {
            try
            {
                return GetObjectKey(obj);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }

        }

        /// <summary>
        /// Key lookup that accepts deleted objects and objects of another space, unlike
        /// CheckIntegrity, which requires this space.
        /// </summary>
        internal ObjectKey GetObjectKey(object obj)
        {
            CheckDisposed();
            return GetObjectKeyInternal(obj, false, true);
        }

        /// <summary>
        /// Both flags pass straight to ObjectKeyInternal.GetKey, together with true for its third
        /// parameter.
        /// </summary>
        private ObjectKeyInternal GetObjectKeyInternal(object obj, bool checkSameObjectSpace, bool allowDeleted)
        {
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            }

            return ObjectKeyInternal.GetKey(obj, this, true, checkSameObjectSpace, allowDeleted);
        }

        /// <summary>
        /// Looks up or registers the source instance as persisted and delegates to it; firstOnly,
        /// withUnresolved and checkUnknown are passed through unchanged.
        /// </summary>
        private ObjectSet GetRelatedObjects(ObjectKey ecKey, DirectedRelationship relation, bool firstOnly, bool withUnresolved, bool checkUnknown)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            if (relation == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("relation"));
            }

            CheckDisposed();
            ObjectKeyInternal key = ecKey as ObjectKeyInternal;

            if (key == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            Instance inst = GetInstanceInternal(key, true);
            return inst.GetRelatedObjects(relation, firstOnly, withUnresolved, checkUnknown);
        }

        /// <summary>
        /// Includes unresolved related objects and skips the unknown check.
        /// </summary>
        internal ObjectSet GetRelatedObjectsWithUnresolved(ObjectKey ecKey, DirectedRelationship relation, bool firstOnly)
        {
            return GetRelatedObjects(ecKey, relation, firstOnly, true, false);
        }

        /// <summary>
        /// Iterator over raw relationship descriptors that the broker returns for the heavyweight
        /// form of the relation. Every unresolved target is yielded; a resolved target only the
        /// first time its key is seen. Example: targets k1, k1, u, u with u unresolved yield k1, u,
        /// u.
        /// </summary>
        internal IEnumerable<RawRelationshipDescriptor> GetRelationshipDescriptors(ObjectKey ecKey, DirectedRelationship relation)
        {
            ObjectKeyInternal ecKeyInternal = ecKey as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            Instance inst = GetInstanceInternal(ecKeyInternal, true);
            // The broker works with heavyweight classes, so the lightweight relationship class is
            // converted first while the direction is kept.
            DirectedRelationship heavyWeightRelation = new DirectedRelationship(
                ModelLightweightClass.GetHeavyweightRelationshipClass(relation.RelationshipClass), relation.RelatedDirection);

            HashSet<ObjectKey> keys = new HashSet<ObjectKey>();

            foreach (RelationDescriptor descriptor in DataConnection.ObjectSpaceDataBroker.GetRelatedInstances(inst.HWInstance,
                heavyWeightRelation,
                new ObjectSpaceDataBroker.GetRelatedInstanceOptions(false, true, true, true)
                ))
            {
                RawRelationshipDescriptor d = new RawRelationshipDescriptor(descriptor);
                ObjectKey o = d.TargetKey;

                if (o.IsUnresolved)
                {
                    yield return d;
                }
                else if (!keys.Contains(o))
                {
                    keys.Add(o);
                    yield return d;
                }
            }
        }

        /// <summary>
        /// Test if an object is associated to an unresolved persistence instance. 
        /// Log warning messages if the object has unresolved references.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        bool IObjectTracker.IsObjectUnresolved(object obj)
        {
            try
            {
                return IsObjectUnresolved(obj);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        /// <summary>
        /// Looks up the instance without requiring persistence. When it has unresolved references,
        /// each matching log message of a fresh integrity report is sent as an error notification
        /// before true is returned.
        /// </summary>
        public bool IsObjectUnresolved(object obj)
        {
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            CheckDisposed();
            ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, this, true);

            // Guards against GetKey returning null for an object it cannot key.
            if (key == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            bool result = GetInstanceInternal(key, false).HasUnresolvedReferences;

            if (result)
            {
                foreach (string message in CheckIntegrity(obj, false).GetLogMessages(key, true, true))
                {
                    NotificationManager.OutputErrorMessage(message);
                }
            }

            return result;
        }

        /// <summary>
        /// True when the key's deleted-form or new-form variant is registered, which covers
        /// instances whose registry key was renamed for deletion or creation.
        /// </summary>
        private bool IsObjectStoredWithDeletedorNewInstanceId(ObjectKeyInternal ecKeyInternal)
        {
            ObjectKeyInternal deletedKey = ecKeyInternal.GetObjectKeyForDeleted();

            if (m_instances.ContainsKey(deletedKey))
            {
                return true;
            }

            ObjectKeyInternal newKey = ecKeyInternal.GetObjectKeyForNew();

            if (m_instances.ContainsKey(newKey))
            {
                return true;
            }

            return false;
        }

        bool IObjectTracker.IsObjectDeleted(ObjectKey ecKey)
        {
            try
            {
                return IsObjectDeleted(ecKey);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        /// <summary>
        /// A registered instance answers from its state. Otherwise, presence under the deleted-form
        /// or new-form key counts as deleted.
        /// </summary>
        internal bool IsObjectDeleted(ObjectKey ecKey)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            CheckDisposed();
            ObjectKeyInternal ecKeyInternal = ecKey as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }
            Instance inst = GetInstanceIfLoaded(ecKeyInternal);

            if (inst != null)
            {
                return inst.State == InstanceState.Deleted;
            }

            if (IsObjectStoredWithDeletedorNewInstanceId(ecKeyInternal))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Checks the registry first, so an unregistered key returns false instead of creating an
        /// entry or throwing.
        /// </summary>
        public bool IsObjectLoaded(ObjectKey ecKey)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            CheckDisposed();
            ObjectKeyInternal ecKeyInternal = ecKey as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            if (!m_instances.ContainsKey(ecKeyInternal))
            {
                return false;
            }

            return GetInstanceInternal(ecKeyInternal, true).IsObjectLoaded;
        }

        /// <summary>
        /// Delegates to the static TransactionManagerExtension; nothing in this space changes.
        /// </summary>
        void IObjectSpace.CloseCurrentTransaction()
        {
            try
            {
                CheckDisposed();
                TransactionManagerExtension.CloseCurrentTransaction();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        LightweightInstance IObjectTracker.GetLWInstance(ObjectKey ecKey)
        {
            try
            {
                return GetLWInstance(ecKey);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }
        }

        /// <summary>
        /// With mustBePersisted set, an unregistered key whose id does not start with ':' throws.
        /// </summary>
        public LightweightInstance GetLWInstance(ObjectKey ecKey)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            CheckDisposed();
            ObjectKeyInternal ecKeyInternal = ecKey as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            return GetInstanceInternal(ecKeyInternal, true).ECInstance;
        }

        Bentley.ECObjects.Instance.IECInstance IObjectTracker.GetHWInstance(ObjectKey ecKey)
        {
            try
            {
                return GetHWInstance(ecKey);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }
        }

        /// <summary>
        /// Converts the registered lightweight instance into its heavyweight form.
        /// </summary>
        internal Bentley.ECObjects.Instance.IECInstance GetHWInstance(ObjectKey ecKey)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            CheckDisposed();
            ObjectKeyInternal ecKeyInternal = ecKey as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            return ModelLightweightClass.GetHeavyweightInstance(GetInstanceInternal(ecKeyInternal, true).ECInstance);
        }

        /// <summary>
        /// An ecClass that is not a ModelLightweightClass reaches the mapper as null.
        /// </summary>
        public Type GetCLRType(IECClass ecClass)
        {
            if (ecClass == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecClass"));
            }
            CheckDisposed();

            return Context.Mapper.GetType(ecClass as ModelLightweightClass);
        }

        ModelLightweightClass IObjectTracker.GetECClass(Type clrType)
        {
            try
            {
                if (clrType == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("clrType"));
                }

                CheckDisposed();
                return Context.Mapper.GetECClass(clrType);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }
        }

        internal TypedLightweightClass GetTypedLightweightClass(Type clrType)
        {
            if (clrType == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("clrType"));
            }
            CheckDisposed();

            return Context.Mapper.GetTypedLightweightClass(clrType);
        }

        /// <summary>
        /// Copies the instance's relationships into a new array, so the caller gets a snapshot.
        /// </summary>
        public DirectedRelationship[] GetAllRelationships(ObjectKey ecKey)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            CheckDisposed();

            ObjectKeyInternal key = ecKey as ObjectKeyInternal;

            if (key == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            List<DirectedRelationship> lr = new List<DirectedRelationship>();

            foreach (DirectedRelationship r in GetInstanceInternal(key, true).GetAllRelationships())
            {
                lr.Add(r);
            }

            DirectedRelationship[] result = new DirectedRelationship[lr.Count];
            lr.CopyTo(result);
            return result;
        }

        /// <summary>
        /// Disposes all instances into a fresh, empty registry and drops the master space's cached
        /// object sets, so later cached queries go back to the repository.
        /// </summary>
        public void EraseAll()
        {
            CheckDisposed();
            ClearInstances(true);
            Master.ClearCachedObjectSet();
        }

        /// <summary>
        /// Registers a rule handler once per context; a handler already in the list, compared by
        /// reference, is ignored. A new handler is wired to ObjectSpacesDictionary for dependent
        /// lookups and root changes before being appended. List order is the order in which
        /// ApplyBusinessRules calls the handlers.
        /// </summary>
        internal void AddTransactionChangeHandler(RuleProcessor handler)
        {
            CheckDisposed();

            bool found = false;
            foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
            {
                if (item.Handler == handler)
                {
                    found = true;
                    break;
                }
            }

            if (found)
            {
                return;
            }

            handler.SetDependentDelegate(ObjectSpacesDictionary.Instance.GetDependent);
            handler.SetRootChangesDelegate(ObjectSpacesDictionary.Instance.OnRootChanges);
            Context.TransactionChangeHandlerList.Add(new TransactionChangeHandlerDescriptor(handler));
        }

        /// <summary>
        /// Order matters: instances are disposed and the registry set to null, unreferenced ids are
        /// collected, then the space is marked disposed and deregistered, and only then are the
        /// handlers told. A second call throws from CheckDisposed.
        /// </summary>
        protected void InternalDispose()
        {
            CheckDisposed();
            ClearInstances(false);

            //Collect instance ids among references that have become unreferenced.
            InstanceIdPool.CollectUnreferencedInstanceIds();

            m_disposed = true;
            ObjectSpacesDictionary.Instance.Dispose(this);

            // Handlers are notified after the space is marked disposed.
            foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
            {
                item.Handler.OnObjectSpaceDisposed(this);
            }
        }

        private void SuspendChangeSetBuild()
        {
            m_suspendChangeSetBuild = true;
        }

        protected void CheckDisposed()
        {
            if (m_disposed)
            {
                throw ThrowingPolicy.Apply(new InvalidOperationException("The ObjectSpace was previously disposed"));
            }
        }

        /// <summary>
        /// Leaves bulk mode by turning every buffered instance into one change set at object-graph
        /// depth and processing it. After a circular dependency nothing is processed, but the
        /// finally block still discards the buffer, clears the pins and resets the flag.
        /// </summary>
        private void ReleaseChangeSetBuild()
        {
            if (m_suspendChangeSetBuild)
            {
                try
                {
                    if (m_processingState.Status != TransactionStatus.InterruptedByCircularDependency)
                    {
                        InternalChangeSet changeSet = new InternalChangeSet(this);

                        if (m_instancesToAddToChangeSet != null)
                        {
                            changeSet = new InternalChangeSet(this);

                            foreach (Instance inst in m_instancesToAddToChangeSet.Instances)
                            {
                                inst.BuildChangeSet(changeSet, PersistDepth.ObjectGraph);
                            }

                            m_instancesToAddToChangeSet.Clear();
                        }
                        // Cleared before processing, so ProcessChangeSet and everything it calls
                        // see bulk mode as off.
                        m_suspendChangeSetBuild = false;
                        ProcessChangeSet(changeSet);
                    }
                }
                finally
                {
                    // Setting the field to null lets the next bulk session start with a new
                    // buffer.
                    if (m_instancesToAddToChangeSet != null)
                    {
                        m_instancesToAddToChangeSet.Clear();
                        m_instancesToAddToChangeSet = null;
                    }
                    m_pinnedInstances.Clear();
                    m_suspendChangeSetBuild = false;
                }
            }
        }

        void IObjectSpace.StartTransientMode()
        {
            try
            {
                StartTransientMode();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Transition first, then the Started event, so listeners only hear about a mode change
        /// that succeeded.
        /// </summary>
        internal void StartTransientMode()
        {
            HandlePersistenceModeTransition(PersistenceModeTransition.StartTransient);
            OnTransientModeChanged(TransientModeState.Started);
        }

        void IObjectSpace.StartBulkMode()
        {
            try
            {
                StartBulkMode();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        internal void StartBulkMode()
        {
            HandlePersistenceModeTransition(PersistenceModeTransition.StartBulk);
        }

        /// <summary>
        /// Applies buffered instances of one class to a query result. Instances marked for deletion
        /// are removed if present, bulk-inserted ones are added if absent, and any other state
        /// leaves the set unchanged.
        /// </summary>
        private void GetOnSetBulkInstances(ObjectSetInternal set, IECClass ecClass)
        {
            foreach (Instance inst in m_instancesToAddToChangeSet.GetForClass(ecClass))
            {
                if (inst.IsMarkedForDeletion)
                {
                    if (set.ContainsKey(inst.ObjectKey))
                    {
                        set.Remove(inst.ObjectKey);
                    }
                }
                else if (inst.State == InstanceState.BulkInserted && !set.ContainsKey(inst.ObjectKey))
                {
                    set.Add(inst.ObjectKey, inst.CLRObject);
                }
            }
        }

        void IObjectSpace.PersistBulk()
        {
            try
            {
                PersistBulk(true);
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        void IObjectSpace.PersistBulkNoDependencyProcessing()
        {
            try
            {
                PersistBulk(false);
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Ends bulk mode, optionally telling the handlers to skip dependency processing. The
        /// finally block re-enables it even when EndBulk throws.
        /// </summary>
        private void PersistBulk(bool dependencyProcessing)
        {
            try
            {
                if (!dependencyProcessing)
                {
                    DisableDependencyChanges();
                }

                HandlePersistenceModeTransition(PersistenceModeTransition.EndBulk);
            }
            finally
            {
                EnableDependencyChanges();
            }
        }

        void IObjectSpace.PersistTransients()
        {
            try
            {
                PersistTransients();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Refused on a read-only context before any state changes.
        /// </summary>
        public void PersistTransients()
        {
            if (ReadOnly)
            {
                throw ThrowingPolicy.Apply(new InvalidOperationException("ObjectSpace is ReadOnly."));
            }
            HandlePersistenceModeTransition(PersistenceModeTransition.PersistTransients);
            OnTransientModeChanged(TransientModeState.Persisted);
        }

        /// <summary>
        /// Unregistered keys are ignored.
        /// </summary>
        private void RefreshInstance(ObjectKeyInternal ecKey)
        {
            Instance inst;
            if (m_instances.TryGetValue(ecKey, out inst))
            {
                inst.RefreshFromPersistence();
            }
        }

        /// <summary>
        /// Undoes a transient change set in the registry. Each changed instance, and each end of a
        /// changed relationship, is classified once: persisting instances are refreshed from the
        /// repository and new ones are collected. New instances are detached from one another,
        /// persisted ones refreshed, and only then do the new ones lose their ids and leave the
        /// registry. Unregistered ends are skipped.
        /// </summary>
        private void RestoreStateBeforeTransient(InternalChangeSet changeSet)
        {
            HashSet<ObjectKeyInternal> toRefresh = new HashSet<ObjectKeyInternal>();
            HashSet<Instance> newInstances = new HashSet<Instance>();
            foreach (Bentley.ECObjects.Instance.IECInstance ecInstance in changeSet)
            {
                IECRelationshipInstance relInstance = ecInstance as IECRelationshipInstance;
                if (relInstance != null)
                {
                    ObjectKeyInternal sourceKey = new ObjectKeyInternal(relInstance.Source);
                    Instance inst;

                    if (m_instances.TryGetValue(sourceKey, out inst))
                    {
                        if (inst.IsPersisting)
                        {
                            if (!toRefresh.Contains(sourceKey))
                            {
                                toRefresh.Add(sourceKey);
                            }
                        }
                        else
                        {
                            if (! newInstances.Contains(inst))
                            {
                                newInstances.Add(inst);
                            }
                        }                        
                    }

                    ObjectKeyInternal targetKey = new ObjectKeyInternal(relInstance.Target);
                    if (m_instances.TryGetValue(targetKey, out inst))
                    {
                        if (inst.IsPersisting)
                        {
                            if (!toRefresh.Contains(targetKey))
                            {
                                toRefresh.Add(targetKey);
                            }
                        }
                        else
                        {
                            if (!newInstances.Contains(inst))
                            {
                                newInstances.Add(inst);
                            }
                        }    
                    }
                }
                else
                {
                    ObjectKeyInternal key = new ObjectKeyInternal(ecInstance);
                    Instance inst;
                    if (m_instances.TryGetValue(key, out inst))
                    {
                        if (inst.IsPersisting)
                        {
                            if (!toRefresh.Contains(key))
                            {
                                toRefresh.Add(key);
                            }
                        }
                        else
                        {
                            if (!newInstances.Contains(inst))
                            {
                                newInstances.Add(inst);
                            }
                        }    
                    }
                }
            }
            foreach (Instance inst in newInstances)
            {
                inst.Detach(newInstances);
            }
            foreach (ObjectKeyInternal key in toRefresh)
            {
                RefreshInstance(key);
            }
            foreach (Instance inst in newInstances)
            {
                inst.NullifyInstanceId();
                RemoveInstance(inst.ObjectKey);
            }
        }

        /// <summary>
        /// Only the registry entry is removed; the Instance object itself is not disposed here.
        /// </summary>
        private void RemoveInstance(ObjectKeyInternal key)
        {
            m_instances.Remove(key);
        }

        void IObjectSpace.ReleaseTransients()
        {
            try
            {
                ReleaseTransients();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        public void ReleaseTransients()
        {
            HandlePersistenceModeTransition(PersistenceModeTransition.ReleaseTransient);
            OnTransientModeChanged(TransientModeState.Cancelled);
        }

        /// <summary>
        /// Removes a new, never-persisted object, and every instance that has to go with it, from
        /// the registry and from the transient change set. Persisting or unregistered objects are
        /// left alone.
        /// </summary>
        void IObjectSpace.DetachTransientObject(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, this, false);

                Instance i;
                m_instances.TryGetValue(key, out i);

                if (i == null)
                {
                    return;
                }

                if (i.IsPersisting)
                {
                    return;
                }

                HashSet<Instance> listOfCandidatesToDetach = new HashSet<Instance>();
                // Collects the instances reachable from this one that may have to leave together
                // with it.
                i.GetListOfCandidatesToDetach(listOfCandidatesToDetach);
                HashSet<Instance> listToDetach = new HashSet<Instance>();
                // Per-candidate flag passed into Detach. The loop below repeats until Detach has
                // set the flag for every candidate.
                Dictionary<Instance, bool> instances = new Dictionary<Instance, bool>();

                foreach (Instance inst in listOfCandidatesToDetach)
                {
                    instances.Add(inst, false);
                }

                bool done;
                // Repeats until nothing changes: a candidate can succeed in a later pass, after
                // other candidates have already been put into listToDetach.
                do
                {
                    done = true;
                    foreach (Instance inst in listOfCandidatesToDetach)
                    {
                        if (!listToDetach.Contains(inst))
                        {
                            if (inst.Detach(listOfCandidatesToDetach, listToDetach, instances))
                            {
                                listToDetach.Add(inst);
                            }
                        }
                        if (!instances[inst])
                        {
                            done = false;
                        }
                    }
                }
                while (!done);

                foreach (Instance inst in listToDetach)
                {
                    // Relationships are cut only once the final list is known, so each instance is
                    // detached against the complete set.
                    inst.DetachRelationships(listToDetach);
                }

                HashSet<IECInstance> ecInstancesToFilter = new HashSet<IECInstance>();

                foreach (Instance inst in listToDetach)
                {
                    ecInstancesToFilter.Add((IECInstance)inst.ECInstance);
                    RemoveInstance(inst.ObjectKey);
                }

                // Outside transient mode there is no change set to filter.
                if (m_changeSetToPersist == null)
                {
                    return;
                }

                // Rebuilds the transient set without the detached instances and without any
                // relationship touching one of them, keeping each remaining entry's state.
                InternalChangeSet toKeep = new InternalChangeSet(this);

                foreach (IECInstance ecInstance in m_changeSetToPersist)
                {
                    IECRelationshipInstance relInstance = ecInstance as IECRelationshipInstance;
                    if (relInstance != null)
                    {
                        if (!ecInstancesToFilter.Contains(relInstance.Source) && !ecInstancesToFilter.Contains(relInstance.Target))
                        {
                            toKeep.Add(ecInstance, m_changeSetToPersist.GetState(ecInstance));
                        }
                    }
                    else if (!ecInstancesToFilter.Contains(ecInstance))
                    {
                        toKeep.Add(ecInstance, m_changeSetToPersist.GetState(ecInstance));
                    }
                }

                m_changeSetToPersist = toKeep;
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Returns non-relationship entries of the current transient set that are inserted or
        /// modified there or, failing that, inserted or modified in the outer set saved during
        /// dynamics. Example: an instance deleted in the dynamic set but inserted in the outer set
        /// is still returned.
        /// </summary>
        IEnumerable<IECInstance> IObjectSpace.GetTransientECInstances()
        {
            List<IECInstance> lsi = new List<IECInstance>();
            try
            {
                CheckDisposed();
                if (m_changeSetToPersist != null)
                {
                    foreach (IECInstance inst in m_changeSetToPersist)
                    {
                        IECRelationshipInstance rel = inst as IECRelationshipInstance;
                        if (rel == null)
                        {
                            ChangeSetElementState state = m_changeSetToPersist.GetState(inst);
                            if (state == ChangeSetElementState.Inserted || state == ChangeSetElementState.Modified)
                            {
                                lsi.Add(inst);
                            }
                            else if (m_savedChangeSetToPersist != null && m_savedChangeSetToPersist.InChangeSet(inst))
                            {
                                state = m_savedChangeSetToPersist.GetState(inst);
                                if (state == ChangeSetElementState.Inserted || state == ChangeSetElementState.Modified)
                                {
                                    lsi.Add(inst);
                                }
                            }
                        }
                    }
                }
                return lsi;
            }
            catch (Exception) when (SuppressExceptions)
            {
                return lsi;
            }
        }

        /// <summary>
        /// Same search for one state: an entry matches when its state in the current set, or
        /// failing that in the saved outer set, equals changeSetState.
        /// </summary>
        internal IEnumerable<IECInstance> GetTransientECInstances(ChangeSetElementState changeSetState)
        {
            List<IECInstance> lsi = new List<IECInstance>();
            try
            {
                CheckDisposed();
                if (m_changeSetToPersist != null)
                {
                    foreach (IECInstance inst in m_changeSetToPersist)
                    {
                        IECRelationshipInstance rel = inst as IECRelationshipInstance;
                        if (rel == null)
                        {
                            if (m_changeSetToPersist.GetState(inst) == changeSetState)
                            {
                                lsi.Add(inst);
                            }
                            else if (m_savedChangeSetToPersist != null && m_savedChangeSetToPersist.InChangeSet(inst) && m_savedChangeSetToPersist.GetState(inst) == changeSetState)
                            {
                                lsi.Add(inst);
                            }
                        }
                    }
                }
                return lsi;
            }
            catch (Exception) when (SuppressExceptions)
            {
                return lsi;
            }
        }

        /// <summary>
        /// Throws inside the try for an untracked object, so under SuppressExceptions the caller
        /// sees false.
        /// </summary>
        bool IObjectTracker.IsReadOnly(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, this, false);
                m_instances.TryGetValue(key, out Instance i);

                if (i == null)
                {
                    throw ThrowingPolicy.Apply(new Exception("object is not tracked"));
                }

                return i.IsReadOnly;
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        /// <summary>
        /// An object counts as native when its id starts with IMPLICITPROVIDER_ID_PREFIX and its
        /// registered EC instance lacks the IsCivilized named value. Every other id returns false.
        /// </summary>
        bool IObjectTracker.IsNative(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, this, false);
                if (key.InstanceId.StartsWith(IMPLICITPROVIDER_ID_PREFIX))
                {
                    m_instances.TryGetValue(key, out Instance i);
                    if (!NamedValueAccessor<IsCivilizedAccessor, bool>.IsContainedIn(i.ECInstance))
                    {
                        return true;
                    }
                }
                return false;
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        /// <summary>
        /// The callback is stored after the transition, so a failed start leaves CheckStop
        /// unchanged.
        /// </summary>
        void IObjectTracker.StartDynamicTransaction(CheckStopProcessingRule checkStop)
        {
            try
            {
                HandlePersistenceModeTransition(PersistenceModeTransition.StartDynamics);
                CheckStop = checkStop;
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        void IObjectTracker.EndDynamicTransaction()
        {
            try
            {
                HandlePersistenceModeTransition(PersistenceModeTransition.EndDynamics);
                CheckStop = null;
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        void IObjectTracker.EndDynamicTransactionAndMergeChanges()
        {
            try
            {
                HandlePersistenceModeTransition(PersistenceModeTransition.EndDynamicsAndMergeChanges);
                CheckStop = null;
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Set after SuspendDynamicTransaction even when its transition threw and was suppressed.
        /// ResumeDynamicTransaction requires it and clears it even when its own transition fails.
        /// </summary>
        bool m_isInSuspendedDynamicState = false;

        /// <summary>
        /// Merges the dynamic changes into the outer set and ends dynamics, remembering the
        /// check-stop callback. ResumeDynamicTransaction later starts a new dynamic transaction
        /// with that callback.
        /// </summary>
        void IObjectTracker.SuspendDynamicTransaction()
        {
            try
            {
                m_checkStopBeforeSuspend = CheckStop;
                HandlePersistenceModeTransition(PersistenceModeTransition.EndDynamicsAndMergeChanges);
            }
            catch (Exception) when (SuppressExceptions)
            { }
            m_isInSuspendedDynamicState = true;
        }

        /// <summary>
        /// Throws TransientModeException unless a suspension is pending.
        /// </summary>
        void IObjectTracker.ResumeDynamicTransaction()
        {
            try
            {
                if (!m_isInSuspendedDynamicState)
                    throw ThrowingPolicy.Apply(new TransientModeException("Impossible to resume dynamics mode as it has not been suspended"));
                HandlePersistenceModeTransition(PersistenceModeTransition.StartDynamics);
                CheckStop = m_checkStopBeforeSuspend;
            }
            catch (Exception) when (SuppressExceptions)
            { }
            m_isInSuspendedDynamicState = false;
        }

        /// <summary>
        /// Exposes the live state object, so callers see later changes to Mode and Status.
        /// </summary>
        TransactionState IObjectTracker.CurrentTransactionState
        {
            get
            {
                return m_processingState;
            }
        }

        internal DynamicTransactionSnapshot CurrentDynamicTransactionSnapshot
        {
            get
            {
                return m_dynamicTransactionSnapshot;
            }
        }

        /// <summary>
        /// Schemas of the context; throws once the space is disposed.
        /// </summary>
        public IECSchema[] Schemas
        {
            get
            {
                CheckDisposed();
                return Context.GetSchemas();
            }
        }

        private bool NoException
        {
            get { return m_noException; }
            set { m_noException = value; }
        }

        bool IObjectSpace.NoException
        {
            get
            {
                return NoException;
            }
        }

        /// <summary>
        /// Tells every handler, in list order, that a dependency cycle of the given mode is
        /// starting, and passes the current rule filter.
        /// </summary>
        private void PreProcessDependencyCycle(DependencyCycleInfo info, RuleEvaluatorFilter ruleFilter)
        {
            foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
            {
                item.Handler.PreProcessDependencyCycle(info, ruleFilter);
            }
        }
        /// <summary>
        /// Depth-first walk over forward relationships starting at rootObject. m_dumpedInstances
        /// makes each root visited at most once per scan, and the handler's Process result decides
        /// whether to descend into a target. Example: with A→B, B→A and Process always true, the
        /// walk visits A, then B, and stops when A comes up again.
        /// </summary>
        private void ScanInternal(object rootObject, IObjectScannerHandler handler)
        {
            ObjectKeyInternal key = GetObjectKeyInternal(rootObject, true, false);

            if (m_dumpedInstances.ContainsKey(key))
            {
                return;
            }
            m_dumpedInstances.Add(key, rootObject);

            foreach (DirectedRelationship dr in GetAllRelationships(key))
            {
                if (dr.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    foreach (object target in GetRelatedObjects(key, dr, false, false, false))
                    {
                        if (handler.Process(target))
                        {
                            ScanInternal(target, handler);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Clears the visited set after the scan so the next scan starts fresh.
        /// </summary>
        void IObjectSpace.Scan(object rootObject, IObjectScannerHandler handler)
        {
            try
            {
                CheckDisposed();
                ScanInternal(rootObject, handler);
                m_dumpedInstances.Clear();
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Returns false at the first CLR object seen twice among registered instances, compared
        /// with the objects' own Equals and GetHashCode.
        /// </summary>
        internal bool CheckDuplicateCLRObjects()
        {
            HashSet<object> seenObjects = new HashSet<object>();

            foreach (Instance instance in m_instances.Values)
            {
                object clrObject = instance.CLRObject;
                if (seenObjects.Contains(clrObject))
                {
                    return false;
                }
                seenObjects.Add(clrObject);
            }
            return true;
        }

        /// <summary>
        /// Two spaces are related when they share a master. A foreign IObjectSpace implementation
        /// is asked the reverse question.
        /// </summary>
        public bool IsRelatedTo(IObjectSpace objectSpace)
        {
            if (objectSpace == null)
            {
                return false;
            }

            ObjectSpace space = objectSpace as ObjectSpace;

            if (space == null)
            {
                return objectSpace.IsRelatedTo(this);
            }

            return this.Master == space.Master;
        }

        /// <summary>
        /// True only for the MasterObjectSpace subclass.
        /// </summary>
        public bool IsMasterObjectSpace
        {
            get { return this is MasterObjectSpace; }
        }

        public bool IsDisposed
        {
            get { return m_disposed; }
        }

        /// <summary>
        /// Read-only state comes from the context; PersistTransients refuses to run while it is
        /// set.
        /// </summary>
        public bool ReadOnly
        {
            get { return Context.IsReadOnly; }
        }
        public event ObjectChangeEventHandler ObjectChanged;
        public event ClearedEventHandler Cleared;
        public event TransientModeChangedEventHandler TransientModeChanged;
        public event ObjectsChangedEventHandler ObjectsChanged;
        public event EventHandler<UndoRedoFinishedEventArgs> UndoRedoFinished;

        protected internal virtual void OnUndoRedoFinished(bool isUndo)
        {
            if (UndoRedoFinished != null)
                UndoRedoFinished(this, new UndoRedoFinishedEventArgs(isUndo));
        }

        private void OnTransientModeChanged(TransientModeState mode)
        {
            if (TransientModeChanged != null)
            {
                TransientModeChanged(this, new TransientModeChangedEventArgs(mode));
            }
        }

        /// <summary>
        /// Flattens the aggregation into per-object change infos carrying the given transaction
        /// number.
        /// </summary>
        internal virtual void OnObjectsChanged(InstanceChangeEventAggregation aggr, TransactionType transactionType, int transactionNumber)
        {
            OnObjectsChanged(aggr.GetChangeList(this, transactionNumber, false), transactionType);
        }

        /// <summary>
        /// Raises ObjectChanged for each change in order, then one ObjectsChanged for the whole
        /// set.
        /// </summary>
        void OnObjectsChanged(IEnumerable<ObjectChangeInfo> set, TransactionType transactionType)
        {
            foreach (ObjectChangeInfo cs in set)
            {
                OnObjectChange(cs, transactionType);
            }

            if (ObjectsChanged != null)
            {
                ObjectsChanged(this, new ObjectsChangedEventArgs(this, set, transactionType));
            }
        }

        /// <summary>
        /// ClearInstances raises Cleared through this method after replacing the registry.
        /// </summary>
        protected void OnReload()
        {
            if (Cleared != null)
            {
                Cleared(this, new EventArgs());
            }
        }

        /// <summary>
        /// Read by every catch filter in the class; true only while NoException is set.
        /// </summary>
        internal bool SuppressExceptions
        {
            get { return NoException; }
        }

        void IObjectSpace.SetRuleEvaluatorFilter(RuleEvaluatorFilter ruleFilter)
        {
            m_ruleEvaluatorFilter = ruleFilter;
        }

        /// <summary>
        /// Lets every handler release the rules it has deferred.
        /// </summary>
        void IObjectSpace.ReleaseFilteredRules()
        {
            foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
            {
                item.Handler.ReleaseDeferredRules();
            }
        }

        /// <summary>
        /// Pins only registered objects, and pinning the same object twice has no extra effect. The
        /// pin lasts until the next PersistChanges that is not buffered, or until bulk mode is
        /// released.
        /// </summary>
        void IObjectTracker.PinObject(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, this, true);
                m_instances.TryGetValue(key, out Instance i);

                if (i == null)
                {
                    throw ThrowingPolicy.Apply(new System.Exception("object is not tracked"));
                }

                if (!m_pinnedInstances.Contains(key))
                {
                    m_pinnedInstances.Add(key);
                }
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        internal bool IsPinned(ObjectKeyInternal key)
        {
            return m_pinnedInstances.Contains(key);
        }


        /// <summary>
        /// Forwards to the instance, creating a registry entry if the object's key is not yet
        /// registered.
        /// </summary>
        internal void GetListOfCandidatesToDetach(object obj, HashSet<Instance> listOfCandidatesToDetach)
        {
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
            GetInstanceInternal(ecKey, false).GetListOfCandidatesToDetach(listOfCandidatesToDetach);
        }

        /// <summary>
        /// Objects already chosen for detaching are left alone; otherwise the instance drops
        /// otherObj from its list for rel.
        /// </summary>
        internal void DetachFromObjectList(object obj, DirectedRelationship rel, object otherObj, HashSet<Instance> listToDetach)
        {
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
            Instance inst = GetInstanceInternal(ecKey, false);
            if (listToDetach.Contains(inst))
            {
                return;
            }
            GetInstanceInternal(ecKey, false).DetachFromObjectList(rel, otherObj);
        }

        /// <summary>
        /// The lookup does not require persistence, so for an unknown key a new entry is created
        /// and asked for its orphan state.
        /// </summary>
        internal bool IsOrphan(ObjectKey ecKey)
        {
            ObjectKeyInternal ecKeyInternal = ecKey as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }
            return GetInstanceInternal(ecKeyInternal, false).IsOrphan;
        }

        /// <summary>
        /// Orphaned unless some loaded related object for the relation is not deleted. Related
        /// objects missing from the registry are skipped, so an object whose related objects are
        /// all unloaded counts as orphaned.
        /// </summary>
        internal bool IsOrphanForRelation(ObjectKey parentKey, ObjectKey ecKey, DirectedRelationship relation)
        {
            ObjectSet set = GetRelatedObjects(ecKey, relation, true, false, true);
            bool isOrphan = true;

            foreach (KeyValuePair<ObjectKey, object> pair in set.GetObjectKeyObjectInstancePairs())
            {
                ObjectKeyInternal childKey = pair.Key as ObjectKeyInternal;
                Instance inst = GetInstanceIfLoaded(childKey);
                if (inst == null)
                {
                    continue;
                }

                if (inst.State != InstanceState.Deleted)
                {
                    isOrphan = false;
                    break;
                }

            }

            return isOrphan;
        }

        /// <summary>
        /// Entry point for persisting one instance. After a circular dependency it does nothing,
        /// and in bulk mode it only buffers the instance. Otherwise it builds a change set at the
        /// requested depth, prepares the handlers for a cycle in the current mode and processes the
        /// set at once.
        /// </summary>
        internal void PersistChanges(ObjectKeyInternal ecKey, PersistDepth persistDepth)
        {
            try
            {
                if (m_processingState.Status == TransactionStatus.InterruptedByCircularDependency)
                {
                    return;
                }

                Instance inst = GetInstanceInternal(ecKey, false);

                if (m_suspendChangeSetBuild)
                {
                    if (m_instancesToAddToChangeSet == null)
                    {
                        m_instancesToAddToChangeSet = new ObjectSpace.BulkInstancesBuffer();
                    }
                    m_instancesToAddToChangeSet.Add(ecKey, inst);
                    return;
                }

                InternalChangeSet changeSet = new InternalChangeSet(this);

                inst.BuildChangeSet(changeSet, persistDepth);
                PreProcessDependencyCycle(new DependencyCycleInfo(m_inMemory ? DependencyCycleInfo.ProcessingMode.Transient : DependencyCycleInfo.ProcessingMode.Persisting), m_ruleEvaluatorFilter);
                ProcessChangeSet(changeSet);
            }
            finally
            {
                // Pins survive while bulk mode remains on, so they outlast buffered requests until
                // ReleaseChangeSetBuild.
                if (!m_suspendChangeSetBuild)
                {
                    m_pinnedInstances.Clear();
                }
            }
        }

        private void AddInstance(ObjectKeyInternal key, Instance inst)
        {
            m_instances.Add(key, inst);
        }

        /// <summary>
        /// Lookup that creates on a miss: an unregistered key gets a new Instance registered under
        /// it, except that mustBePersisted rejects keys whose id does not start with ':'. A
        /// registered key never throws here, whatever mustBePersisted says.
        /// </summary>
        internal Instance GetInstanceInternal(ObjectKeyInternal key, bool mustBePersisted)
        {
            if (key == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("key"));
            }

            CheckDisposed();
            if (!m_instances.TryGetValue(key, out Instance inst))
            {
                if (mustBePersisted && !key.InstanceId.StartsWith(":"))
                {
                    throw ThrowingPolicy.Apply(new Exception("Not persisted object...."));
                }
                inst = new Instance(key, this);
                AddInstance(key, inst);
            }
            return inst;
        }

        /// <summary>
        /// Lookup without side effects; null when the key is not registered.
        /// </summary>
        internal Instance GetInstanceIfLoaded(ObjectKeyInternal key)
        {
            if (key == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("key"));
            }

            Instance inst;
            m_instances.TryGetValue(key, out inst);
            return inst;
        }

        /// <summary>
        /// Both helpers look up without requiring persistence, creating a registry entry for an
        /// unknown key.
        /// </summary>
        internal ObjectSet GetParentsAffectedByChange(ObjectKey key)
        {
            ObjectKeyInternal ecKeyInternal = key as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            return GetInstanceInternal(ecKeyInternal, false).GetParentsAffectedByChange();
        }

        internal ObjectSet GetChangeSubstituteObjects(ObjectKey key)
        {
            ObjectKeyInternal ecKeyInternal = key as ObjectKeyInternal;
            if (ecKeyInternal == null)
            {
                throw ThrowingPolicy.Apply(new Exception("ecKey is not a correct key."));
            }

            return GetInstanceInternal(ecKeyInternal, false).GetChangeSubstituteObjects();
        }

        /// <summary>
        /// Without forceLoad, only an already-registered instance is asked, and only for a list it
        /// already has. A list flagged IsOnlyAccessedAsEnumerable is reported as null.
        /// </summary>
        internal BaseObjectList GetObjectListForRelation(ObjectKeyInternal ecKey, DirectedRelationship rel, bool forceLoad)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            Instance inst = GetInstanceIfLoaded(ecKey);
            if (inst == null & forceLoad)
            {
                inst = GetInstanceInternal(ecKey, true);
            }

            if (inst != null)
            {
                BaseObjectList result = inst.GetObjectListForRelation(rel, forceLoad);
                if (result != null && result.IsOnlyAccessedAsEnumerable)
                {
                    return null;
                }
                return result;
            }
            return null;
        }

        /// <summary>
        /// Always loads: registers the instance if needed and forces the list, with no
        /// IsOnlyAccessedAsEnumerable filtering.
        /// </summary>
        internal BaseObjectList GetOtherSideOnModification(ObjectKeyInternal ecKey, DirectedRelationship rel)
        {
            if (ecKey == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecKey"));
            }

            Instance inst = GetInstanceIfLoaded(ecKey);
            if (inst == null)
            {
                inst = GetInstanceInternal(ecKey, true);
            }

            if (inst != null)
            {
                return inst.GetObjectListForRelation(rel, true);
            }
            return null;
        }

        /// <summary>
        /// This helper and the ones after it act only on registered instances and silently ignore
        /// unknown keys.
        /// </summary>
        internal void UpdateInstanceIdInRelationship(ObjectKeyInternal ecKey, DirectedRelationship rel, ObjectKeyInternal oldKey, ObjectKeyInternal newKey, IECRelationshipInstance relInstance)
        {
            if (!m_instances.ContainsKey(ecKey))
            {
                return;
            }
            GetInstanceInternal(ecKey, false).UpdateInstanceIdInRelationship(rel, oldKey, newKey, relInstance);
        }

        internal void UpdateOrderIdInRelationship(ObjectKeyInternal ecKey, DirectedRelationship rel, ObjectKeyInternal newKey, OrderIdHolder orderID)
        {
            if (!m_instances.ContainsKey(ecKey))
            {
                return;
            }
            GetInstanceInternal(ecKey, false).UpdateOrderIDInRelationship(rel, newKey, orderID);
        }

        internal void MarkRelationshipAsPersistedInRepository(ObjectKeyInternal ecKey, DirectedRelationship rel, ObjectKeyInternal otherKey)
        {
            if (!m_instances.ContainsKey(ecKey))
            {
                return;
            }
            GetInstanceInternal(ecKey, false).MarkRelationshipAsPersistedInRepository(rel, otherKey);
        }

        internal void RemoveFromPoolOfPersistedInRepository(ObjectKeyInternal ecKey, DirectedRelationship rel, ObjectKeyInternal otherKey)
        {
            if (!m_instances.ContainsKey(ecKey))
            {
                return;
            }
            GetInstanceInternal(ecKey, false).RemoveFromPoolOfPersistedInRepository(rel, otherKey);
        }

        internal void MarkRelationshipAsInChangeSetAsAddedOrModified(ObjectKeyInternal ecKey, DirectedRelationship rel, ObjectKeyInternal otherKey)
        {
            if (!m_instances.ContainsKey(ecKey))
            {
                return;
            }
            GetInstanceInternal(ecKey, false).MarkRelationshipAsInChangeSetAsAddedOrModified(rel, otherKey);
        }

        /// <summary>
        /// Re-keys an instance. It throws when oldKey is not registered, moves any cached qualified
        /// ids to newKey with their InstanceId rewritten, then removes the registry entry and adds
        /// it again under newKey.
        /// </summary>
        internal void UpdateKey(ObjectKeyInternal oldKey, ObjectKeyInternal newKey)
        {
            Instance inst;
            if (!m_instances.TryGetValue(oldKey, out inst))
            {
                throw ThrowingPolicy.Apply(new ECPersistenceProviderException.KeyNotReferencedInObjectSpace(oldKey.InstanceId));
            }

            IDictionary<string, QualifiedInstanceId> ids;
            if (m_qualifiedIds.TryGetValue(oldKey, out ids))
            {
                m_qualifiedIds.Remove(oldKey);
                //Update key in QualifiedInstanceIds
                foreach (QualifiedInstanceId qualifiedId in ids.Values)
                {
                    qualifiedId.InstanceId = InstanceIdHelper.GetInstanceId(newKey);
                }
                //Add updated key
                m_qualifiedIds.Add(newKey, ids);
            }
            RemoveInstance(oldKey);
            AddInstance(newKey, inst);
        }

        private ObjectKeyInternal MakeIndexedKey(int index, ObjectKeyInternal key)
        {
            return key.MakeIndexedKey(index);
        }

        /// <summary>
        /// Frees key by shifting it and its indexed siblings up one slot. Example: with key, key(1)
        /// and key(2) registered, the scan stops at index 3, moves key(2) to key(3) and key(1) to
        /// key(2), then moves key to key(1). Going from the highest index down means no move
        /// targets a slot still in use. If key is not registered nothing moves.
        /// </summary>
        private void RenumberKeysToInsertOne(ObjectKeyInternal key)
        {
            if (!m_instances.ContainsKey(key))
            {
                return;
            }

            int oldIndex = 0;
            do
            {
                oldIndex = oldIndex + 1;
            }
            while (m_instances.ContainsKey(key.MakeIndexedKey(oldIndex)));

            for (int i = oldIndex - 1; i > 0; i--)
            {
                UpdateKey(MakeIndexedKey(i, key), MakeIndexedKey(i + 1, key));
            }

            UpdateKey(key, MakeIndexedKey(1, key));
        }

        /// <summary>
        /// Closes the gap left once key has been vacated by shifting indexed keys 1..n down one
        /// slot, with index 1 moving to key itself. Example: key(1), key(2), key(3) registered
        /// gives n = 3, then key(1)→key, key(2)→key(1), key(3)→key(2). Ascending order keeps each
        /// target free. With no indexed keys nothing moves.
        /// </summary>
        private void RenumberKeysAfterRemovingOne(ObjectKeyInternal key)
        {
            int lastIndex = 0;
            do
            {
                lastIndex = lastIndex + 1;
            }
            while (m_instances.ContainsKey(key.MakeIndexedKey(lastIndex)));
            lastIndex = lastIndex - 1;
            if (lastIndex >= 1)
            {
                UpdateKey(MakeIndexedKey(1, key), key);
                for (int i = 2; i <= lastIndex; i++)
                {
                    UpdateKey(MakeIndexedKey(i, key), MakeIndexedKey(i - 1, key));
                }
            }
        }

        /// <summary>
        /// Makes room at newKey first, so the move cannot collide with an instance already holding
        /// that key.
        /// </summary>
        internal void UpdateKeyForDeletion(ObjectKeyInternal oldKey, ObjectKeyInternal newKey)
        {
            RenumberKeysToInsertOne(newKey);
            UpdateKey(oldKey, newKey);
        }

        /// <summary>
        /// Undo moves the instance away and closes the numbering gap at oldKey; redo opens a slot
        /// at newKey and moves the instance in. Both throw when oldKey is not registered.
        /// </summary>
        internal void UpdateKeyForDeletedUndoRedo(ObjectKeyInternal oldKey, ObjectKeyInternal newKey, bool isUndo)
        {
            if (!m_instances.ContainsKey(oldKey))
            {
                throw ThrowingPolicy.Apply(new ECPersistenceProviderException.KeyNotReferencedInObjectSpace(oldKey.InstanceId));
            }

            if (isUndo)
            {
                UpdateKey(oldKey, newKey);
                RenumberKeysAfterRemovingOne(oldKey);
            }
            else
            {
                RenumberKeysToInsertOne(newKey);
                UpdateKey(oldKey, newKey);
            }
        }

        /// <summary>
        /// Mirror of the deleted case: undoing a creation opens a slot at newKey, redoing it closes
        /// the gap at oldKey.
        /// </summary>
        internal void UpdateKeyForCreatedUndoRedo(ObjectKeyInternal oldKey, ObjectKeyInternal newKey, bool isUndo)
        {
            if (!m_instances.ContainsKey(oldKey))
            {
                throw ThrowingPolicy.Apply(new ECPersistenceProviderException.KeyNotReferencedInObjectSpace(oldKey.InstanceId));
            }

            if (isUndo)
            {
                RenumberKeysToInsertOne(newKey);
                UpdateKey(oldKey, newKey);
            }
            else
            {
                UpdateKey(oldKey, newKey);
                RenumberKeysAfterRemovingOne(oldKey);
            }
        }

        /// <summary>
        /// Only a loaded instance contributes; an unregistered object is skipped.
        /// </summary>
        internal void GetRelatedObjects(object obj, DependentObjectsFilter filter, DependentObjectsGatherer gatherer)
        {
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
            Instance inst = GetInstanceIfLoaded(ecKey);
            if (inst != null)
            {
                inst.GetRelatedObjects(filter, gatherer);
            }
        }

        /// <summary>
        /// Registers the object the first time it is seen; an already-registered key is returned
        /// with nothing changed.
        /// </summary>
        internal ObjectKeyInternal CheckAndStartTracking(object obj)
        {
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
            if (!m_instances.ContainsKey(ecKey))
            {
                StartTracking(obj, ecKey);
            }
            return ecKey;
        }

        internal Instance GetExistingInstance(object obj)
        {
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(obj, this, true);
            return GetInstanceInternal(ecKey, false);
        }

        internal void AddInstanceAsDeletedAndPerfomCascadeDelete(ObjectKeyInternal ecKey, InternalChangeSet changeSet, bool rootIsExplicitlyDeleted)
        {
            GetInstanceInternal(ecKey, false).AddInstanceAsDeletedAndPerformCascadeDelete(changeSet, rootIsExplicitlyDeleted);
        }

        internal Bentley.ECObjects.Instance.IECInstance GetECInstanceInternal(ObjectKeyInternal ecKey)
        {
            return GetInstanceInternal(ecKey, false).ECInstance;
        }

        /// <summary>
        /// Always builds at object-graph depth.
        /// </summary>
        internal void BuildChangeSet(ObjectKeyInternal ecKey, InternalChangeSet changeSet)
        {
            GetInstanceInternal(ecKey, false).BuildChangeSet(changeSet, PersistDepth.ObjectGraph);
        }

        /// <summary>
        /// Disposes every instance, passing the same flag, then replaces the registry with an empty
        /// dictionary or with null and raises Cleared. A registry that is already null is
        /// tolerated.
        /// </summary>
        internal void ClearInstances(bool reinstantiateDictionary)
        {
            bool reinstate = reinstantiateDictionary;
            if (m_instances != null)
            {
                foreach (var inst in m_instances.Values)
                {
                    inst.Dispose(reinstate);
                }
            }
            if (reinstantiateDictionary)
            {
                m_instances = new ChunkyDictionary<ObjectKeyInternal, Instance>();
            }
            else
            {
                m_instances = null;
            }
            OnReload();
        }

        /// <summary>
        /// Registers the new Instance under instance.ObjectKey, which need not equal the ecKey
        /// argument, then attaches this space to the object before the instance starts tracking.
        /// </summary>
        private void StartTracking(object obj, ObjectKeyInternal ecKey)
        {
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            }

            Instance instance = new Instance(obj, this);
            AddInstance(instance.ObjectKey, instance);
            obj.SetObjectSpace(this);
            instance.StartTracking();
        }

        /// <summary>
        /// Reads the space that SetObjectSpace attached to the object.
        /// </summary>
        internal static ObjectSpace GetFromObject(object o)
        {
            return o.GetObjectSpace();
        }

        /// <summary>
        /// Exceptions thrown by handlers are swallowed only under SuppressExceptions.
        /// </summary>
        protected internal virtual void OnObjectChange(ObjectChangeInfo changeInfo, TransactionType transcationType)
        {
            try
            {
                if (ObjectChanged != null)
                {
                    ObjectChanged(this, new ObjectChangeEventArgs(this, changeInfo, transcationType));
                }
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Wraps an attach or detach in a single change info and raises it as an Action
        /// transaction.
        /// </summary>
        protected internal virtual void OnReferencesChanged(ReferenceAttachOperation operation, List<ObjectKeyInternal> toRemove)
        {
            try
            {
                var changeInfos = new List<ObjectChangeInfo>();
                changeInfos.Add(new ObjectChangeInfo(operation, toRemove));

                OnObjectsChanged(changeInfos, TransactionType.Action);
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Applies one undone or redone instance change to the registry, but only in DirectCommit;
        /// in transient or dynamic modes undo/redo is ignored here. Only loaded instances are
        /// touched, and the master space's cached set for their CLR type is dropped first.
        /// </summary>
        protected internal virtual void ObjectUndoRedoHandler(InstanceChange info, ChangeClassification transactionType, int transactionNumber, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            if (info == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("info"));
            }

            if (m_processingState.Mode != TransactionMode.DirectCommit)
            {
                return;
            }

            bool isUndo = transactionType == ChangeClassification.UndoOperations;
            // The key to look up depends on the direction of the operation and on the change type.
            ObjectKeyInternal currentKey = GetCurrentKey(info, transactionType);
            // keyMap translates persisted keys into replacement keys; a key missing from it maps
            // to itself.
            ObjectKeyInternal newKey = GetNewKey(new ObjectKeyInternal(this, info), keyMap);

            Instance inst = GetInstanceIfLoaded(currentKey);

            if (inst != null)
            {
                Master.RemoveCachedObjectSet(this.GetCLRType(GetLightweightClass(info.ClassOfInstance)));

                ChangeSetElementState state = info.InstanceChangeType;
                if (isUndo)
                {
                    //Deleted and added ops must be reversed in the undo. Mods remain mods.

                    if (state == ChangeSetElementState.Deleted)
                    {
                        state = ChangeSetElementState.Inserted;
                    }
                    else if (state == ChangeSetElementState.Inserted)
                    {
                        state = ChangeSetElementState.Deleted;
                    }
                }

                // Example: undoing an insertion arrives as Inserted, becomes Deleted above, and
                // calls HandleUndoRedoOfDeleted with isUndo true.
                switch (state)
                {
                    case ChangeSetElementState.Deleted:
                        inst.HandleUndoRedoOfDeleted(isUndo, newKey);
                        break;
                    case ChangeSetElementState.Inserted:
                        inst.HandleUndoRedoOfAdded(isUndo, newKey);
                        break;
                    case ChangeSetElementState.Modified:
                        inst.HandleUndoRedoOfModified(isUndo);
                        break;
                    default:
                        break;
                }
            }
        }
        /// <summary>
        /// Relationship undo/redo is also applied only in DirectCommit.
        /// </summary>
        protected internal virtual void RelationshipUndoRedoHandler(RelationshipChange info, ChangeClassification transactionType, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            if (info == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("info"));
            }

            if (m_processingState.Mode != TransactionMode.DirectCommit)
            {
                return;
            }

            RelationshipUndoRedoHandler(info, keyMap);
        }

        /// <summary>
        /// keyMap must not be null; a miss returns the persisted key itself.
        /// </summary>
        private static ObjectKeyInternal GetNewKey(ObjectKeyInternal persitedKey, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            ObjectKeyInternal newKey = null;
            if (!keyMap.TryGetValue(persitedKey, out newKey))
            {
                newKey = persitedKey;
            }
            return newKey;
        }

        /// <summary>
        /// Picks the registry key to look up: the deleted-form key for the undo of an insertion,
        /// the new-form key for the redo of an insertion, and the plain key otherwise.
        /// </summary>
        protected ObjectKeyInternal GetCurrentKey(InstanceChange info, ChangeClassification changeClass)
        {
            bool isUndo = changeClass == ChangeClassification.UndoOperations;
            ObjectKeyInternal currentKey;
            if (isUndo && info.InstanceChangeType == ChangeSetElementState.Inserted)
            {
                currentKey = new ObjectKeyInternal(this, info).GetObjectKeyForDeleted();
            }
            else if (!isUndo && info.InstanceChangeType == ChangeSetElementState.Inserted)
            {
                currentKey = new ObjectKeyInternal(this, info).GetObjectKeyForNew();
            }
            else
            {
                currentKey = new ObjectKeyInternal(this, info);
            }
            return currentKey;
        }

        private static OrderIdHolder GetOrderId(RelationshipChange info, OrderedECRelationshipHelper.OrderEnd orderEnd)
        {
            return info.GetOrderId(orderEnd);
        }

        /// <summary>
        /// For one end, finds the instance holding the list: the target in the reverse direction
        /// when the source order id is on the instance, otherwise the source in the forward
        /// direction. Its key is mapped through keyMap, and if that list is already loaded
        /// PurgeAllPersisted is called on it.
        /// </summary>
        private void UpdateRelationshipForUndoRedo(RelationshipChange info, OrderedECRelationshipHelper.OrderEnd orderEnd, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            ObjectKeyInternal key = orderEnd == OrderedECRelationshipHelper.OrderEnd.SourceOrderIDIsOnInstance
                ? GetNewKey(ObjectKeyInternal.GetTargetFromRelationshipChange(this, info), keyMap)
                : GetNewKey(ObjectKeyInternal.GetSourceFromRelationshipChange(this, info), keyMap);
            DirectedRelationship rel = orderEnd == OrderedECRelationshipHelper.OrderEnd.SourceOrderIDIsOnInstance
                ? new DirectedRelationship(GetLightweightRelationshipClass(info.ClassOfInstance), RelatedInstanceDirection.Reverse)
                : new DirectedRelationship(GetLightweightRelationshipClass(info.ClassOfInstance), RelatedInstanceDirection.Forward);
            BaseObjectList list = GetObjectListForRelation(key, rel, false);
            if (list != null)
            {
                list.PurgeAllPersisted();
            }
        }

        /// <summary>
        /// Updates the lists on both ends.
        /// </summary>
        private void RelationshipUndoRedoHandler(RelationshipChange info, IDictionary<ObjectKeyInternal, ObjectKeyInternal> keyMap)
        {
            if (info == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("info"));
            }

            UpdateRelationshipForUndoRedo(info, OrderedECRelationshipHelper.OrderEnd.SourceOrderIDIsOnInstance, keyMap);
            UpdateRelationshipForUndoRedo(info, OrderedECRelationshipHelper.OrderEnd.TargetOrderIDIsOnInstance, keyMap);
        }

        /// <summary>
        /// Adds a Modified change for every non-null parent in set that was not created in this
        /// batch, linked to the child change, together with its substitutes. It then recurses into
        /// that parent's own parents; the recursion happens even when the change was already
        /// present in chgs.
        /// </summary>
        private void PropagateToParents(ObjectChangeInfo chgDescr, HashSet<ObjectChangeInfo> chgs, HashSet<string> createdObjects, HashSet<string> deletedObjects, ObjectSet set, int transactionNumber)
        {
            if (chgDescr == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("chgDescr"));
            }

            if (chgs == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("chgs"));
            }

            foreach (object parentObj in set)
            {
                if (parentObj != null)
                {
                    ObjectKeyInternal parentKey = GetObjectKeyInternal(parentObj, true, false);
                    if (!createdObjects.Contains(parentKey.InstanceId))
                    {
                        ObjectChangeInfo newChgDescr = new ObjectChangeInfo(this, ChangeSetElementState.Modified, parentObj, chgDescr, transactionNumber);
                        if (!chgs.Contains(newChgDescr))
                        {
                            chgs.Add(newChgDescr);
                            AddSubstitutes(chgs, deletedObjects, newChgDescr);
                        }
                        ObjectKeyInternal newKey = new ObjectKeyInternal(newChgDescr);
                        ObjectSet pset = GetParentsAffectedByChange(newKey);
                        PropagateToParents(newChgDescr, chgs, createdObjects, deletedObjects, pset, transactionNumber);
                    }
                }
            }
        }

        /// <summary>
        /// Deleted objects get no substitutes. Otherwise each substitute object gets a change info
        /// derived from objChangeInfo, added once.
        /// </summary>
        private void AddSubstitutes(HashSet<ObjectChangeInfo> chgs, HashSet<string> deletedObjects, ObjectChangeInfo objChangeInfo)
        {
            if (deletedObjects.Contains(objChangeInfo.InstanceId))
            {
                return;
            }

            foreach (object substObj in GetChangeSubstituteObjects(objChangeInfo.ObjectKey))
            {
                ObjectChangeInfo changeInfo = objChangeInfo.CreateSubstitute(substObj);
                if (!chgs.Contains(changeInfo))
                {
                    chgs.Add(changeInfo);
                }
            }
        }

        internal IECRelationshipClass GetLightweightRelationshipClass(IECRelationshipClass hwClass)
        {
            return ModelLightweightClass.GetLightweightRelationshipClass(hwClass);
        }

        public static ModelLightweightClass GetLightweightClass(IECClass hwClass)
        {
            return ModelLightweightClass.GetFromHeavyweight(hwClass);
        }

        /// <summary>
        /// Applies external changes of one kind to registered instances: modifications update the
        /// instance from the after-change data, and deletions hand the instance its deleted-form
        /// key. Unregistered instances are ignored.
        /// </summary>
        private void SynchronizeInstances(InstanceChangeEventAggregation eventArgs, ChangeSetElementState state)
        {
            foreach (InstanceChange instanceChange in eventArgs.InstanceChanges)
            {
                if (instanceChange.InstanceChangeType == state)
                {
                    //New instances will be in the set 2 rounds
                    if (state == ChangeSetElementState.Inserted)
                    {
                        // Drops the entry registered under the new-form key before the plain-key
                        // check below.
                        ObjectKeyInternal objectKey = new ObjectKeyInternal(this, instanceChange).GetObjectKeyForNew();
                        if (m_instances.ContainsKey(objectKey))
                        {
                            m_instances.Remove(objectKey);
                        }
                    }

                    if (m_instances.ContainsKey(new ObjectKeyInternal(this, instanceChange)))
                    {
                        switch (state)
                        {
                            case ChangeSetElementState.Inserted:
                                // For an insertion the plain key is already registered, so the
                                // lookup finds the entry and changes nothing.
                                GetInstanceInternal(new ObjectKeyInternal(this, instanceChange), false);
                                break;
                            case ChangeSetElementState.Modified:
                                GetInstanceInternal(new ObjectKeyInternal(this, instanceChange), false).HandleExternalModification(instanceChange.InstanceAfterChange);
                                break;
                            case ChangeSetElementState.Deleted:
                                ObjectKeyInternal keyForDeleted = new ObjectKeyInternal(this, instanceChange).GetObjectKeyForDeleted();
                                GetInstanceInternal(new ObjectKeyInternal(this, instanceChange), false).HandleExternalDeletion(keyForDeleted);
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Updates only lists already loaded on the instance. Additions pass the target-end
        /// relationship info and the target associated string; removals pass null for both.
        /// </summary>
        private void SynchronizeList(ObjectKeyInternal objectKey, DirectedRelationship rel, RelationshipChange relInst, ListModificationType modType, OrderIdHolder orderId, ObjectKeyInternal otherEcKey)
        {
            BaseObjectList list = GetObjectListForRelation(objectKey, rel, false);
            if (list != null)
            {
                ModelRelationshipInfo relInfo = null;
                string modifierString = null;
                if (modType == ListModificationType.Added)
                {
                    relInfo = relInst.GetInfo(OrderedECRelationshipHelper.OrderEnd.TargetOrderIDIsOnInstance);
                    modifierString = relInst.TargetAssociatedString;
                }
                list.SynchronizeWithPersistence(modType, modifierString, relInfo, orderId, otherEcKey);
            }
        }

        /// <summary>
        /// Two passes, all deletions first and then insertions and modifications, so a relationship
        /// that is both removed and re-added ends up added in the lists. Each pass updates the
        /// source's forward list and the target's reverse list when that end is registered, passing
        /// the order id of the opposite end.
        /// </summary>
        private void SynchronizeRelationships(InstanceChangeEventAggregation eventArgs)
        {
            foreach (RelationshipChange relInst in eventArgs.RelationshipChanges)
            {
                if (relInst.InstanceChangeType == ChangeSetElementState.Deleted)
                {
                    OrderIdHolder targetOrderId = GetOrderId(relInst, OrderedECRelationshipHelper.OrderEnd.TargetOrderIDIsOnInstance);
                    OrderIdHolder sourceOrderId = GetOrderId(relInst, OrderedECRelationshipHelper.OrderEnd.SourceOrderIDIsOnInstance);

                    DirectedRelationship rel = new DirectedRelationship(ModelLightweightClass.GetLightweightRelationshipClass(relInst.ClassOfInstance), RelatedInstanceDirection.Forward);
                    if (m_instances.ContainsKey(ObjectKeyInternal.GetSourceFromRelationshipChange(this, relInst)))
                    {
                        SynchronizeList(ObjectKeyInternal.GetSourceFromRelationshipChange(this, relInst), rel, relInst, ListModificationType.Removed, targetOrderId, ObjectKeyInternal.GetTargetFromRelationshipChange(this, relInst));
                    }

                    if (m_instances.ContainsKey(ObjectKeyInternal.GetTargetFromRelationshipChange(this, relInst)))
                    {
                        SynchronizeList(ObjectKeyInternal.GetTargetFromRelationshipChange(this, relInst), rel.ConstructInverse(), relInst, ListModificationType.Removed, sourceOrderId, ObjectKeyInternal.GetSourceFromRelationshipChange(this, relInst));
                    }
                }
            }

            foreach (RelationshipChange relInst in eventArgs.RelationshipChanges)
            {
                if ((relInst.InstanceChangeType == ChangeSetElementState.Modified || relInst.InstanceChangeType == ChangeSetElementState.Inserted))
                {
                    OrderIdHolder targetOrderId = GetOrderId(relInst, OrderedECRelationshipHelper.OrderEnd.TargetOrderIDIsOnInstance);
                    OrderIdHolder sourceOrderId = GetOrderId(relInst, OrderedECRelationshipHelper.OrderEnd.SourceOrderIDIsOnInstance);

                    DirectedRelationship rel = new DirectedRelationship(ModelLightweightClass.GetLightweightRelationshipClass(relInst.ClassOfInstance), RelatedInstanceDirection.Forward);
                    if (m_instances.ContainsKey(ObjectKeyInternal.GetSourceFromRelationshipChange(this, relInst)))
                    {
                        SynchronizeList(ObjectKeyInternal.GetSourceFromRelationshipChange(this, relInst), rel, relInst, ListModificationType.Added, targetOrderId, ObjectKeyInternal.GetTargetFromRelationshipChange(this, relInst));
                    }

                    if (m_instances.ContainsKey(ObjectKeyInternal.GetTargetFromRelationshipChange(this, relInst)))
                    {
                        SynchronizeList(ObjectKeyInternal.GetTargetFromRelationshipChange(this, relInst), rel.ConstructInverse(), relInst, ListModificationType.Added, sourceOrderId, ObjectKeyInternal.GetSourceFromRelationshipChange(this, relInst));
                    }
                }
            }
        }

        /// <summary>
        /// Skipped during a commit or its post-processing, which update the instances themselves.
        /// The change list is built either way and raised only when raiseChanges is set.
        /// </summary>
        protected internal virtual void SynchronizeCachedInstances(InstanceChangeEventAggregation eventArgs, int transactionNumber, bool raiseChanges)
        {
            if (!m_inCommitChangeSet && !m_inPostProcessSynchronization)
            {
                // Synchronize according to the following order:             
                //      1) The new instances should be created first,
                //      2) The relationship instances should have their List updated,
                //      3)  The modified ECInstances should be synchronised
                //      4) The deleted ones should be removed last.

                SynchronizeInstances(eventArgs, ChangeSetElementState.Inserted);
                SynchronizeRelationships(eventArgs);
                SynchronizeInstances(eventArgs, ChangeSetElementState.Modified);
                SynchronizeInstances(eventArgs, ChangeSetElementState.Deleted);
            }

            IEnumerable<ObjectChangeInfo> changeSet = eventArgs.GetChangeList(this, transactionNumber, false);
            if (raiseChanges)
            {
                OnObjectsChanged(changeSet, TransactionType.Action);
            }
        }

        /// <summary>
        /// Runs one wave of rules. Each handler gets ProcessWave in list order, while persist calls
        /// made by rules are buffered and then replayed as a nested wave. A handler result of
        /// Rejected, Stopped or CircularDependency is turned into the matching state.
        /// </summary>
        private void ApplyBusinessRules(ICollection<ObjectChangeInfo> chgs)
        {
            Logger.Log("ApplyBusinessRules: Start");
            bool needExtraIteration = false;
            // Nested wave with no changes: if every handler also reports an empty queue, the
            // handlers get PostProcessDependencyCycle instead of another wave, and their
            // QueueEmpty flags are reset. Example: at depth 2 with zero changes and all queues
            // empty, no ProcessWave runs.
            if (m_inMemoryWaveCount > 1)
            {
                bool skip = true;

                if (chgs.Count > 0)
                {
                    skip = false;
                }

                if (skip)
                {
                    needExtraIteration = true;
                    foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
                    {
                        if (!item.QueueEmpty)
                        {
                            needExtraIteration = false;
                            break;
                        }
                    }
                }
            }

            if (needExtraIteration)
            {
                foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
                {
                    item.Handler.PostProcessDependencyCycle();
                    item.QueueEmpty = false;
                }
            }
            else
            {
                // Persist calls made by rules during the wave are buffered instead of being
                // processed recursively inside ProcessWave.
                SuspendChangeSetBuild();
                try
                {

                    foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
                    {
                        WaveProcessingStatus ws = item.Handler.ProcessWave(this, chgs, CheckStop, m_noDependencyProcessing);
                        // A rejection skips the remaining handlers. The exception is recorded only
                        // when the result says it should be thrown, and the finally block still
                        // processes whatever was buffered.
                        if (ws.Status == RuleProcessingStatus.Rejected)
                        {
                            if (ws.Exception.HaveThrow)
                            {
                                m_persistChangeException = new PersistChangeException(ws.Exception.Message);
                            }
                            Logger.Log("ApplyBusinessRules: rejected");
                            return;
                        }
                        else if (ws.Status == RuleProcessingStatus.Stopped)
                        {
                            HandlePersistenceModeTransition(PersistenceModeTransition.CheckStop);
                        }
                        else if (ws.Status == RuleProcessingStatus.CircularDependency)
                        {
                            HandlePersistenceModeTransition(PersistenceModeTransition.CircularDependency);
                        }
                        item.QueueEmpty = ws.QueueEmpty;
                    }
                }
                finally
                {
                    // Processes the buffered persist requests as a new change set, which re-enters
                    // ProcessChangeSet as a nested wave.
                    ReleaseChangeSetBuild();
                }
            }
        }

        /// <summary>
        /// A null list is rejected before any rules run.
        /// </summary>
        private void OnWaveOfChanges(ICollection<ObjectChangeInfo> chgs)
        {
            if (chgs == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("eventArgs"));
            }
            ApplyBusinessRules(chgs);

        }

        /// <summary>
        /// Persisting unless some instance or relationship change is Resolved. Resolved becomes
        /// ReferenceReload while the master space reports a reference reload.
        /// </summary>
        internal DependencyCycleInfo.ProcessingMode GetProcessingMode(InstanceChangeEventAggregation ecEventArgs)
        {
            DependencyCycleInfo.ProcessingMode mode = DependencyCycleInfo.ProcessingMode.Persisting;
            foreach (InstanceChange instanceChange in ecEventArgs.InstanceChanges)
            {
                if (instanceChange.ChangeStatus == DependencyChangeStatus.Resolved)
                {
                    mode = DependencyCycleInfo.ProcessingMode.Resolved;
                    break;
                }
            }

            if (mode != DependencyCycleInfo.ProcessingMode.Resolved)
            {
                foreach (RelationshipChange relationshipChange in ecEventArgs.RelationshipChanges)
                {
                    if (relationshipChange.ChangeStatus == DependencyChangeStatus.Resolved)
                    {
                        mode = DependencyCycleInfo.ProcessingMode.Resolved;
                        break;
                    }
                }
            }

            if (mode == DependencyCycleInfo.ProcessingMode.Resolved && Master.IsOnReloadReference)
            {
                mode = DependencyCycleInfo.ProcessingMode.ReferenceReload;
            }
            return mode;
        }

        /// <summary>
        /// Handles changes made to the repository from outside: prepares the handlers, lets the
        /// master synchronize its cache and raise events, and informs the broker. It then cascades
        /// the deletions implied by removed relationships through a normal change set that carries
        /// the external events.
        /// </summary>
        internal void ProcessRepositoryChanges(InstanceChangeEventAggregation ecEventArgs)
        {
            try
            {
                // Static logger switch, undone in the finally block.
                Logger = s_loggerPersisting;
                DependencyCycleInfo.ProcessingMode mode = GetProcessingMode(ecEventArgs);
                PreProcessDependencyCycle(new DependencyCycleInfo(mode), m_ruleEvaluatorFilter);
                Master.SynchronizeCachedInstances(ecEventArgs, -1, true);
                Master.Connection.ObjectSpaceDataBroker.OnExternalChanges(ecEventArgs, mode);

                HashSet<string> deletedObjects = new HashSet<string>();
                // Ids of instances deleted externally, so that no cascade targets an instance that
                // is already gone.
                foreach (InstanceChange instanceChange in ecEventArgs.InstanceChanges)
                {
                    if (instanceChange.InstanceChangeType == ChangeSetElementState.Deleted && !deletedObjects.Contains(instanceChange.InstanceIdBeforeChange))
                    {
                        deletedObjects.Add(instanceChange.InstanceIdBeforeChange);
                    }
                }

                InternalChangeSet changeSet = new InternalChangeSet(this);
                foreach (RelationshipChange relationshipChange in ecEventArgs.RelationshipChanges)
                {
                    if (relationshipChange.InstanceChangeType == ChangeSetElementState.Deleted)
                    {
                        Instance inst = InstanceToDelete(relationshipChange, deletedObjects);
                        if (inst != null)
                        {
                            inst.MarkForDeletion();
                            inst.BuildChangeSet(changeSet, PersistDepth.ObjectGraph);
                        }
                    }
                }
                ProcessChangeSet(changeSet, ecEventArgs);
            }
            finally
            {
                Logger = s_loggerTransient;
            }
        }

        /// <summary>
        /// Chooses the end to delete when a relationship is removed. When the forward end is
        /// mandatory it returns the target, provided the target's id before the change is non-empty
        /// and not already deleted; the first branch also requires a holding relationship and an
        /// orphaned target. Otherwise, when the reverse end is mandatory and the source is not
        /// already deleted, it returns the source. Null means there is nothing to cascade.
        /// </summary>
        private Instance InstanceToDelete(RelationshipChange chgDescr, HashSet<string> deletedObjects)
        {
            Instance inst = null;
            DirectedRelationship rel = new DirectedRelationship(chgDescr.ClassOfInstance, RelatedInstanceDirection.Forward);
            if (rel.RelationshipClass.Strength == StrengthType.Holding
                && ECHelpers.IsMandatory(rel)
                && rel.RelatedDirection == RelatedInstanceDirection.Forward
                && string.Empty != chgDescr.TargetInstanceIdBeforeChange
                && !deletedObjects.Contains(chgDescr.TargetInstanceIdBeforeChange)
                && IsOrphan(ObjectKeyInternal.GetTargetFromRelationshipChange(this, chgDescr)))
            {
                inst = GetInstanceInternal(ObjectKeyInternal.GetTargetFromRelationshipChange(this, chgDescr), false);
            }
            else if (ECHelpers.IsMandatory(rel))
            {
                if (!deletedObjects.Contains(chgDescr.TargetInstanceIdBeforeChange) && chgDescr.TargetInstanceIdBeforeChange != string.Empty)
                {
                    inst = GetInstanceInternal(ObjectKeyInternal.GetTargetFromRelationshipChange(this, chgDescr), false);
                }
            }
            else if (ECHelpers.IsMandatory(rel.ConstructInverse()) && !deletedObjects.Contains(chgDescr.SourceInstanceIdBeforeChange))
            {
                inst = GetInstanceInternal(ObjectKeyInternal.GetSourceFromRelationshipChange(this, chgDescr), false);
            }
            return inst;
        }

        /// <summary>
        /// Builds the change list for one wave: external and internal instance changes, reference
        /// changes on the ends of relationship changes, substitutes, and propagation to parents.
        /// ProcessChangeSetInMemory creates a new gatherer for each wave, and its sets track what
        /// was created or deleted in that wave.
        /// </summary>
        private class DependencyChangeGatherer
        {
            /// <summary>
            /// Distinct bits, so filters combine with | and GetSelected tests each bit separately.
            /// </summary>
            [Flags]
            private enum ChangeStateFilter : byte
            {
                None = 0,
                Modified = 2,
                Created = 4,
                Deleted = 8
            }

            private ObjectSpace m_objectSpace;
            private HashSet<string> m_createdObjects = new HashSet<string>();
            private HashSet<string> m_deletedObjects = new HashSet<string>();
            /// <summary>
            /// Stays -1 and is passed to every ObjectChangeInfo the gatherer creates.
            /// </summary>
            private int m_transactionNumber = -1;
            /// <summary>
            /// Direct changes of this wave; they are the starting points for substitutes and parent
            /// propagation.
            /// </summary>
            private HashSet<ObjectChangeInfo> m_localChgs = new HashSet<ObjectChangeInfo>();
            /// <summary>
            /// Everything returned: the direct changes plus substitutes and propagated parent
            /// changes, with duplicates removed by ObjectChangeInfo equality.
            /// </summary>
            private HashSet<ObjectChangeInfo> m_chgs = new HashSet<ObjectChangeInfo>();

            public DependencyChangeGatherer(ObjectSpace oSpace)
            {
                m_objectSpace = oSpace;
            }

            /// <summary>
            /// Lightweight class of a relationship end, taken from the class recorded before the
            /// change or, failing that, from the registered instance. That fallback may register a
            /// new entry, and it throws for an unknown id that does not start with ':'.
            /// </summary>
            private ModelLightweightClass GetEndType(RelationshipChange relchgDescr, bool onSource)
            {
                ModelLightweightClass typeClass = null;
                if (onSource)
                {
                    typeClass = GetLightweightClass(relchgDescr.SourceClassBeforeChange);
                    if (typeClass == null)
                    {
                        ObjectKeyInternal sourceInst = ObjectKeyInternal.GetSourceFromRelationshipChange(this.m_objectSpace, relchgDescr);
                        typeClass = m_objectSpace.GetInstanceInternal(sourceInst, true).ECClass as ModelLightweightClass;
                    }
                }
                else
                {
                    typeClass = GetLightweightClass(relchgDescr.TargetClassBeforeChange);
                    if (typeClass == null)
                    {
                        ObjectKeyInternal targetInst = ObjectKeyInternal.GetTargetFromRelationshipChange(this.m_objectSpace, relchgDescr);
                        typeClass = m_objectSpace.GetInstanceInternal(targetInst, true).ECClass as ModelLightweightClass;
                    }
                }
                return typeClass;
            }

            /// <summary>
            /// An end gets a change record only if all of these hold: its class is known and it has
            /// an id; it was neither created nor deleted in this wave, since those already have
            /// records; the relationship is a reference for its class or is forced; reference
            /// propagation is not disabled; and the inverse does not block propagation to the
            /// parent unless forced.
            /// </summary>
            private bool IsSelectable(string thisSideInstanceid, DirectedRelationship rel, ModelLightweightClass lwClass)
            {
                if (lwClass != null)
                {
                    if (!string.IsNullOrEmpty(thisSideInstanceid))
                    {
                        if (!m_deletedObjects.Contains(thisSideInstanceid) && !m_createdObjects.Contains(thisSideInstanceid))
                        {
                            if (lwClass.ReferenceRelationship(rel) || ECHelpers.ForceReferenceRelationshipChange(rel))
                            {
                                if (!ECHelpers.NoReferenceModificationPropagation(rel))
                                {
                                    if (!ECHelpers.NoChangePropagationToParent(rel.ConstructInverse()) || ECHelpers.ForceReferenceRelationshipChange(rel.ConstructInverse()))
                                    {
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }
                return false;
            }

            /// <summary>
            /// Source ends are tested with the forward direction, target ends with the reverse one;
            /// an empty id selects nothing.
            /// </summary>
            private bool IsSelectable(RelationshipChange relchgDescr, bool onSource)
            {
                string sideInstId;
                RelatedInstanceDirection dir;
                if (onSource)
                {
                    sideInstId = relchgDescr.SourceInstanceIdBeforeChange;
                    dir = RelatedInstanceDirection.Forward;
                }
                else
                {
                    sideInstId = relchgDescr.TargetInstanceIdBeforeChange;
                    dir = RelatedInstanceDirection.Reverse;
                }
                if (string.IsNullOrEmpty(sideInstId))
                {
                    return false;
                }
                DirectedRelationship rel = new DirectedRelationship(m_objectSpace.GetLightweightRelationshipClass(relchgDescr.ClassOfInstance), dir);
                ModelLightweightClass typeClass = GetEndType(relchgDescr, onSource);
                return IsSelectable(sideInstId, rel, typeClass);
            }

            /// <summary>
            /// Records only created and deleted ids; modifications leave both sets unchanged.
            /// </summary>
            private void AddChange(InstanceChange chgDescr)
            {
                if (chgDescr.InstanceChangeType == ChangeSetElementState.Inserted)
                {
                    if (!m_createdObjects.Contains(chgDescr.InstanceIdBeforeChange))
                    {
                        m_createdObjects.Add(chgDescr.InstanceIdBeforeChange);
                    }
                }

                if (chgDescr.InstanceChangeType == ChangeSetElementState.Deleted)
                {
                    if (!m_deletedObjects.Contains(chgDescr.InstanceIdBeforeChange))
                    {
                        m_deletedObjects.Add(chgDescr.InstanceIdBeforeChange);
                    }
                }
            }

            /// <summary>
            /// Adds every external instance change, then records created and deleted ids, and only
            /// then looks at relationship changes, whose selection depends on those ids.
            /// </summary>
            private void GatherExternal(InstanceChangeEventAggregation eventArgs)
            {
                if (eventArgs == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("eventArgs"));
                }

                //First pass: instances 
                foreach (InstanceChange chgDescr in eventArgs.InstanceChanges)
                {
                    ObjectChangeInfo chg = new ObjectChangeInfo(m_objectSpace, chgDescr, m_transactionNumber);
                    AddChange(chg);
                }

                foreach (InstanceChange chgDescr in eventArgs.InstanceChanges)
                {
                    AddChange(chgDescr);
                }

                // Only relationship insertions and deletions produce end changes here.
                foreach (RelationshipChange relchgDescr in eventArgs.RelationshipChanges)
                {
                    if (relchgDescr.InstanceChangeType != ChangeSetElementState.Modified)
                    {
                        //Source End
                        if (IsSelectable(relchgDescr, true))
                        {
                            // The flag tells whether the other end was deleted in this wave.
                            ObjectChangeInfo chg = new ObjectChangeInfo(m_objectSpace, relchgDescr, true, m_deletedObjects.Contains(relchgDescr.TargetInstanceIdBeforeChange), m_transactionNumber);
                            if (chg.ECClass == null)//Class does not participate to any rules
                            {
                                continue;
                            }
                            AddChange(chg);
                        }

                        //Target End
                        if (IsSelectable(relchgDescr, false))
                        {
                            ObjectChangeInfo chg = new ObjectChangeInfo(m_objectSpace, relchgDescr, false, m_deletedObjects.Contains(relchgDescr.SourceInstanceIdBeforeChange), m_transactionNumber);
                            if (chg.ECClass == null)//Class does not participate to any rules
                            {
                                continue;
                            }
                            AddChange(chg);
                        }
                    }
                }
            }

            /// <summary>
            /// One selected change-set entry: its state, the instance, the same instance typed as a
            /// relationship when it is one, and whether a modification carried an ignored-change
            /// marker.
            /// </summary>
            struct ChangeBucket
            {
                public ChangeSetElementState Action { get; set; }
                public IECInstance Instance { get; set; }
                public IECRelationshipInstance RelationshipInstance { get; set; }
                public bool IsDifferentForPresentationSynchronization { get; set; }
            }

            /// <summary>
            /// Lazily filters a change set by state and by kind: lookForRelation true keeps only
            /// relationship instances, false only plain instances. Entries whose state is outside
            /// the filter, or Unknown, are dropped.
            /// </summary>
            private IEnumerable<ChangeBucket> GetSelected(
                InternalChangeSet changeSet,
                bool lookForRelation,
                ChangeStateFilter filter)
            {
                foreach (IECInstance inst in changeSet)
                {
                    ChangeSetElementState action = changeSet.GetState(inst);

                    bool stateMatched = false;

                    switch (action)
                    {
                        case ChangeSetElementState.Inserted:
                            stateMatched = (filter & ChangeStateFilter.Created) == ChangeStateFilter.Created;
                            break;
                        case ChangeSetElementState.Deleted:
                            stateMatched = (filter & ChangeStateFilter.Deleted) == ChangeStateFilter.Deleted;
                            break;
                        case ChangeSetElementState.Modified:
                            stateMatched = (filter & ChangeStateFilter.Modified) == ChangeStateFilter.Modified;
                            break;
                        default:
                            break;
                    }

                    if (stateMatched)
                    {
                        IECRelationshipInstance relInst = inst as IECRelationshipInstance;

                        // Together the two tests keep relationships only when lookForRelation is
                        // true, and non-relationships only when it is false.
                        if (!lookForRelation || relInst != null)
                        {
                            if (lookForRelation || relInst == null)
                            {
                                ChangeBucket changeBucket = default(ChangeBucket);
                                changeBucket.Action = action;
                                changeBucket.Instance = inst;
                                changeBucket.RelationshipInstance = relInst;
                                if (action == ChangeSetElementState.Modified)
                                {
                                    // Only the presence of the marker counts; the stored bool is
                                    // ignored.
                                    if (NamedValueAccessor<IgnoredChangeAccessor, bool>.TryGetFrom(inst, out bool gnor))
                                    {
                                        changeBucket.IsDifferentForPresentationSynchronization = true;
                                    }
                                }

                                yield return changeBucket;
                            }
                        }
                    }
                }
            }

            /// <summary>
            /// Adds to both the local set and the full result set; duplicates are ignored.
            /// </summary>
            private void AddChange(ObjectChangeInfo chg)
            {
                if (!m_localChgs.Contains(chg))
                {
                    m_localChgs.Add(chg);
                }
                if (!m_chgs.Contains(chg))
                {
                    m_chgs.Add(chg);
                }
            }

            /// <summary>
            /// Adds a change for every plain instance in the set and records created and deleted
            /// ids for the selection tests that follow.
            /// </summary>
            private void GatherInternalInstance(InternalChangeSet changeSet)
            {
                foreach (ChangeBucket ip in GetSelected(changeSet,
                    false,
                    ChangeStateFilter.Modified | ChangeStateFilter.Created | ChangeStateFilter.Deleted))
                {
                    ObjectChangeInfo chg = new ObjectChangeInfo(
                        this.m_objectSpace,
                        ip.Instance,
                        ip.Action,
                        m_transactionNumber,
                        ip.IsDifferentForPresentationSynchronization);

                    AddChange(chg);

                    if (ip.Action == ChangeSetElementState.Inserted)
                    {
                        if (!m_createdObjects.Contains(ip.Instance.InstanceId))
                        {
                            m_createdObjects.Add(ip.Instance.InstanceId);
                        }
                    }

                    if (ip.Action == ChangeSetElementState.Deleted)
                    {
                        if (!m_deletedObjects.Contains(ip.Instance.InstanceId))
                        {
                            m_deletedObjects.Add(ip.Instance.InstanceId);
                        }
                    }
                }
            }

            /// <summary>
            /// Same test as the external variant, but reads the end's id and class from the live
            /// relationship instance.
            /// </summary>
            private bool IsSelectable(IECRelationshipInstance relInstance, bool onSource)
            {
                string sideInstId;
                RelatedInstanceDirection dir;
                ModelLightweightClass typeClass;
                if (onSource)
                {
                    sideInstId = relInstance.Source.InstanceId;
                    dir = RelatedInstanceDirection.Forward;
                    typeClass = relInstance.Source.ClassDefinition as ModelLightweightClass;
                }
                else
                {
                    sideInstId = relInstance.Target.InstanceId;
                    dir = RelatedInstanceDirection.Reverse;
                    typeClass = relInstance.Target.ClassDefinition as ModelLightweightClass;
                }
                DirectedRelationship rel = new DirectedRelationship(relInstance.ClassDefinition as IECRelationshipClass, dir);
                return IsSelectable(sideInstId, rel, typeClass);
            }

            /// <summary>
            /// Must run after GatherInternalInstance, so that ends created or deleted in this
            /// change set are already excluded.
            /// </summary>
            private void GatherInternalRelationships(InternalChangeSet changeSet)
            {
                foreach (ChangeBucket ip in GetSelected(
                    changeSet,
                    true,
                    ChangeStateFilter.Modified | ChangeStateFilter.Created | ChangeStateFilter.Deleted))
                {
                    IECRelationshipInstance relInst = ip.RelationshipInstance;

                    //Source End
                    if (IsSelectable(relInst, true))
                    {
                        ObjectChangeInfo chg = new ObjectChangeInfo(
                            m_objectSpace,
                            ip.Action,
                            relInst,
                            true,
                            m_deletedObjects.Contains(relInst.Target.InstanceId),
                            m_transactionNumber);

                        AddChange(chg);
                    }

                    //Target End
                    if (IsSelectable(relInst, false))
                    {
                        ObjectChangeInfo chg = new ObjectChangeInfo(m_objectSpace,
                            ip.Action,
                            relInst,
                            false,
                            m_deletedObjects.Contains(relInst.Source.InstanceId),
                            m_transactionNumber);

                        AddChange(chg);
                    }
                }
            }
            /// <summary>
            /// Order matters: external changes first, then plain instances, then relationships, so
            /// each step sees the ids recorded before it. Ignored-change markers are removed only
            /// after GetSelected has read them, and substitutes are added for all local changes
            /// before parents are propagated.
            /// </summary>
            public ICollection<ObjectChangeInfo> MakeChangeListForDependency(InternalChangeSet changeSet, InstanceChangeEventAggregation eventArgs)
            {
                if (eventArgs != null)
                {
                    GatherExternal(eventArgs);
                }

                GatherInternalInstance(changeSet);
                GatherInternalRelationships(changeSet);

                // Strips the marker from modified entries so that it affects only this wave.
                foreach (IECInstance item in changeSet)
                {
                    bool gnor;
                    if (changeSet.GetState(item) == ChangeSetElementState.Modified && NamedValueAccessor<IgnoredChangeAccessor, bool>.TryGetFrom(item, out gnor))
                    {
                        NamedValueAccessor<IgnoredChangeAccessor, bool>.RemoveFrom(item);
                    }
                }

                //Propagate to parent
                foreach (ObjectChangeInfo chgDescr in m_localChgs)
                {
                    m_objectSpace.AddSubstitutes(m_chgs, m_deletedObjects, chgDescr);
                }
                foreach (ObjectChangeInfo chgDescr in m_localChgs)
                {
                    // Deleted instances do not propagate to their parents.
                    if (!m_deletedObjects.Contains(chgDescr.InstanceId))
                    {
                        ObjectSet gos = m_objectSpace.GetParentsAffectedByChange(chgDescr.ObjectKey);
                        if (gos != null && gos.Count > 0)
                        {
                            m_objectSpace.PropagateToParents(chgDescr, m_chgs, m_createdObjects, m_deletedObjects, gos, m_transactionNumber);
                        }
                    }
                }

                return m_chgs;
            }
        }

        /// <summary>
        /// Holds at most one pre-change snapshot per key for the running dynamic transaction. The
        /// first snapshot taken for a key is kept, and later requests return it.
        /// </summary>
        internal class DynamicTransactionSnapshot
        {
            private System.Collections.Generic.IDictionary<ObjectKeyInternal, Instance.Snapshot> m_instances;
            private ObjectSpace m_objectSpace;
            /// <summary>
            /// Guard that makes any addition during Restore throw instead of changing the
            /// dictionary being enumerated.
            /// </summary>
            private bool m_inIteration = false;

            public DynamicTransactionSnapshot(ObjectSpace objectSpace)
            {
                m_instances = new System.Collections.Generic.Dictionary<ObjectKeyInternal, Instance.Snapshot>();
                m_objectSpace = objectSpace;
            }

            /// <summary>
            /// The snapshot is taken before the guard check, so GetSnapshot runs even when the add
            /// then throws.
            /// </summary>
            public Instance.Snapshot AddAndGet(Instance inst)
            {
                Instance.Snapshot snap = null;
                if (!m_instances.TryGetValue(inst.ObjectKey, out snap))
                {
                    snap = inst.GetSnapshot();
                    if (m_inIteration)
                    {
                        throw ThrowingPolicy.Apply(new InvalidOperationException("Attempt to modifiy the instance list while iterating on it."));
                    }
                    m_instances.Add(inst.ObjectKey, snap);
                }

                return snap;
            }

            /// <summary>
            /// Same as AddAndGet, but takes the snapshot through GetSnapshotOnStartTracking.
            /// </summary>
            public Instance.Snapshot AddAndGetOnStartTracking(Instance inst)
            {
                Instance.Snapshot snap = null;
                if (!m_instances.TryGetValue(inst.ObjectKey, out snap))
                {
                    snap = inst.GetSnapshotOnStartTracking();
                    if (m_inIteration)
                    {
                        throw ThrowingPolicy.Apply(new InvalidOperationException("Attempt to modifiy the instance list while iterating on it."));
                    }
                    m_instances.Add(inst.ObjectKey, snap);
                }

                return snap;
            }

            /// <summary>
            /// Null when no snapshot was taken for the instance.
            /// </summary>
            public Instance.Snapshot Get(Instance inst)
            {
                Instance.Snapshot snap = null;
                m_instances.TryGetValue(inst.ObjectKey, out snap);
                return snap;
            }

            /// <summary>
            /// Restores every snapshot. When Restore returns true, the instance is removed from the
            /// registry and each handler releases the deferred rules for that key. The guard is
            /// lowered in the finally block even if a restore throws.
            /// </summary>
            public void Restore()
            {
                try
                {
                    m_inIteration = true;
                    foreach (System.Collections.Generic.KeyValuePair<ObjectKeyInternal, Instance.Snapshot> item in m_instances)
                    {
                        if (item.Value.Restore())
                        {
                            m_objectSpace.RemoveInstance(item.Key);
                            foreach (TransactionChangeHandlerDescriptor handlerItem in m_objectSpace.Context.TransactionChangeHandlerList)
                            {
                                handlerItem.Handler.ReleaseDeferredRulesForKey(item.Key);
                            }
                        }
                    }
                }
                finally
                {
                    m_inIteration = false;
                }
            }
        }

        /// <summary>
        /// Inputs accepted by HandlePersistenceModeTransition.
        /// </summary>
        private enum PersistenceModeTransition
        {
            StartTransient,
            StartDynamics,
            EndDynamics,
            ReleaseTransient,
            PersistTransients,
            CircularDependency,
            CheckStop,
            StartBulk,
            EndBulk,
            EndDynamicsAndMergeChanges
        }

        /// <summary>
        /// Integrity level used by CommitChangeSet: None merges no report, All merges every report,
        /// and CertifiedOnly merges only reports from certified objects.
        /// </summary>
        private enum CheckIntegrityLevel
        {
            None,
            All,
            CertifiedOnly
        }

        /// <summary>
        /// Rolls back the snapshot, then lets the handlers drop their dynamic changes. It needs a
        /// snapshot, which is created whenever dynamics start.
        /// </summary>
        private void UndoDynamicTransactionChanges()
        {
            m_dynamicTransactionSnapshot.Restore();
            foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
            {
                item.Handler.ReleaseDynamicChanges();
            }
        }
        #endregion //Private API

        /// <summary>
        /// After a commit, refreshes every bucket from the repository and brings the registry in
        /// line. Instances get their persisted data and insert or delete handling; relationship
        /// ends are re-keyed, marked persisted or removed, and get new order ids. Surviving
        /// instances reset their flags and store a snapshot, and the resulting events go to the
        /// master space and the listeners.
        /// </summary>
        private InstanceChangeEventArguments PostProcessCommitChangeSet(InternalChangeSetBucket changeSet)
        {
            List<InstanceChange> instanceChanges = new List<InstanceChange>();
            List<RelationshipChange> relationshipChanges = new List<RelationshipChange>();
            // Order ids are assigned and the buckets refreshed from the repository before any
            // bucket is synchronized.
            changeSet.AssignOrderIds();
            Connection.ObjectSpaceDataBroker.Refresh(changeSet);

            foreach (InstanceBucket bucket in changeSet.Instances)
            {
                bucket.SynchronizeFromPersistence();
                ObjectKeyInternal oldKey = bucket.GetOldObjectKey();
                // Instances are still registered under their pre-commit keys at this point, hence
                // the lookup by old key.
                Instance inst = GetInstanceInternal(oldKey, false);
                inst.SetECInstanceFromPersistence(bucket.HWInstance);
                if (bucket.ChangeAction == ChangeSetElementState.Inserted)
                {
                    inst.PostProcessCommitChangeSetForInserted(bucket);
                }
                if (bucket.ChangeAction == ChangeSetElementState.Deleted)
                {
                    inst.PostProcessCommitChangeSetForDeleted(bucket.HWInstance);
                }
                instanceChanges.Add(bucket.GetChangeRecord());
            }

            foreach (RelationshipBucket bucket in changeSet.Relationships)
            {
                bucket.SynchronizeFromPersistence();
                IECRelationshipClass relClass = bucket.Instance.ClassDefinition as IECRelationshipClass;

                // When the commit changed an end's id, the list entry on the other end is re-keyed
                // from the old id to the new one.
                if (bucket.Instance.Source.InstanceId != bucket.OldSourceId)
                {
                    DirectedRelationship reverseRel = new DirectedRelationship(relClass, RelatedInstanceDirection.Reverse);
                    UpdateInstanceIdInRelationship(new ObjectKeyInternal(bucket.Instance.Target), reverseRel, bucket.GetOldSourceObjectKey(), new ObjectKeyInternal(bucket.Instance.Source), bucket.Instance);
                }

                if (bucket.Instance.Target.InstanceId != bucket.OldTargetId)
                {
                    DirectedRelationship forwardRel = new DirectedRelationship(relClass, RelatedInstanceDirection.Forward);
                    UpdateInstanceIdInRelationship(new ObjectKeyInternal(bucket.Instance.Source), forwardRel, bucket.GetOldTargetObjectKey(), new ObjectKeyInternal(bucket.Instance.Target), bucket.Instance);
                }

                ObjectKeyInternal sourceKey = new ObjectKeyInternal(bucket.Instance.Source);
                ObjectKeyInternal targetKey = new ObjectKeyInternal(bucket.Instance.Target);
                IECRelationshipInstance relInstance = bucket.Instance as ECRelationshipInstance;

                DirectedRelationship forward = new DirectedRelationship(relClass, RelatedInstanceDirection.Forward);
                // Each end records the relationship as persisted on insertion and forgets it on
                // deletion: forward on the source, reverse on the target.
                if (bucket.ChangeAction == ChangeSetElementState.Inserted)
                {
                    MarkRelationshipAsPersistedInRepository(sourceKey, forward, targetKey);
                }
                if (bucket.ChangeAction == ChangeSetElementState.Deleted)
                {
                    RemoveFromPoolOfPersistedInRepository(sourceKey, forward, targetKey);
                }

                OrderIdHolder orderId = null;
                // Order ids are refreshed only for ends that are ordered.
                if (ECHelpers.IsOrdered(forward.RelationshipClass.Target))
                {
                    orderId = GetOrderId(relInstance, OrderedECRelationshipHelper.OrderEnd.TargetOrderIDIsOnInstance);
                    UpdateOrderIdInRelationship(new ObjectKeyInternal(bucket.Instance.Source), forward, new ObjectKeyInternal(bucket.Instance.Target), orderId);
                }

                DirectedRelationship reverse = new DirectedRelationship(relClass, RelatedInstanceDirection.Reverse);
                if (bucket.ChangeAction == ChangeSetElementState.Inserted)
                {
                    MarkRelationshipAsPersistedInRepository(targetKey, reverse, sourceKey);
                }
                if (bucket.ChangeAction == ChangeSetElementState.Deleted)
                {
                    RemoveFromPoolOfPersistedInRepository(targetKey, reverse, sourceKey);
                }

                if (ECHelpers.IsOrdered(reverse.RelationshipClass.Source))
                {
                    orderId = GetOrderId(relInstance, OrderedECRelationshipHelper.OrderEnd.SourceOrderIDIsOnInstance);
                    UpdateOrderIdInRelationship(new ObjectKeyInternal(bucket.Instance.Target), reverse, new ObjectKeyInternal(bucket.Instance.Source), orderId);
                }

                relationshipChanges.Add(bucket.GetChangeRecord());
            }

            // Last pass over surviving instances: resets their per-transaction flags and stores a
            // snapshot, looking each one up by the bucket's current key.
            foreach (InstanceBucket bucket in changeSet.Instances)
            {
                if (bucket.ChangeAction != ChangeSetElementState.Deleted)
                {
                    Instance inst = GetInstanceInternal(bucket.ObjectKey, true);
                    inst.ResetTransactionFlags();
                    inst.StoreSnapShot();
                }
            }

            InstanceChangeEventArguments result = new InstanceChangeEventArguments(ECConnection, default(ChangeClassification), instanceChanges, relationshipChanges);
            InstanceChangeEventAggregation aggregation = new InstanceChangeEventAggregation(result);
            // The master space synchronizes and numbers the transaction, and the change list given
            // to listeners carries that number.
            int transactionNumber = Master.PostProcessSynchronization(aggregation, !m_inPostCommit);
            IEnumerable<ObjectChangeInfo> changes = aggregation.GetChangeList(this, transactionNumber, false);
            ECHelpers.CallListener(this, changes);
            return result;
        }

        /// <summary>
        /// Runs one wave: gathers the change list, raises the depth counter, applies the rules and
        /// always lowers the counter again. A suppressed exception from the rules discards every
        /// registered instance.
        /// </summary>
        private void ProcessChangeSetInMemory(InternalChangeSet changeSet, InstanceChangeEventAggregation externalEventArgs)
        {
            ICollection<ObjectChangeInfo> chgs = new DependencyChangeGatherer(this).MakeChangeListForDependency(changeSet, externalEventArgs);
            m_inMemoryWaveCount++;
            // The wave counter counts nested waves: rules run inside a wave can persist more
            // changes, which re-enter ProcessChangeSet and come back here before the outer wave
            // returns. Past 200000 nested waves the cache is discarded and this wave's count is
            // undone, instead of recursing further. This early return sits before the try, so the
            // finally below does not decrement the counter on this path.
            if (m_inMemoryWaveCount > MaxMemoryWaveCount)
            {
                ClearInstances(true);
                m_inMemoryWaveCount--;
                return;
            }

            try
            {
                OnWaveOfChanges(chgs);
            }
            catch (Exception) when (SuppressExceptions)
            {
                ClearInstances(true);
            }
            finally
            {
                m_inMemoryWaveCount--;
            }
        }

        /// <summary>
        /// Folds a change set into the accumulated one, or adopts it when none exists. Each
        /// instance that Merge yields is dropped from the registry.
        /// </summary>
        private void MergeChangeSet(InternalChangeSet changeSet)
        {
            if (m_changeSetToPersist == null)
            {
                m_changeSetToPersist = changeSet;
                return;
            }

            foreach (IECInstance inst in m_changeSetToPersist.Merge(changeSet))
            {
                ObjectKeyInternal key = new ObjectKeyInternal(inst);
                RemoveInstance(key);
            }
        }

        /// <summary>
        /// Builds a new set holding only what can be committed. It drops deletions of instances
        /// never persisted, relationships with an unregistered end, deletions of relationships with
        /// a non-persisting end, and other relationship changes touching a new end that was deleted
        /// again. It then adds graphical hierarchy parents of inserted or modified instances.
        /// </summary>
        private InternalChangeSet CookChangeSetForCommit(InternalChangeSet changeSet)
        {
            InternalChangeSet newChangeSet = new InternalChangeSet(this);

            foreach (IECInstance inst in changeSet)
            {
                ChangeSetElementState state = changeSet.GetState(inst);
                IECRelationshipInstance rel = inst as IECRelationshipInstance;

                if (rel == null)
                {
                    // Deleting an instance that never reached the repository leaves nothing to
                    // commit.
                    if (state == ChangeSetElementState.Deleted && !GetInstanceInternal(new ObjectKeyInternal(inst), false).IsPersisting)
                    {
                        continue;
                    }
                }
                else
                {
                    // Relationships with an unregistered end are dropped.
                    if (!m_instances.ContainsKey(new ObjectKeyInternal(rel.Source)) ||
                        !m_instances.ContainsKey(new ObjectKeyInternal(rel.Target)))
                    {
                        continue;
                    }

                    if (state == ChangeSetElementState.Deleted)
                    {
                        if (!GetInstanceInternal(new ObjectKeyInternal(rel.Source), false).IsPersisting)
                        {
                            continue;
                        }

                        if (!GetInstanceInternal(new ObjectKeyInternal(rel.Target), false).IsPersisting)
                        {
                            continue;
                        }
                    }
                    else
                    {
                        Instance endInstance = GetInstanceInternal(new ObjectKeyInternal(rel.Source), false);

                        // A new end that was deleted again drops inserted or modified
                        // relationships to it.
                        if (!endInstance.IsPersisting && endInstance.State == InstanceState.Deleted)
                        {
                            continue;
                        }

                        endInstance = GetInstanceInternal(new ObjectKeyInternal(rel.Target), false);

                        if (!endInstance.IsPersisting && endInstance.State == InstanceState.Deleted)
                        {
                            continue;
                        }
                    }
                }
                newChangeSet.Add(inst, state);
            }

            // Second pass: graphical hierarchy parents of every inserted or modified plain
            // instance are pulled in so that they are committed as modified as well.
            foreach (IECInstance inst in changeSet)
            {
                IECRelationshipInstance rel = inst as IECRelationshipInstance;

                if (rel == null)
                {
                    ChangeSetElementState state = changeSet.GetState(inst);

                    if (state == ChangeSetElementState.Modified || state == ChangeSetElementState.Inserted)
                    {
                        AddParentsRecursive(GetInstanceInternal(new ObjectKeyInternal(inst), false), newChangeSet);
                    }
                }
            }
            return newChangeSet;
        }

        /// <summary>
        /// Walks graphical hierarchy parents upward. A persisted parent missing from the set is
        /// added as Modified, while a new parent missing from the set is not added. A parent
        /// already in the set with a known state ends the walk on that branch; one with Unknown
        /// state is marked Modified. In every other case the walk continues to that parent's
        /// parents.
        /// </summary>
        private void AddParentsRecursive(Instance root, InternalChangeSet newChangeSet)
        {
            foreach (ObjectKeyInternal key in root.GetGraphicalHierarchyParents())
            {
                Instance parentInstInternal = GetInstanceInternal(key, false);
                IECInstance parentInst = parentInstInternal.ECInstance;

                if (!newChangeSet.InChangeSet(parentInst))
                {
                    if (!parentInstInternal.ObjectKey.IsPersisting)
                    {
                        string.Format("The changeset contains a new child [{0},{1}] that we attempt to persist while it has a new parent [{2},{3}] that is not part of the changes", root.ECClass.Name, root.ObjectKey.InstanceId, parentInstInternal.ECClass.Name, parentInstInternal.ObjectKey.InstanceId);
                    }
                    else
                    {
                        newChangeSet.Add(parentInst, ChangeSetElementState.Modified);
                    }
                }
                else
                {
                    if (newChangeSet.GetState(parentInst) != ChangeSetElementState.Unknown)
                    {
                        continue;
                    }

                    newChangeSet.MarkModified(parentInst);
                }
                AddParentsRecursive(parentInstInternal, newChangeSet);
            }
        }

        internal bool IsInCommitChangeSet
        {
            get
            {
                return m_inCommitChangeSet;
            }
        }

        /// <summary>
        /// Only CLR objects implementing ICheckIntegrityReporter are checked. Their report is
        /// always computed but merged only at All, or at CertifiedOnly when the object is
        /// certified.
        /// </summary>
        private void CheckInstance(ObjectKeyInternal objectKey, ModelIntegrityReport report, CheckIntegrityLevel level)
        {
            ICheckIntegrityReporter cir = GetInstanceInternal(objectKey, false).CLRObject as ICheckIntegrityReporter;
            if (cir != null)
            {
                ModelIntegrityReport thisRep = new ModelIntegrityReport(this);
                cir.CheckIntegrity(thisRep);

                bool enabled = false;
                if (level == CheckIntegrityLevel.All)
                {
                    enabled = true;
                }
                else if (level == CheckIntegrityLevel.CertifiedOnly)
                {
                    if (cir.IsCertified)
                        enabled = true;
                }
                if (enabled)
                {
                    report.Merge(thisRep);
                }
            }
        }

        /// <summary>
        /// Checks each inserted or modified instance once, then each relationship end not seen yet.
        /// Deleted instances are marked as seen without being checked, so relationships to them do
        /// not check them; Unknown entries are neither checked nor marked.
        /// </summary>
        private ModelIntegrityReport CheckChangeSet(InternalChangeSetBucket changeSet, CheckIntegrityLevel level)
        {
            ModelIntegrityReport report = new ModelIntegrityReport(this);
            HashSet<ObjectKeyInternal> keys = new HashSet<ObjectKeyInternal>();
            foreach (InstanceBucket inst in changeSet.Instances)
            {
                ObjectKeyInternal key = inst.ObjectKey;
                if (inst.ChangeAction == ChangeSetElementState.Deleted)
                {
                    keys.Add(key);
                    continue;
                }

                if (inst.ChangeAction == ChangeSetElementState.Unknown)
                {
                    continue;
                }

                keys.Add(key);
                CheckInstance(key, report, level);
            }

            foreach (RelationshipBucket inst in changeSet.Relationships)
            {
                ObjectKeyInternal key = inst.GetOldSourceObjectKey();
                if (!keys.Contains(key))
                {
                    keys.Add(key);
                    CheckInstance(key, report, level);
                }

                key = inst.GetOldTargetObjectKey();
                if (!keys.Contains(key))
                {
                    keys.Add(key);
                    CheckInstance(key, report, level);
                }
            }
            return report;
        }

        /// <summary>
        /// Prepares the set with CookChangeSetForCommit and snapshots it. Unless postCommit is set,
        /// it checks integrity first. It commits through the broker, processes root changes unless
        /// postCommit, and then post-processes the snapshot into event arguments.
        /// </summary>
        private InstanceChangeEventArguments CommitChangeSet(InternalChangeSet changeSet, bool postCommit)
        {
            changeSet = this.CookChangeSetForCommit(changeSet);
            InternalChangeSetBucket cs = changeSet.GetSnapshot();

            if (!postCommit)
            {
                int debugVariable = 0;
                CheckIntegrityLevel level = CheckIntegrityLevel.None;
                if (debugVariable != 0)
                {
                    level = CheckIntegrityLevel.All;
                }
                else
                {
                    // Only the exact values ALL and CERTIFIEDONLY change the level; any other
                    // value, including an unset variable, leaves None.
                    string levelSetting = NamedSettings.GetVariable("CIF_CHECK_PERSISTENCE_INTEGRITY_LEVEL");
                    if (levelSetting == "ALL")
                        level = CheckIntegrityLevel.All;
                    if (levelSetting == "CERTIFIEDONLY")
                        level = CheckIntegrityLevel.CertifiedOnly;
                }

                ModelIntegrityReport report = CheckChangeSet(cs, level);
                // A corrupted report aborts before anything is written, and the snapshot's EC
                // change set is disposed before the throw.
                if (report.Status == ModelIntegrityStatus.IsCorrupted)
                {
                    cs.ECChangeSet.Dispose();
                    throw new CorruptedDataException(report);
                }
            }

            try
            {
                // While this is set, SynchronizeCachedInstances leaves instances alone.
                m_inCommitChangeSet = true;
                CommitChangeSetReport report = DataConnection.ObjectSpaceDataBroker.CommitChangeSetInternal(cs.ECChangeSet, postCommit);

                // A cancelled transaction throws after disposing the change set; the finally block
                // still clears the commit flag.
                if (report.Status == CommitChangeSetStatus.TransactionCancelled)
                {
                    cs.ECChangeSet.Dispose();
                    throw new CommitChangeSetException(report.Exception);
                }
            }
            finally
            {
                m_inCommitChangeSet = false;
            }

            if (!postCommit)
            {
                // Commits made after a commit skip root change processing.
                DataConnection.ObjectSpaceDataBroker.ProcessRootChanges();
            }

            m_inPostProcessSynchronization = true;
            InstanceChangeEventArguments result;
            try
            {
                result = PostProcessCommitChangeSet(cs);
            }
            finally
            {
                m_inPostProcessSynchronization = false;
                // The EC change set is disposed on every path that reaches post-processing.
                cs.ECChangeSet.Dispose();
            }
            return result;
        }

        /// <summary>
        /// Runs graphics processing over the whole set through a snapshot and copies the results
        /// back into the set.
        /// </summary>
        private void ExtendECInstances(InternalChangeSet internalChangeSet)
        {
            InternalChangeSetBucket snapshot = internalChangeSet.GetSnapshot();
            DataConnection.ObjectSpaceDataBroker.ProcessChangeSetForGraphics(snapshot);
            internalChangeSet.ResetFromSnapshot(snapshot);
            snapshot.ECChangeSet.Dispose();
        }

        /// <summary>
        /// Same processing for only the entries flagged as needing extension. They are added to a
        /// scratch set as Inserted, processed, and then marked extended; nothing happens when no
        /// entry is flagged.
        /// </summary>
        private void PreExtendECInstances(InternalChangeSet internalChangeSet)
        {
            InternalChangeSet ics = new InternalChangeSet(this);
            foreach (IECInstance inst in internalChangeSet)
            {
                if (internalChangeSet.IsMarkedNeedToBeExtended(inst))
                {
                    ics.Add(inst, ChangeSetElementState.Inserted);
                }
            }

            if (!ics.IsEmpty)
            {
                InternalChangeSetBucket snapshot = ics.GetSnapshot();
                DataConnection.ObjectSpaceDataBroker.ProcessChangeSetForGraphics(snapshot);
                ics.ResetFromSnapshot(snapshot);
                snapshot.ECChangeSet.Dispose();
                foreach (IECInstance inst in ics)
                {
                    if (ics.IsMarkedNeedToBeExtended(inst))
                    {
                        ics.MarkExtended(inst);
                    }
                }
            }
        }

        /// <summary>
        /// In-memory mode: the set is merged into the accumulated one and rules run on it, with
        /// nothing committed. Otherwise the method switches to in-memory mode for one round, runs
        /// the same steps, commits the accumulated set and then runs post-commit handlers.
        /// </summary>
        private void ProcessChangeSet(InternalChangeSet changeSet, InstanceChangeEventAggregation externalEventArgs)
        {
            if (m_inMemory)
            {
                if (m_processingState.Status != TransactionStatus.InterruptedByCircularDependency)
                {
                    // Only the outermost wave pre-extends and extends. Nested waves only merge and
                    // run rules, and the outermost pass then extends the whole accumulated set
                    // once.
                    if (m_inMemoryWaveCount == 0)
                    {
                        PreExtendECInstances(changeSet);
                    }
                    MergeChangeSet(changeSet);

                    // After a CheckStop the changes are still merged, but no more rules run.
                    if (m_processingState.Status != TransactionStatus.InterruptedByCheckStop)
                    {
                        ProcessChangeSetInMemory(changeSet, externalEventArgs);
                    }
                    if (m_inMemoryWaveCount == 0)
                    {
                        ExtendECInstances(m_changeSetToPersist);
                    }
                }
            }
            else
            {
                // Emptiness test: without external events, an empty change set returns immediately
                // and nothing is committed.
                System.Collections.IEnumerator en = changeSet.GetEnumerator(ChangeSetEnumeratorFlags.NormalOrder);

                if (externalEventArgs == null)
                {
                    en.Reset();
                    if (!en.MoveNext())
                    {
                        return;
                    }
                }

                // Direct processing requires that no transient set is pending.
                if (m_changeSetToPersist != null)
                {
                    throw ThrowingPolicy.Apply(new Exception("Transient element are not persisted."));
                }

                InstanceChangeEventArguments args = null;
                bool autoCommitFailed = false;
                try
                {
                    // Switches to in-memory processing for this round, so nested waves triggered
                    // by rules merge into the same set and everything is committed once.
                    m_inMemory = true;
                    PreExtendECInstances(changeSet);
                    MergeChangeSet(changeSet);
                    ProcessChangeSetInMemory(changeSet, externalEventArgs);
                    ExtendECInstances(m_changeSetToPersist);
                    args = this.CommitChangeSet(m_changeSetToPersist, false);

                    if (args == null)
                    {
                        autoCommitFailed = true;
                    }
                }
                finally
                {
                    // The set and the flag are cleared even when processing or the commit fails.
                    m_changeSetToPersist = null;
                    m_inMemory = false;
                }
                if (!autoCommitFailed)
                {
                    this.PostProcessCommit(args.GetChangeList(this, 0, true));
                }
            }
        }

        internal bool InPostCommit
        {
            get
            {
                return m_inPostCommit;
            }
        }

        /// <summary>
        /// Runs every handler's post-commit step with persist requests buffered, then commits
        /// whatever they buffered as one post-commit change set. Both flags are cleared in the
        /// finally block.
        /// </summary>
        private void PostProcessCommit(IEnumerable<ObjectChangeInfo> args)
        {
            try
            {
                m_suspendChangeSetBuild = true;
                m_inPostCommit = true;
                foreach (TransactionChangeHandlerDescriptor item in Context.TransactionChangeHandlerList)
                {
                    item.Handler.PostProcessCommit(args);
                }

                InternalChangeSet changeSet = new InternalChangeSet(this);
                if (m_instancesToAddToChangeSet != null)
                {
                    foreach (Instance inst in m_instancesToAddToChangeSet.Instances)
                    {
                        inst.BuildChangeSet(changeSet, PersistDepth.ObjectGraph);
                    }
                    m_instancesToAddToChangeSet.Clear();
                }
                // postCommit true skips the integrity check and root-change processing. The commit
                // runs even when nothing was buffered.
                CommitChangeSet(changeSet, true);
            }
            finally
            {
                m_inPostCommit = false;
                m_suspendChangeSetBuild = false;
            }
        }

        /// <summary>
        /// data stays at its default on a suppressed failure.
        /// </summary>
        bool IObjectTracker.TryGetExtendedData<Type>(object obj, out Type data)
        {
            data = default(Type);
            try
            {
                return this.TryGetExtendedData<Type>(obj, out data);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        /// <summary>
        /// Starts tracking an untracked object as a side effect, then reads the data from the
        /// provider stored on its EC instance under the type's named value. Returns false when
        /// there is no proxy or no provider.
        /// </summary>
        public bool TryGetExtendedData<Type>(object obj, out Type data) where Type : class
        {
            data = default(Type);
            if (obj != null)
            {
                ObjectKeyInternal key = CheckAndStartTracking(obj);
                if (key != null)
                {
                    Instance inst = GetInstanceInternal(key, true);
                    if (inst != null)
                    {
                        ExtendedDataProxy<Type> proxy = null;
                        if (NamedValueAccessor<Type, ExtendedDataProxy<Type>>.TryGetFrom(inst.ECInstance, out proxy))
                        {
                            IExtendedDataProvider<Type> provider = proxy.Data;
                            if (provider != null)
                            {
                                data = provider.GetExtendedData();
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        void IObjectTracker.SetExtendedData<Type>(object obj, IExtendedDataProvider<Type> data)
        {
            try
            {
                this.SetExtendedData<Type>(obj, data);
            }
            catch (Exception) when (SuppressExceptions)
            { }
        }

        /// <summary>
        /// Stores the provider, wrapped in a proxy, under the type's named value on the object's EC
        /// instance; the object becomes tracked if it was not already.
        /// </summary>
        public void SetExtendedData<Type>(object obj, IExtendedDataProvider<Type> data) where Type : class
        {
            ObjectKeyInternal key = CheckAndStartTracking(obj);
            if (key != null)
            {
                Instance inst = GetInstanceInternal(key, true);
                if (inst != null)
                {
                    NamedValueAccessor<Type, ExtendedDataProxy<Type>>.SetIn(inst.ECInstance, new ExtendedDataProxy<Type>(data));
                }
            }
        }

        /// <summary>
        /// An object is tracked only if its type maps to a class, its id descriptor belongs to this
        /// space, its id is present and not in deleted form, and its key is registered. An unmapped
        /// type or a missing descriptor returns false.
        /// </summary>
        bool IObjectTracker.IsTracked(object obj)
        {
            try
            {
                if (obj == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
                }

                CheckDisposed();
                ModelLightweightClass lwClass = Context.Mapper.GetECClass(obj.GetType());
                string instanceId = null;
                if (lwClass != null)
                {
                    InstanceIdDescriptor descriptor = lwClass.GetInstanceId(obj);
                    if (descriptor != null)
                    {
                        if (descriptor.ObjectSpaceId != ID)
                        {
                            return false;
                        }
                        instanceId = descriptor.InstanceID;
                    }
                    else
                    {
                        instanceId = null;
                    }
                }

                if (instanceId == null || ObjectKeyInternal.IsDeletedInstanceId(instanceId))
                {
                    return false;
                }

                ObjectKeyInternal key = ObjectKeyInternal.GetKey(obj, this, false);
                m_instances.TryGetValue(key, out Instance i);
                return i != null;
            }
            catch (Exception) when (SuppressExceptions)
            {
                return false;
            }
        }

        IEnumerable<ObjectChangeInfo> IObjectTracker.GetParentsChangeInfos(ObjectChangeInfo chg)
        {
            try
            {
                return GetParentsChangeInfos(chg);
            }
            catch (Exception) when (SuppressExceptions)
            {
                return null;
            }
        }

        /// <summary>
        /// Lazy depth-first walk. For each affected parent it yields a Modified change linked to
        /// chg, then the changes of that parent's own parents. Example: child C with parent P,
        /// whose parent is G, yields P and then G.
        /// </summary>
        private IEnumerable<ObjectChangeInfo> GetParentsChangeInfos(ObjectChangeInfo chg)
        {
            ObjectSet parents = GetParentsAffectedByChange(chg.ObjectKey);
            foreach (object parentObj in parents)
            {
                ObjectChangeInfo parentChg = new ObjectChangeInfo(this, ChangeSetElementState.Modified, parentObj, chg, chg.TransactionNumber);
                IEnumerable<ObjectChangeInfo> parentChanges = GetParentsChangeInfos(parentChg);
                yield return parentChg;
                foreach (ObjectChangeInfo changeInfo in parentChanges)
                {
                    yield return changeInfo;
                }
            }
        }

        /// <summary>
        /// Maps the schema name with InternalizeSchemaName, takes the first context schema with
        /// that exact name and looks up the class there. Returns false when no such schema exists
        /// or the class is not a relationship class.
        /// </summary>
        private bool TryGetInternalRelationShip(string relSchemaName, string relClassName, RelatedInstanceDirection dir, out DirectedRelationship rel)
        {
            rel = null;
            relSchemaName = InternalizeSchemaName(relSchemaName);
            IECSchema[] schemas = this.Context.GetSchemas();
            IECRelationshipClass relClass = null;
            foreach (IECSchema s in schemas)
            {
                if (s.Name == relSchemaName)
                {
                    relClass = s.GetClass(relClassName) as IECRelationshipClass;
                    break;
                }
            }

            if (relClass != null)
            {
                rel = new DirectedRelationship(relClass, dir);
                return true;
            }
            return false;
        }

        /// <summary>
        /// The key type is only checked after the relationship is found, so an unknown relationship
        /// returns false before any key error.
        /// </summary>
        internal bool TryGetAssociatedString(ObjectKey ecKey, string schemaName, string className, RelatedInstanceDirection dir, out string str)
        {
            str = null;
            DirectedRelationship rel;
            if (this.TryGetInternalRelationShip(schemaName, className, dir, out rel))
            {
                ObjectKeyInternal key = ecKey as ObjectKeyInternal;
                if (key == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentException("Not a correct key"));
                }
                Instance inst = GetInstanceInternal(key, false);
                if (inst == null)
                {
                    return false;
                }
                return inst.TryGetAssociatedString(rel, out str);
            }
            return false;
        }

        internal bool TryGetAssociatedInstance(ObjectKey ecKey, string schemaName, string className, RelatedInstanceDirection dir, out Bentley.ECObjects.Instance.IECInstance ecInstance)
        {
            ecInstance = null;
            DirectedRelationship rel;
            if (this.TryGetInternalRelationShip(schemaName, className, dir, out rel))
            {
                ObjectKeyInternal key = ecKey as ObjectKeyInternal;
                if (key == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentException("Not a correct key"));
                }
                Instance inst = GetInstanceInternal(key, false);
                if (inst == null)
                {
                    return false;
                }
                return inst.TryGetAssociatedInstance(rel, out ecInstance);
            }
            return false;
        }

        /// <summary>
        /// relatedClass stays null when the related schema is missing and is passed on as null. An
        /// unknown relationship yields an empty list.
        /// </summary>
        internal IEnumerable<QualifiedInstanceKeyHolder> GetRelatedInstances(ObjectKey thisInstance, string relSchemaName, string relClassName, RelatedInstanceDirection dir, string relatedSchemaName, string relatedClassName)
        {
            DirectedRelationship rel;
            if (this.TryGetInternalRelationShip(relSchemaName, relClassName, dir, out rel))
            {
                relatedSchemaName = InternalizeSchemaName(relatedSchemaName);
                IECSchema[] schemas = this.Context.GetSchemas();
                IECClass relatedClass = null;
                foreach (IECSchema s in schemas)
                {
                    if (s.Name == relatedSchemaName)
                    {
                        relatedClass = s.GetClass(relatedClassName);
                        break;
                    }
                }
                ObjectKeyInternal key = thisInstance as ObjectKeyInternal;
                Instance inst = GetInstanceInternal(key, false);
                if (inst != null)
                {
                    return inst.GetRelatedInstances(rel, relatedClass);
                }
            }
            return new List<QualifiedInstanceKeyHolder>();
        }

        /// <summary>
        /// Resolves the cached qualified id with no associated string and asks the broker for its
        /// dynamic id; returns an empty string on a suppressed failure.
        /// </summary>
        string IObjectTracker.GetDynamicInstanceId(ObjectKey ecKey)
        {
            try
            {
                ObjectKeyInternal key = ecKey as ObjectKeyInternal;

                if (key == null)
                {
                    throw ThrowingPolicy.Apply(new ArgumentException("Not a correct key"));
                }

                return DataConnection.ObjectSpaceDataBroker.GetDynamicInstanceId(this.GetQualifiedInstanceId(new QualifiedInstanceKeyHolder(key, null)));
            }
            catch (Exception) when (SuppressExceptions)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Returns the same QualifiedInstanceId for the same key and associated string; null and
        /// empty strings share one slot.
        /// </summary>
        internal QualifiedInstanceId GetQualifiedInstanceId(QualifiedInstanceKeyHolder holder)
        {
            ObjectKeyInternal key = holder.Key as ObjectKeyInternal;
            if (key == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentException("Not a correct key"));
            }

            // Dictionary slot name for null or empty strings; the QualifiedInstanceId itself still
            // receives the original string.
            string assocString = string.IsNullOrEmpty(holder.AssociatedString) ? "<NONE>" : holder.AssociatedString;



            IDictionary<string, QualifiedInstanceId> ids;
            QualifiedInstanceId qualifiedId;

            if (!m_qualifiedIds.TryGetValue(key, out ids))
            {
                ids = new System.Collections.Generic.Dictionary<string, QualifiedInstanceId>();
                m_qualifiedIds.Add(key, ids);
                qualifiedId = new QualifiedInstanceId(this, InstanceIdHelper.GetInstanceId(holder.Key), holder.AssociatedString);
                ids.Add(assocString, qualifiedId);
            }
            else if (!ids.TryGetValue(assocString, out qualifiedId))
            {
                qualifiedId = new QualifiedInstanceId(this, InstanceIdHelper.GetInstanceId(holder.Key), holder.AssociatedString);
                ids.Add(assocString, qualifiedId);
            }
            return qualifiedId;
        }

        /// <summary>
        /// Lazily yields the keys of every object of the named class, through the cached object-set
        /// path with default criteria.
        /// </summary>
        internal IEnumerable<ObjectKey> GetAllInstances(string schemaName, string className)
        {
            schemaName = InternalizeSchemaName(schemaName);
            IECSchema[] schemas = this.Context.GetSchemas();
            IECClass cl = null;
            foreach (IECSchema s in schemas)
            {
                if (s.Name == schemaName)
                {
                    cl = s.GetClass(className);
                    break;
                }
            }

            ObjectTypeFilter filter = new ObjectTypeFilter();
            filter.AddType(this.GetCLRType(cl));
            ModelScanningCriteria criteria = new ModelScanningCriteria();
            ObjectSet set = this.GetObjectSet(filter, criteria, true);

            foreach (object obj in set)
            {
                yield return this.GetObjectKey(obj);
            }
        }

        /// <summary>
        /// Strips an IMPL_ or NATEQ_ prefix and makes sure the name has an LW_ prefix. Example:
        /// IMPL_Pipe becomes Pipe and then LW_Pipe, while LW_Pipe is returned unchanged.
        /// </summary>
        private static string InternalizeSchemaName(string externalSchemaName)
        {
            string result = externalSchemaName;
            if (result.StartsWith("IMPL_"))
            {
                result = externalSchemaName.Replace("IMPL_", "");
            }
            if (result.StartsWith("NATEQ_"))
            {
                result = externalSchemaName.Replace("NATEQ_", "");
            }
            if (!result.StartsWith("LW_"))
            {
                result = "LW_" + result;
            }
            return result;
        }

        /// <summary>
        /// Both members forward to the connection; this class keeps no record of the suspension.
        /// </summary>
        void IObjectSpace.SuspendDependencyProcessing()
        {
            DataConnection.SuspendDependencyProcessingInternal();
        }

        void IObjectSpace.ResumeDependencyProcessing()
        {
            DataConnection.ResumeDependencyProcessingInternal();
        }

        /// <summary>
        /// Overload for change sets built inside this class, which carry no external events.
        /// </summary>
        private void ProcessChangeSet(InternalChangeSet changeSet)
        {
            ProcessChangeSet(changeSet, null);
        }
    }
}
