/*
 * Tracks one model object for an ObjectSpace and turns its in-memory edits into persistence
 * change-set entries. An Instance pairs a CLR object with a LightweightInstance and, once known,
 * the heavyweight IECInstance. It keeps a property snapshot to detect edits and binds one
 * BaseObjectList per directed relationship, filed by category. BuildChangeSet walks the related
 * graph with an explicit stack: each reached instance is compared with its snapshot and added as
 * new, modified, unset or deleted, and its dirty relationship lists are written as relationship
 * instances after its children are done. Other members reload data from the provider, check and
 * repair integrity, apply undo/redo and external changes, capture transaction snapshots and detach
 * object graphs.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;


using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.Collections;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.ECSystem;

using Bentley.Exceptions;


namespace Bentley.RalmeNo.Objects.Engine
{
	/// <summary>
	///       For internal use Only: Transparently persistable enabled .Net object implementation.
	/// </summary>
internal 	partial class Instance
    {
        #region Fields
        /// <summary>
        /// Property values captured at the last snapshot. UpdateState compares the lightweight
        /// instance against them to decide whether the instance became Updated; null means the next
        /// MakeSignature builds a fresh snapshot from m_instance.
        /// </summary>
        private List<ValueAccessorValuePairContainer> m_snapshotProperties;
        /// <summary>
        /// Lifecycle state: Inserted for objects not yet written, Unchanged or Updated for loaded
        /// ones, Deleted once marked in a change set. Before, undo/redo handlers and loading code
        /// move it between these values.
        /// </summary>
        private InstanceState m_state;
        /// <summary>
        /// Per-category views of the lists held in m_relations, filled by AddRelation and created
        /// on first use, so a null field means no relation of that category is bound. GetRelations
        /// reads these five lists rather than m_relations so it can select by category.
        /// </summary>
        private List<BaseObjectList> m_embeddedByRelations;
        private List<BaseObjectList> m_heldByRelations;
        private List<BaseObjectList> m_embedsRelations;
        private List<BaseObjectList> m_holdsRelations;
        private List<BaseObjectList> m_referencedRelations;
        /// <summary>
        /// Owning ObjectSpace; fixed at construction and used for key updates, tracking, lookups of
        /// other instances and the data broker.
        /// </summary>
        private readonly ObjectSpace m_objectSpace;
        private ObjectKeyInternal m_objectKey;
        /// <summary>
        /// The tracked CLR object; null until it is created from the lightweight instance, and
        /// cleared again by ClearInstance.
        /// </summary>
        private object m_object;
        /// <summary>
        /// Extension snapshot taken by the light class from the CLR object; IsDirty and
        /// IsDifferentForRepresentation compare the object against it.
        /// </summary>
        private ObjectSnapShot m_extensionSnapshot;
        /// <summary>
        /// Set by GetSnapshot and GetSnapshotOnStartTracking; StoreSnapShot resets it and, if it is
        /// set again during the call, refreshes the transaction snapshot's extension data.
        /// </summary>
        private bool m_hasCreatedSnashot;
        /// <summary>
        /// Lightweight instance whose InstanceData is the CLR object; ECInstance loads it on
        /// demand.
        /// </summary>
        private LightweightInstance m_instance;
        /// <summary>
        /// Heavyweight instance from persistence; set when data is loaded or synchronized, or
        /// resolved from m_instance by UpdateState when graphics are checked.
        /// </summary>
        private IECInstance m_hwInstance;
        /// <summary>
        /// True for instances that exist in persistence; gates relationship loading and cascade
        /// lookups of unbound relations, and is set after commit of an insert or by undo/redo of a
        /// deletion.
        /// </summary>
        private bool m_isPersisting;
        private bool m_isReadOnly;
        /// <summary>
        /// Set by MarkForDeletion and consumed by Before, which then cascades the delete instead of
        /// writing the instance.
        /// </summary>
        private bool m_markedForDeletion;
        /// <summary>
        /// Instance cache from the data broker; created by the Cache property and dropped whenever
        /// the key changes or the instance is disposed.
        /// </summary>
        private InstanceCache m_cache;
        /// <summary>
        /// Flags caching the answer of HasUnresolvedReferences and guarding its scan against
        /// re-entry.
        /// </summary>
        private UnresolvedProcessState m_unresolvedProcessState;
        /// <summary>
        /// Bound relationship lists keyed by directed relationship; a key may map to null after
        /// DetachRelationships.
        /// </summary>
        private RelationBucket m_relations = new RelationBucket();
        /// <summary>
        /// Relationships whose lists must be written at the next persist;
        /// PersistRelationshipsChangeSet drains the set.
        /// </summary>
        private HashSet<DirectedRelationship> m_dirtyRelations = new HashSet<DirectedRelationship>();
        /// <summary>
        /// Relationships reported unresolved from outside; any entry makes HasUnresolvedReferences
        /// true.
        /// </summary>
        private HashSet<DirectedRelationship> m_unresolvedRelations = new HashSet<DirectedRelationship>();
        #endregion Fields

        /// <summary>
        /// Fetched lazily from the data broker for this instance; after a key change the setter has
        /// dropped it, so the next read fetches a cache for the new key.
        /// </summary>
        private InstanceCache Cache
        {
            get
            {
                if (m_cache == null)
                {
                    m_cache = m_objectSpace.Connection.ObjectSpaceDataBroker.GetInstanceCache(this);
                }
                return m_cache;
            }
        }

        #region Ctor
        // Constructor for instances developed from CLR objects.
        private Instance(object obj, ObjectSpace objectSpace, ObjectKeyInternal ecKey)
        {
            // Used for CLR objects handed in by callers: the object must exist because the
            // lightweight instance is built from it right away.
            if (obj == null) throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            // A new object is Inserted and not persisting until
            // PostProcessCommitChangeSetForInserted runs after the commit.
            m_state = InstanceState.Inserted;
            m_object = obj;
            m_objectSpace = objectSpace;
            ObjectKey = ecKey;
            // The key must be assigned before this call because the created lightweight instance
            // takes its instance id from it.
            GetECInstanceFromCLRObject();
            m_isPersisting = false;
            m_isReadOnly = false;
        }
        /// <summary>
        /// Used for instances known only by key: state Unchanged and persisting, with object and
        /// data loaded later on demand through GetECInstanceFromProvider.
        /// </summary>
        public Instance(ObjectKeyInternal key, ObjectSpace objectSpace)
        {
            if (key == null) throw ThrowingPolicy.Apply(new ArgumentNullException("key")); 
            m_state = InstanceState.Unchanged;
            m_objectSpace = objectSpace;
            ObjectKey = key;
            m_isPersisting = true;
        }

        #endregion Ctor


        #region ObjectSpace, ObjectkeyInternal and Dispose

        // Cross-ref to the ObjectSpace this instance belong to.
        public ObjectSpace ObjectSpace
        {
            get { return m_objectSpace; }
        }


        public bool IsPersisting
        {

            get { return m_isPersisting; }

        }

        /// <summary>
        /// Delegates to the light class; the ECClass read here may load the instance from the
        /// provider first.
        /// </summary>
        public void NullifyInstanceId()
        {
            var lightClass = ECClass as ModelLightweightClass;
            lightClass.NullifyInstanceId(m_object);
        }
        public ObjectKeyInternal ObjectKey
        {
            get { return m_objectKey; }
            // Changing the key leaves the current instance cache and clears it permanently,
            // because that cache was obtained for the previous key; the Cache property then
            // fetches a fresh one.
            private set
            {
                if (m_cache != null)
                {
                    m_cache.RemoveClient(this, true);
                    m_cache = null;
                }
                m_objectKey = value;
            }
        }

        /// <summary>
        /// Delegates to the key, e.g. to find instances whose ids share a prefix before their
        /// references are removed.
        /// </summary>
        internal bool InstanceIdMatchesPrefix(string prefix)
        {
            return ObjectKey.InstanceIdMatchesPrefix(prefix);
        }

        /// <summary>
        /// Asks every bound list to drop entries whose instance ids start with the prefix.
        /// </summary>
        internal void RevoveReferencesTo(string instanceIdPrefix)
        {
            foreach (BaseObjectList list in m_relations.Lists)
            {
                list.RevoveReferencesTo(instanceIdPrefix);
            }
        }
        #endregion ObjectSpace

        #region State

        /// <summary>
        /// Returns the state
        /// </summary>
        public InstanceState State { get { return m_state; } }

        #endregion State

        #region Relations

        /// <summary>
        /// Thin wrapper around a dictionary from directed relationship to bound list; keys stay
        /// unique because Add throws on a relationship already present.
        /// </summary>
        private class RelationBucket
        {
            private IDictionary<DirectedRelationship, BaseObjectList> m_relations;
            public RelationBucket()
            {
                m_relations = new Dictionary<DirectedRelationship, BaseObjectList>();
            }
            public void Add(DirectedRelationship rel, BaseObjectList list)
            {
                m_relations.Add(rel, list);
            }

            public void Clear()
            {
                m_relations.Clear();
            }
            public bool Contains(DirectedRelationship rel)
            {
                return m_relations.ContainsKey(rel);
            }

            public bool IsEmpty { get { return m_relations.Count == 0; } }

            public IEnumerable<DirectedRelationship> Relations { get { return m_relations.Keys; } }

            public IEnumerable<BaseObjectList> Lists { get { return m_relations.Values; } }

            public bool TryGetValue(DirectedRelationship rel, out BaseObjectList list)
            {
                return m_relations.TryGetValue(rel, out list);
            }

            /// <summary>
            /// Reading a missing relationship returns null instead of throwing. Assigning through
            /// the indexer stores null for the key; DetachRelationships uses this to keep the
            /// relationship known while dropping its list.
            /// </summary>
            public BaseObjectList this[DirectedRelationship rel]
            {
                get
                {
                    BaseObjectList list;
                    m_relations.TryGetValue(rel, out list);
                    return list;
                }
                set { m_relations[rel] = null; }
            }
        }
        #endregion


        //
        //      Instance relationship Management
        // ============================================================================
        #region Instance relationship Management
        internal bool TryGetAssociatedString(DirectedRelationship rel, out string str)
        {
            // Reads the name stored on a cardinality-one holder; the related list is force-loaded
            // first. False is returned when the relationship is not bound as a holder or the
            // holder has no name.
            str = null;
            ObjectHolderInternal holder = GetObjectListForRelation(rel, true) as ObjectHolderInternal;
            if (holder != null)
            {
                if (holder.Name != null )
                {
                    str = holder.Name;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Empties a bound holder and marks it unloaded so the next access reads the related object
        /// again from persistence; unbound relationships are ignored.
        /// </summary>
        internal void NotifyForRelationshipUpdate(DirectedRelationship rel)
        {
            BaseObjectList list = null;
            if (m_relations.TryGetValue(rel, out list))
            {
                list.ClearHolder();
                list.IsLoaded = false;
            }
        }
        /// <summary>
        /// Returns the EC instance carried by the holder's relationship info; false when the list
        /// is not a holder, has no info or the info yields no instance.
        /// </summary>
        internal bool TryGetAssociatedInstance(DirectedRelationship rel, out IECInstance ecInstance)
        {
            ecInstance = null;
            ObjectHolderInternal holder = GetObjectListForRelation(rel, true) as ObjectHolderInternal;
            if (holder != null)
            {
                ModelRelationshipInfo info = holder.Info;
                if (info != null)
                {
                    ecInstance = info.GetECInstance();
                    return ecInstance != null;
                }

            }
            return false;
        }

        /// <summary>
        /// Adding is idempotent; a non-empty set makes HasUnresolvedReferences answer true on its
        /// next scan.
        /// </summary>
        internal void AddInUnresolvedRelationships(DirectedRelationship relation)
        {
            if(!this.m_unresolvedRelations.Contains(relation))
            {
                this.m_unresolvedRelations.Add(relation);
            }    
        }

        internal void RemoveUnresolvedRelationships(DirectedRelationship relation)
        {
            if(this.m_unresolvedRelations.Contains(relation))
            {
                this.m_unresolvedRelations.Remove(relation);
            }
        }

        /// <summary>
        /// Marks a relationship so its list is written by the next PersistRelationshipsChangeSet.
        /// </summary>
        internal void AddInDirtyRelationships(DirectedRelationship relation)
        {
            if (!this.m_dirtyRelations.Contains(relation))
            {
                this.m_dirtyRelations.Add(relation);
            }
        }
        /// <summary>
        /// Adds the relationship when isDirty is true, removes it when false; a request matching
        /// the current membership does nothing.
        /// </summary>
        internal void AddOrRemoveInDirtyRelationships(DirectedRelationship relation, bool isDirty)
        {
            if (isDirty && !this.m_dirtyRelations.Contains(relation))
            {
                this.m_dirtyRelations.Add(relation);
            }
            else if (!isDirty && this.m_dirtyRelations.Contains(relation))
            {
                this.m_dirtyRelations.Remove(relation);
            }
        }
        #endregion Instance relationship Management

        #region Public Methods

        #region Dispose
        /// <summary>
        /// Performs application-defined tasks associated with freeing,
        /// releasing, or resetting unmanaged resources.
        /// </summary>
        /// <param name="clearCachePermanently">
        /// A flag that indicates whether the client cache should be cleared or stay up to date in future.
        /// </param>
        public void Dispose(bool clearCachePermanently)
        {

            // The cache is left first so it stops updating this instance, permanently when
            // clearCachePermanently is true. With no CLR object loaded the method returns right
            // after that.
            if (m_cache != null)
            {
                m_cache.RemoveClient(this, clearCachePermanently);
            }
            if (m_object == null)
            {
                return;
            }
            // The light class is obtained through ECClass, which reads the lightweight instance.
            var lightClass = ECClass as ModelLightweightClass;
            if (lightClass != null)
            {
                // Let the light weight class react on the dismiss.
                // CSharp's generated class will decouple themselves.
                lightClass.Dispose(m_object);
            }
            // Dropped so a later Cache read fetches a new cache.
            m_cache = null;
        }
        #endregion Dispose

        #region IsModelIntegrityOk
        /// <summary>
        /// Repairs the relationships of this instance and of its children.
        /// </summary>
        /// <returns>False if the model is corrupted (meaning that it should be deleted), true otherwise.</returns>
        public bool Repair()
        {
            // Every bound list repairs itself first, then each child reached through holds or
            // embeds lists is repaired recursively.
            try
            {
                foreach (BaseObjectList list in GetRelations(RelationCategories.All, null))
                {
                    list.Repair();
                }
                foreach (BaseObjectList list in GetRelations(RelationCategories.Holds | RelationCategories.Embeds, null))
                {
                    List<int> indexesToRemove = new List<int>();
                    for (int i = 0; i < list.Count; i++)
                    {
                        ObjectBucket bucket = list.GetBucketAt(i);
                        // A child whose Repair returns false is corrupted; its index is remembered
                        // and its link removed after the loop so the indexes still being read stay
                        // valid.
                        if (!ObjectSpace.GetInstanceInternal(bucket.ObjectKey, true).Repair())
                        {
                            indexesToRemove.Add(i);
                        }
                    }
                    // Removal runs from the highest index down: for indexes [1, 3], index 3 goes
                    // first, so index 1 still addresses the same bucket.
                    for (int i = indexesToRemove.Count - 1; i >= 0; i--)
                    {
                        list.RemoveAt(indexesToRemove[i]);
                    }
                }
                // The cached report is discarded so Report recomputes it after the repairs.
                RefetchReport();
                if (Report.Status == ModelIntegrityStatus.IsCorrupted)
                {
                    //This object is corrupted, we need to remove him.
                    MarkForDeletion();
                    // A corrupted instance is marked for deletion and its whole object graph
                    // persisted at once, so the deletion and its cascade reach the store before
                    // false is returned.
                    ObjectSpace.PersistChanges(this.ObjectKey, PersistDepth.ObjectGraph);
                    
                    return false;
                }
                return true;
            }
            catch (Exception)
            {
                // Any exception during repair also reports the instance as corrupted.
                return false;
            }
        }

        /// <summary>
        /// Builds an integrity report for this instance: the object's own check, class
        /// obsolescence, unresolved references, unpersisted state, relationships recorded on one
        /// side only, cardinality overflows, unresolved entries and links to deleted objects. Each
        /// problem is a log entry; any exception becomes a corrupted entry and the report is still
        /// returned.
        /// </summary>
        internal ModelIntegrityReport CheckIntegrity()
        {
            bool isOk = true;

            ModelIntegrityReport report = new ModelIntegrityReport(ObjectSpace);

            try
            {
                // Data and object are loaded first if needed, so the checks below can see the CLR
                // object.
                if (m_object == null && m_instance == null)
                {
                    GetECInstanceFromProvider();
                }

                if (m_object == null && m_instance != null)
                {
                    SetCLRObjectFromECInstance(m_instance);
                }

                if (m_object != null)
                {
                    var icheckIntegrity = m_object as ICheckIntegrityReporter;
                    // The object's own check runs only without unresolved references; an exception
                    // from it is logged as corruption with its full text.
                    if (icheckIntegrity != null && !HasUnresolvedReferences)
                    {
                        try
                        {
                            icheckIntegrity.CheckIntegrity(report);
                        }
                        catch (Exception ex)
                        {
                            report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, "Exception was thrown\n" + ex.ToString());
                        }
                    }
                }
                else
                {
                    report.AddLog(ModelIntegrityStatus.HasWarning, ObjectKey, "m_object is null when we CheckIntegrity.");
                }

                // An instance of an obsolete class gets an Obsolete entry.
                if (m_instance != null && ECHelpers.IsClassObsolete(m_instance.ClassDefinition))
                {
                    report.AddLog(ModelIntegrityStatus.Obsolete, ObjectKey, "Object is and INstance of an Obsolete Class.");
                }

                if (HasUnresolvedReferences)
                {
                    report.AddLog(ModelIntegrityStatus.HasWarning, ObjectKey, "Contains Unresolved Reference.");
                }

                // Object not persisted
                if (isOk && State == InstanceState.Inserted)
                {
                    // An instance never persisted is logged as corrupted.
                    report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, "Object is not persisted.");
                }

                //
                //          Relationship Cardinality
                //

                foreach (DirectedRelationship rel in m_objectSpace.Context.GetRelations(ECClass))
                {
                    // The broker is queried with the heavyweight form of each relationship class,
                    // keeping its direction, for relationships stored on this side only.
                    DirectedRelationship updatedRel = new DirectedRelationship((ECRelationshipClass)ModelLightweightClass.GetHeavyweightRelationshipClass(rel.RelationshipClass), rel.RelatedDirection);
                    foreach (RelationDescriptor relDesc in m_objectSpace.DataConnection.ObjectSpaceDataBroker.GetInconsistentRelationships(this.HWInstance, updatedRel))
                    {
                        ObjectKeyInternal ecKey = null;
                        
                        // When the broker knows the target class, the logged key carries its
                        // lightweight class; otherwise the key holds only the instance id.
                        if (relDesc.TargetClass != null)
                        {
                            ecKey = new ObjectKeyInternal(relDesc.InstanceId, ObjectSpace.GetLightweightClass(relDesc.TargetClass));
                        }
                        else
                        {
                            ecKey = new ObjectKeyInternal(relDesc.InstanceId);
                        }
                        report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, rel, ecKey, "The Relationship to target is on this side only while it should be on both sides.");
                    }

                    //IsRelatedCarinalityOne
                    if (((rel.RelatedDirection == RelatedInstanceDirection.Forward && !rel.RelationshipClass.Target.Cardinality.IsUpperLimitUnbounded()) ||
                        (rel.RelatedDirection == RelatedInstanceDirection.Backward && !rel.RelationshipClass.Source.Cardinality.IsUpperLimitUnbounded())))
                    {

                        // When the related end's upper cardinality is bounded, the stored
                        // relationship descriptors are counted and more than one is logged as
                        // corrupted.
                        IEnumerable<RawRelationshipDescriptor> relations = this.ObjectSpace.GetRelationshipDescriptors(m_objectKey, rel);
                        int count = 0;
                        foreach (RawRelationshipDescriptor rd in relations)
                        {
                            count++;
                        }
                        if (count > 1)
                        {
                            report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, rel, "Cardinality is ONE and related instances > 1.");
                        }
                    }
                }

                // In-memory lists are checked next: a cardinality-one relation holding two entries
                // is corrupted.
                foreach (BaseObjectList list in GetRelations(RelationCategories.All, null))
                {
                    DirectedRelationship rel = list.Relation.DirectedRelationship;
                    if (list.Relation.IsRelatedCarinalityOne && list.Count > 1)
                    {
                        report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, rel, "More than one child, for cardinality 1.");
                    }

                    if (list.ContainsUnresolvedReferences)
                    {
                        report.AddLog(ModelIntegrityStatus.HasWarning, ObjectKey, rel, "Contains Unresolved Reference");
                        foreach (string msg in list.AdditionalUnresolvedMessages)
                        {
                            // Additional messages starting with '<' are logged without that first
                            // character and with false as the last argument, others as they are
                            // with true; for example "<x" is logged as "x" with false.
                            if (msg.StartsWith("<"))
                            {
                                report.AddLog(ModelIntegrityStatus.HasWarning, ObjectKey, rel, msg.Substring(1), false);
                            }
                            else
                            {
                                report.AddLog(ModelIntegrityStatus.HasWarning, ObjectKey, rel, msg, true);
                            }
                        }

                    }

                    // Each resolved link whose target the ObjectSpace knows as deleted is logged
                    // as corrupted, with the target key in the message.
                    for (int i = 0; i < list.CountInternal; i++)
                    {
                        ObjectBucket bck = list.GetBucketAt(i);
                        if (!bck.IsUnresolved && m_objectSpace.IsObjectDeleted(bck.ObjectKey))
                        {
                            report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, rel, "Link to an element that is deleted: [" + bck.ObjectKey + "]");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the exception message is kept here, unlike the full text logged for the
                // object's own check.
                report.AddLog(ModelIntegrityStatus.IsCorrupted, ObjectKey, ex.Message);
            }
            return report;
        }
        #endregion IsModelIntegrityOk

        #region CLRObject
        /// <summary>
        /// Load CLR instance if it is possible.
        /// </summary>
        public void LoadCLRObjectIfNotLoaded()
        {
            // Only the object reference is tested: an instance whose object is missing is reloaded
            // from the provider, which binds its lists on the way.
            if (m_object == null)
            {
                // SynchronizeCLRObjectFromProvider
                GetECInstanceFromProvider();

            }
        }

        /// <summary>
        /// Queries the provider every time; GetECInstanceFromProvider leaves the current object in
        /// place when one is loaded.
        /// </summary>
        public void ReloadCLRObject()
        {
            GetECInstanceFromProvider();
        }




        public object CLRObject
        {
            get
            {
                var ret = m_object;
                return m_object;
            }
        }
        #endregion CLRObject



        /// <summary>
        /// Nothing is written here; the next BuildChangeSet reaching this instance turns the flag
        /// into a cascade delete.
        /// </summary>
        public void MarkForDeletion()
        {
            this.m_markedForDeletion = true;
        }

        /// <summary>
        /// Walks this instance and, for the ObjectGraph depth, its related instances depth-first
        /// with an explicit stack instead of recursion. Each instance is checked with Condition,
        /// written by Before, has its children scheduled by Recurse, and runs Final after all its
        /// children are done.
        /// </summary>
        internal void BuildChangeSet(InternalChangeSet changeSet, PersistDepth persistDepth)
        {
            Stack<RecursionStackEntry> stack = new Stack<RecursionStackEntry>();
            stack.Push(new RecursionStackEntry(this, RecursionStackEntryState.Initial, null));
            while (stack.Count > 0)
            {
                // Because the stack is LIFO, an instance's Final entry is pushed before its
                // children's entries and is popped only after every child subtree has finished.
                RecursionStackEntry cur = stack.Pop();
                switch (cur.State)
                {
                    case RecursionStackEntryState.Initial:
                        if (cur.Inst.Condition(changeSet))
                        {
                            // Prepare to call final
                            cur.Inst.Before(changeSet, persistDepth);
                            // Final must sit below the entries pushed by Recurse so relationships
                            // are written after the children have been added to the change set.
                            stack.Push(new RecursionStackEntry(cur.Inst, RecursionStackEntryState.Final, null));

                            cur.Inst.Recurse(changeSet, persistDepth, stack);
                        }
                        break;
                    case RecursionStackEntryState.Intermediate:
                        // An Intermediate entry resumes the parent's child cursor: it pushes
                        // itself back, then the next child, so the child runs first and the cursor
                        // is asked again afterwards. When the cursor is exhausted the entry is
                        // dropped and the parent's Final comes next.
                        ObjectBucket bck = cur.Context.GetNextBucket();
                        if (bck != null)
                        {
                            stack.Push(cur);
                            // Trace for parent P with children A and B: P Initial pushes P Final,
                            // P Intermediate and A Initial; A is processed; P Intermediate pushes
                            // itself and B Initial; B is processed; P Intermediate finds nothing;
                            // P Final runs.
                            stack.Push(new RecursionStackEntry(m_objectSpace.GetInstanceInternal(bck.ObjectKey, false), RecursionStackEntryState.Initial, null));
                        }
                        break;
                    case RecursionStackEntryState.Final:
                        cur.Inst.Final(changeSet, persistDepth);
                        break;
                    default:
                        break;
                }
            }
        }
        /// <summary>
        /// Decides whether an instance is written: read-only, deleted, unloaded and not marked for
        /// deletion, or already in the change set are all skipped.
        /// </summary>
        private bool Condition(InternalChangeSet changeSet)
        {
            if (IsReadOnly)
                return false;

            if (State == InstanceState.Deleted)
                return false;

            if (!m_markedForDeletion && m_object == null)
                return false;

            // This last test stops cycles: Before adds the instance to the change set, so reaching
            // it again through another relationship ends here.
            if (m_instance != null && changeSet.InChangeSet(m_instance))
                return false;
            return true;
        }

        /// <summary>
        /// Writes one instance into the change set: records it in the current transaction snapshot,
        /// updates its state from the snapshot comparison, then either cascades a pending deletion
        /// or adds it as new, unchanged or modified.
        /// </summary>
        private void Before(InternalChangeSet changeSet, PersistDepth persistDepth)
        {
            // Registering with the transaction snapshot before the state changes lets that
            // snapshot restore the values seen before this persist.
            if (this.m_objectSpace.CurrentDynamicTransactionSnapshot != null)
            {
                this.m_objectSpace.CurrentDynamicTransactionSnapshot.AddAndGet(this);
            }

            bool haveToRecreateSnapshot;
            // Must run before the switch below, which reads the state UpdateState may change from
            // Unchanged to Updated.
            UpdateState(out haveToRecreateSnapshot);

            // A pending deletion is consumed here and replaces the normal write; the cascade adds
            // the instance and its dependent children as deleted.
            if (m_markedForDeletion)
            {
                m_markedForDeletion = false;

                // recurse
                AddInstanceAsDeletedAndPerformCascadeDelete(changeSet, true);
                return;
            }

            switch (m_state)
            {
                // A new instance gets its first snapshot, is added as New and becomes Unchanged,
                // so a second persist without edits adds it only as unset.
                case InstanceState.Inserted:
                    StoreSnapShot();
                    AddInstance(changeSet, ChangeSetElementState.New);
                    m_state = InstanceState.Unchanged;
                    break;
                // Unchanged instances are still added, unmarked, so Condition sees them as
                // visited.
                case InstanceState.Unchanged:
                    AddInstance(changeSet, ChangeSetElementState.Unset);
                    break;
                // The snapshot is rebuilt or updated as UpdateState requested, so the current
                // values become the baseline for the next comparison.
                case InstanceState.Updated:
                    StoreSnapShot(haveToRecreateSnapshot);
                    m_state = InstanceState.Unchanged;
                    AddInstance(changeSet, ChangeSetElementState.Modified);
                    break;
                default:
                    break;
            }

        }


        /// <summary>
        /// Starts tracking the object, then schedules children only for the ObjectGraph depth.
        /// </summary>
        private void Recurse(InternalChangeSet changeSet, PersistDepth persistDepth, Stack<RecursionStackEntry> callStack)
        {
            if (m_object != null) m_objectSpace.CheckAndStartTracking(m_object);
            if (m_relations == null)
                return;
            if (persistDepth != PersistDepth.ObjectGraph)
                return;

            // Followed lists are holds, embeds, held-by and referenced lists kept by
            // FilterOutReferenced; embedded-by lists are not followed.
            InstanceContext context = new InstanceContext(GetRelations(RelationCategories.Holds | RelationCategories.Embeds | RelationCategories.HeldBy | RelationCategories.Referenced, FilterOutReferenced));
            ObjectBucket bck = context.GetNextBucket();
            // The first child is taken now; only when one exists are the parent's Intermediate
            // entry and the child's Initial entry pushed, child on top.
            if (bck != null)
            {
                callStack.Push(new RecursionStackEntry(this, RecursionStackEntryState.Intermediate, context));
                callStack.Push(new RecursionStackEntry(m_objectSpace.GetInstanceInternal(bck.ObjectKey, false), RecursionStackEntryState.Initial, null));
            }
        }

        /// <summary>
        /// Relationship instances are written only for instances not deleted by Before; deleted
        /// ones already wrote theirs during the cascade.
        /// </summary>
        private void Final(InternalChangeSet changeSet, PersistDepth persistDepth)
        {
            if (State != InstanceState.Deleted)
                PersistRelationshipsChangeSet(changeSet);
        }

        /// <summary>
        /// Parents through embedding or holding whose relationships propagate changes to the
        /// parent; all of them, not only the first.
        /// </summary>
        public ObjectSet GetParentsAffectedByChange()
        {
            return GetParentsInternal(true, true, true, false);
        }

        /// <summary>
        /// Iterator; yields nothing for a deleted instance or one without bound relations. Loading
        /// happens on first enumeration.
        /// </summary>
        internal IEnumerable<ObjectKey> GetGraphicalHierarchyParents()
        {
            if (m_state == InstanceState.Deleted)
                yield break;

            LoadCLRObjectIfNotLoaded();
            if (m_relations != null)
            {
                if (m_relations.IsEmpty)
                    yield break;

                RelationCategories cat = RelationCategories.None;
                cat |= RelationCategories.EmbeddedBy;
                cat |= RelationCategories.HeldBy;

                foreach (BaseObjectList list in GetRelations(cat, null))
                {
                    // Only embedded-by and held-by lists whose relationship belongs to the graphic
                    // hierarchy are used; every bucket key is yielded, including unresolved ones.
                    if (IsGraphicRelation(list.Relation.DirectedRelationship, false))
                    {
                        DirectedRelationshipDescriptor relDesc = list.Relation;

                        IEnumerator<ObjectBucket> itr = list.GetBucketEnumerator();
                        while (itr.MoveNext())
                        {
                            yield return itr.Current.ObjectKey;    
                        }
                    }
                }
            }
            yield break;


        }
        /// <summary>
        /// Collects, from every bound list whose relationship is a change substitute, each related
        /// object and the substitute objects the ObjectSpace reports for it. Deleted or unrelated
        /// instances give an empty set.
        /// </summary>
        public ObjectSet GetChangeSubstituteObjects()
        {
            ObjectSetInternal set = new ObjectSetInternal();
            if (m_state == InstanceState.Deleted)
                return set;
            LoadCLRObjectIfNotLoaded();
            if (m_relations == null || m_relations.IsEmpty)
                return set;
            RelationCategories cat = RelationCategories.All;
           
            foreach (BaseObjectList list in GetRelations(cat, null))
            {
                if (ECHelpers.IsChangeSubstitute(list.Relation.DirectedRelationship))
                {
                    IEnumerator<ObjectBucket> itr = list.GetBucketEnumerator();
                    while (itr.MoveNext())
                    {
                        // Each related key is taken once and only when its object could be
                        // obtained; its own substitutes are then added, skipping null ones.
                        if (!set.ContainsKey(itr.Current.ObjectKey))
                        {
                            object item = itr.Current.GetObject();
                            if(item != null)
                            {
                                set.Add(itr.Current.ObjectKey, item);
                                foreach (object substituteObject in m_objectSpace.GetChangeSubstituteObjects(itr.Current.ObjectKey))
                                {
                                    if (substituteObject != null)
                                    {
                                    set.Add(m_objectSpace.GetObjectKey(substituteObject), substituteObject);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return set;
        }


        public bool IsObjectLoaded
        {
            get { return m_object != null; }
        }

        /// <summary>
        /// Called after an insert was committed: the instance adopts the key assigned by the
        /// commit, writes its id into the CLR object and has the ObjectSpace reindex it from the
        /// old key.
        /// </summary>
        public void PostProcessCommitChangeSetForInserted(InstanceBucket instanceBucket)
        {
            ObjectKeyInternal oldKey = ObjectKey;
            // Assigning the key also drops the instance cache tied to the temporary key.
            ObjectKey = instanceBucket.ObjectKey;
            AssignInstanceIdToCLRObject(m_object, ObjectKey.InstanceId);
            m_objectSpace.UpdateKey(oldKey, ObjectKey);
            this.m_isPersisting = true;
        }

        /// <summary>
        /// Called after a delete was committed: the key becomes the deleted form of the old key,
        /// the CLR object takes its id, and the instance is no longer persisting.
        /// </summary>
        public void PostProcessCommitChangeSetForDeleted(IECInstance instance)
        {
            ObjectKeyInternal oldKey = this.ObjectKey;
            ObjectKey = oldKey.GetObjectKeyForDeleted();
            AssignInstanceIdToCLRObject(m_object, this.ObjectKey.InstanceId);
            this.m_objectSpace.UpdateKeyForDeletion(oldKey, this.ObjectKey);
            this.m_isPersisting = false;
        }

        /// <summary>
        /// Delegates to the light class on the loaded object; nothing happens for other class
        /// kinds.
        /// </summary>
        public void ResetTransactionFlags()
        {
            ModelLightweightClass lightClass = this.ECClass as ModelLightweightClass;
            if (lightClass != null)
            {
                lightClass.ResetTransactionFlags(this.CLRObject);
            }
        }

        #region IsParentOf
        /// <summary>
        /// True when no resolved parent exists through embedded-by or held-by lists, whether or not
        /// those relationships propagate changes; the search stops at the first parent found.
        /// </summary>
        public bool IsOrphan
        {
            get
            {
                // Check if one of the parent is null.
                return GetParentsInternal(true, true, false, true).IsEmpty;
            }
        }
        #endregion IsParentOf

        #region GetRelatedObjects
        /// <summary>
        /// Retrieve the object for a given relationship.
        /// </summary>
        /// <param name="rel">The relationship</param>
        /// <param name="firstOnly">Indicate that the method should stop after one object has been found</param>
        /// <param name="withUnresolved">Include unresolved links</param>
        /// <param name="checkUnknown">Indicate if we should also fetch related unknown implicit relationship</param>
        /// <returns>An object that represents set of related objects.</returns>
        public ObjectSet GetRelatedObjects(DirectedRelationship rel, bool firstOnly, bool withUnresolved, bool checkUnknown)
        {
            // Relationships not bound on this instance are read from persistence when the relatee
            // supports this class, plus unknown relationships on request; only resolved objects
            // are returned then and firstOnly and withUnresolved have no effect.
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));
            ObjectSetInternal set = new ObjectSetInternal();

            if (m_relations == null) return set;
            // Bound relationships are served from the in-memory list instead of persistence.
            if (!m_relations.Contains(rel))
            {
                if (rel.RelateeSupportClass(ECClass))
                {
                    foreach (ObjectBucketInternal bck in LoadRelationships(rel, false))
                    {
                        ObjectBucket bucket = new ObjectBucket(bck, this);
                        if (!bucket.IsUnresolved)
                        {
                            set.Add(bucket.ObjectKey, bucket.GetObject());
                        }
                    }
                }
                // Unknown relationships found through the instance cache are added to the same
                // set.
                if (checkUnknown)
                {
                    foreach (ObjectBucket bck in LoadUnknownRelationships(rel))
                    {
                        if (!bck.IsUnresolved)
                        {
                            set.Add(bck.ObjectKey, bck.GetObject());
                        }
                    }
                }

                return set;
            }
            // In-memory path: unresolved entries are included only with withUnresolved, and with a
            // null object; firstOnly returns after the first entry included.
            IEnumerator<ObjectBucket> itr = m_relations[rel].GetBucketEnumerator();
            while (itr.MoveNext())
            {
                if (!itr.Current.IsUnresolved || withUnresolved)
                {
                    set.Add(itr.Current.ObjectKey, itr.Current.IsUnresolved ? null : itr.Current.GetObject());
                    if(firstOnly)
                        return set;
                }
            }
            return set;
        }
        #endregion RelatedObjects

        /// <summary>
        /// The relationships defined for the class of the lightweight instance, which may be loaded
        /// by this call.
        /// </summary>
        public IEnumerable<DirectedRelationship> GetAllRelationships()
        {
            return m_objectSpace.Context.GetRelations(ECInstance.ClassDefinition);
        }

        /// <summary>
        /// Logs the key, each property value serialized as XML text, and the buckets of every bound
        /// relationship; deleted instances and unloaded lists are noted instead of listed.
        /// </summary>
        public void Dump(Logger sw)
        {
            sw.Log(">>> Instance [{0}]", this.ObjectKey);
            if (m_state == InstanceState.Deleted)
            {
                sw.Log("    DELETED");
                return;
            }
            ECInstanceXmlStringWriter xmlSw = new ECInstanceXmlStringWriter();
            if(this.m_instance != null)
            {
                foreach (IECPropertyValue pv in this.m_instance)
                {
                    sw.Log(pv.AccessString + " [" + xmlSw.SerializePropertyValue(pv) + "]");
                }
            }
            else
            {
                sw.Log("    NOT LOADED");
            }

           if (m_relations == null)
                return;

            foreach (DirectedRelationship rel in GetAllRelationships())
            {
                if (m_relations.Contains(rel))
                {

                    sw.Log("    [{0}]", rel);
                    BaseObjectList list = m_relations[rel];
                    // An unloaded list is reported as such instead of being loaded for the dump.
                    if (!list.IsLoaded)
                    {
                        sw.Log("        NOT LOADED");
                    }
                    else
                    {
                        for (int i = 0; i < list.Count; i++)
                        {
                            ObjectBucket bucket = list.GetBucketAt(i);
                            sw.Log("        [{0}] - Persisted = {1}", bucket.ObjectKey, bucket.IsPersitedInRepository);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// State-based: true once the instance is no longer Inserted, i.e. it has been handed to a
        /// change set at least once.
        /// </summary>
        public bool IsPersisted
        {
            get { return (m_state != InstanceState.Inserted); }
        }
        /// <summary>
        /// Key-based: asks the ObjectKey whether it denotes an instance persisting in the
        /// repository.
        /// </summary>
        public bool IsPersistedInRepository
        {
            get { return ObjectKey.IsPersisting;  }
        }

        public void GetRelatedObjects(DependentObjectsFilter filter, DependentObjectsGatherer gatherer)
        {
            DependencyRelations relations = null;
            // The elected relations are cached on the ECClass; when absent they are built from
            // this instance's bound relations and the filter, then reused for every later call on
            // that class.
            if (!NamedValueAccessor<ElectedRelationAccessor, DependencyRelations>.TryGetFrom((IExtendable)ECClass, out relations))
            {
                relations = new DependencyRelations(ECClass, m_relations.Relations, filter);
            }
            foreach (DirectedRelationship rel in relations.GetRelations(gatherer))
            {
                // Gatherers not interested in read-only related objects always read from
                // persistence, leaving read-only related instances out.
                if (gatherer.IsNotInterestByReadOnlyRelated)
                {
                    foreach (ObjectBucketInternal bck in LoadRelationships(rel, true))
                    {
                        ObjectBucket bucket = new ObjectBucket(bck, this);
                        if (!bucket.IsUnresolved)
                            gatherer.OnRelatedObject(rel, new ObjectAccessor(this.ObjectSpace, bucket.ObjectKey));
                    }
                }
                else
                {
                    // A relationship not bound on this instance is loaded from persistence
                    // instead of the in-memory list.
                    BaseObjectList boundList;
                    // For other gatherers a bound, non-null list answers from memory; only
                    // resolved buckets are reported.
                    if (!m_relations.TryGetValue(rel, out boundList) || boundList == null)
                    {
                        foreach (ObjectBucketInternal bck in LoadRelationships(rel, false))
                        {
                            ObjectBucket bucket = new ObjectBucket(bck, this);
                            if (!bucket.IsUnresolved)
                                gatherer.OnRelatedObject(rel, new ObjectAccessor(this.ObjectSpace, bucket.ObjectKey));
                        }
                        continue;
                    }
                    foreach (ObjectBucket bucket in boundList.GetBuckets())
                    {
                        if (!bucket.IsUnresolved)
                            gatherer.OnRelatedObject(rel, new ObjectAccessor(this.ObjectSpace, bucket.ObjectKey));
                    }

                }
            }
        }

        /// <summary>
        /// Iterator over resolved entries of a bound list whose lightweight class is unknown or
        /// derives from relatedClass, each paired with its associated string; an unbound
        /// relationship yields nothing.
        /// </summary>
        internal IEnumerable<QualifiedInstanceKeyHolder> GetRelatedInstances(DirectedRelationship dir, IECClass relatedClass)
        {
            BaseObjectList list;
            if (m_relations.TryGetValue(dir, out list))
            {
                foreach (ObjectBucket bucket in list.GetBuckets())
                {
                    var key = bucket.ObjectKey;
                    if (!key.IsUnresolved)
                    {
                        if (key.LWClass == null || ((ECClass)key.LWClass).Is(relatedClass))
                        {
                            yield return new QualifiedInstanceKeyHolder(key, bucket.GetAssociatedString());
                        }                            
                    }
                }
            }
        }

        /// <summary>
        /// Delegates to the instance cache, which may create it for this key first.
        /// </summary>
        internal void SetRelated(DirectedRelationship dir, ObjectBucket bucket)
        {
            Cache.SetRelated(dir, bucket);
        }

        /// <summary>
        /// Asks the ObjectSpace whether this key is pinned; pinned objects are never
        /// cascade-deleted from this instance.
        /// </summary>
        internal bool IsPinned
        {
            get { return this.ObjectSpace.IsPinned(m_objectKey); }
        }
        #endregion Public Methods
        #region Internals

        #region StoreSnapshot

        /// <summary>
        /// Rebuilds or updates the property snapshot and takes a new extension snapshot from the
        /// light class; for other class kinds the extension snapshot becomes null.
        /// </summary>
        private void StoreSnapShot(bool haveToRecreateSnapShot)
        {
            m_hasCreatedSnashot = false;
            MakeSignature(haveToRecreateSnapShot);  // makeSignature will set the HasCreatedSnapshot If something hare to be record
            var lightClass = ECClass as ModelLightweightClass;
            if (lightClass != null)
            {
                m_extensionSnapshot = lightClass.GetSnapshot(m_object);
            }
            else
            {
                m_extensionSnapshot = null;
            }

            // The transaction snapshot's extension copy is refreshed only when m_hasCreatedSnashot
            // was set again during this call.
            if (m_hasCreatedSnashot)
            {
                var sp = this.ObjectSpace.CurrentDynamicTransactionSnapshot;
                if (sp != null)
                {
                    Snapshot snapshot = sp.Get(this);
                    if (snapshot != null)
                    {
                        snapshot.UpdateExtensionSnapshot();
                    }
                }
            }


        }
        /// <summary>
        /// Default form: an existing property snapshot is updated rather than rebuilt.
        /// </summary>
        internal void StoreSnapShot()
        {
            StoreSnapShot(false);
        }
        #endregion StoreSnapshot

        #region query / Get HW stuff / upload

        /// <summary>
        /// True when the instance or one of its bound lists holds a link that cannot be resolved;
        /// the answer is computed once and then cached in m_unresolvedProcessState.
        /// </summary>
        public bool HasUnresolvedReferences
        {
            get
            {
                try
                {
                    // Once isUnresolvedVerified is set, the cached IsUnresolved bit answers
                    // without rescanning.
                    if ((m_unresolvedProcessState & UnresolvedProcessState.isUnresolvedVerified) == UnresolvedProcessState.isUnresolvedVerified)
                    {
                        return (m_unresolvedProcessState & UnresolvedProcessState.IsUnresolved) == UnresolvedProcessState.IsUnresolved;
                    }

                    // Clean States so no further isUnresolvedVerified ss read.
                    m_unresolvedProcessState &= ~(UnresolvedProcessState.isUnresolvedVerified | UnresolvedProcessState.IsUnresolved);

                    if ((m_unresolvedProcessState & UnresolvedProcessState.lookAtMeForUnresolved) == UnresolvedProcessState.lookAtMeForUnresolved)
                    {
                        // We are recursing, so there must be a loop somewhere then simply return false.
                        // The loop will be able to return when there is no loop.
                        return false;
                    }

                    // Marks this instance as being scanned; any nested read of this property on
                    // the same instance during the scan takes the branch above and returns false.
                    m_unresolvedProcessState |= UnresolvedProcessState.lookAtMeForUnresolved;

                    // Relationships recorded through AddInUnresolvedRelationships settle the
                    // answer at once.
                    if (m_unresolvedRelations.Count > 0)
                    {
                        m_unresolvedProcessState |= UnresolvedProcessState.IsUnresolved;
                        return true;
                    }
                    
                    var lightClass = ECClass as ModelLightweightClass;
                    // Each bound list is checked against the descriptor of its inverse
                    // relationship on this class; lists whose own descriptor sets
                    // IgnoreUnresolvedCheck are skipped.
                    foreach (var list in this.GetRelations(RelationCategories.All, null))
                    {
                        var rel1 = list.Relation;
                        var rel2 = lightClass.GetDirectedRelationshipDescriptor(list.Relation.DirectedRelationship.ConstructInverse());
                        if (!rel1.IgnoreUnresolvedCheck)
                        {
                            var rel2Ignoreunresolved = rel2.CanBeUnresolved;
                            // When the inverse descriptor allows unresolved links, an unresolved
                            // list counts at once. With either inverse flag set the items are
                            // scanned: a null item counts, and with ReferenceCanHaveUnresolved so
                            // does an item the ObjectSpace reports unresolved.
                            if (rel2Ignoreunresolved && list.IsUnresolved)
                            {
                                m_unresolvedProcessState |= UnresolvedProcessState.IsUnresolved;
                                return true;
                            }
                            var rel1AllowUnresolved = rel2.ReferenceCanHaveUnresolved;
                            if (rel1AllowUnresolved || rel2Ignoreunresolved)
                            {
                                foreach (object item in list)
                                {
                                    if (item == null)
                                    {
                                        m_unresolvedProcessState |= UnresolvedProcessState.IsUnresolved;
                                        return true;
                                    }
                                    else if (rel1AllowUnresolved && this.ObjectSpace.IsObjectUnresolved(item))
                                    {
                                        m_unresolvedProcessState |= UnresolvedProcessState.IsUnresolved;
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }
                finally
                {
                    // Runs on every exit, including the early returns and the re-entrant false:
                    // lookAtMeForUnresolved is dropped and isUnresolvedVerified set, so the
                    // IsUnresolved bit left by this pass becomes the cached answer.
                    m_unresolvedProcessState &= ~UnresolvedProcessState.isUnresolvedVerified;
                    m_unresolvedProcessState &= ~UnresolvedProcessState.lookAtMeForUnresolved;
                    m_unresolvedProcessState |= UnresolvedProcessState.isUnresolvedVerified;

                }

                return false;
            }
        }



        /// <summary>
        /// Key under which a class's DependencyRelations is attached to the IECClass through
        /// NamedValueAccessor.
        /// </summary>
        [Bentley.Collections.KeyName("BCOE.ElectedRelation")]
        private sealed class ElectedRelationAccessor : NamedValueAccessor<ElectedRelationAccessor, DependencyRelations>
        {
        }

        /// <summary>
        /// Relationships of a class grouped by the filter's relation type index. The constructor
        /// attaches the object to the class, so GetRelatedObjects builds it once per class, from
        /// the relations bound on the first instance that asks.
        /// </summary>
        private sealed class DependencyRelations
        {
            List<List<DirectedRelationship>> m_electedRelations = new List<List<DirectedRelationship>>();
            public DependencyRelations(IECClass ecClass, IEnumerable<DirectedRelationship> relations, DependentObjectsFilter filter)
            {
                // One list per relation type: with RelationTypeCount 3, three lists are created,
                // and a relationship that CheckRelation accepts for indexes 0 and 2 appears in the
                // first and third.
                for (int i = 0; i < filter.RelationTypeCount; i++)
                {
                    List<DirectedRelationship> elected = new List<DirectedRelationship>();
                    m_electedRelations.Add(elected);
                    foreach (DirectedRelationship rel in relations)
                    {
                        if (filter.CheckRelation(rel, i))
                            elected.Add(rel);
                    }
                }
                NamedValueAccessor<ElectedRelationAccessor, DependencyRelations>.SetIn((IExtendable)ecClass, this);
            }

            /// <summary>
            /// The gatherer's RelationTypeIndex picks the list; an index outside 0 to
            /// RelationTypeCount - 1 makes the List indexer throw ArgumentOutOfRangeException.
            /// </summary>
            public IEnumerable<DirectedRelationship> GetRelations(DependentObjectsGatherer gather)
            {
                return m_electedRelations[gather.RelationTypeIndex];
            }
        }


        /// <summary>
        /// Pageable data source that copies every element of all pages of a QueryResults into a
        /// list when constructed, so Count and Items read that list; disposing the supplier
        /// disposes the wrapped results.
        /// </summary>
        private class CivilOnlyResultsSupplier : IPageableContainerDataSupplier<IECInstance>, IDisposable
        {

            private QueryResults m_initialResults;
            private IList<IECInstance> m_results = new List<IECInstance>();

            public CivilOnlyResultsSupplier(QueryResults initialResults)
            {
                m_initialResults = initialResults;
                foreach (var results in initialResults.ElementsInAllPages)
                {
                    m_results.Add(results);
                }
            }

            public int Count { get { return m_results.Count; } }

            IEnumerable<IECInstance> IPageableContainerDataSupplier<IECInstance>.Items { get { return m_results; } }

            void IDisposable.Dispose() { m_initialResults.Dispose(); }
        }
        #endregion query / Get HW stuff / upload



        #region BDF Serialization / Deserialization
        /// <summary>
        /// Saved transactional state of an instance: state, property values, extension snapshot,
        /// read-only flag and per-relationship list snapshots. Restore writes them back to roll the
        /// instance back.
        /// </summary>
        internal class Snapshot
        {
            private InstanceState m_state;
            private List<ValueAccessorValuePairContainer> m_properties;
            private ObjectSnapShot m_extensionSnapShot;

            private IDictionary<DirectedRelationship, BaseObjectList.Snapshot> m_relations;
            private Instance m_instance;
            private bool m_isReadOnly;
            private bool m_startTracking;

            public Snapshot(Instance instance, bool startTracking)
            {
                m_instance = instance;
                m_state = instance.m_state;
                m_properties = new List<ValueAccessorValuePairContainer>();
                // When the instance has no property snapshot yet but has a lightweight instance,
                // one is created and also kept on the instance; each entry is then wrapped in a
                // new container for this Snapshot.
                if (instance.m_snapshotProperties == null && instance.m_instance != null)
                {
                    instance.m_snapshotProperties = LightECInstanceSerializer.CreateSnapShot(instance.m_instance);
                }
                foreach (var element in instance.m_snapshotProperties)
                {
                    m_properties.Add(new ValueAccessorValuePairContainer(element));
                }
                // Only the reference is kept; UpdateExtensionSnapshot takes the instance's newer
                // one when StoreSnapShot replaces it.
                m_extensionSnapShot = instance.m_extensionSnapshot;
                m_relations = new Dictionary<DirectedRelationship, BaseObjectList.Snapshot>();
                m_isReadOnly = instance.IsReadOnly;

                // Tells Restore's caller whether the snapshot was taken when tracking started.
                m_startTracking = startTracking;
            }

            public void UpdateExtensionSnapshot()
            {
                m_extensionSnapShot = m_instance.m_extensionSnapshot;
            }
            /// <summary>
            /// Only the first snapshot of a relationship list is kept; later calls for the same
            /// directed relationship are ignored, so Restore brings the list back to its state at
            /// the first call.
            /// </summary>
            public void AddRelationList(BaseObjectList list)
            {
                if (!m_relations.ContainsKey(list.Relation.DirectedRelationship))
                {
                    var snapshot = new BaseObjectList.ManagedListSnapShot(list);
                    m_relations.Add(list.Relation.DirectedRelationship, snapshot);
                }
            }

            /// <summary>
            /// Variant for lists built from a CLR member: the snapshot is taken from the original
            /// member object instead of the managed list.
            /// </summary>
            public void AddRelationList(BaseObjectList list, object originalList)
            {
                if (!m_relations.ContainsKey(list.Relation.DirectedRelationship))
                {
                    var snapshot = new BaseObjectList.UnManagedListSnapShot(originalList);
                    m_relations.Add(list.Relation.DirectedRelationship, snapshot);
                }
            }

            /// <summary>
            /// Writes the state back, restores the CLR object's extension data when possible,
            /// resets property values, and restores each relation list that is still bound.
            /// </summary>
            public bool Restore()
            {
                m_instance.m_state = this.m_state;

                var lightClass = m_instance.ECClass as ModelLightweightClass;

                // The extension data is restored only for a model light class with a loaded object
                // and a saved extension snapshot.
                if(lightClass != null && m_instance.m_object != null && m_extensionSnapShot != null)
                {
                    lightClass.RestoreFromSnapshot(m_instance.m_object, m_extensionSnapShot);
                }

                m_instance.m_extensionSnapshot = m_extensionSnapShot;
                // Read-only instances keep their current property values, but the saved values
                // still become the instance's snapshot.
                if (!m_isReadOnly && m_properties != null)
                {
                    LightECInstanceSerializer.ResetFromSnapShot(m_instance.m_instance, m_properties);
                }
                m_instance.m_snapshotProperties = m_properties;
                // Relationships no longer bound, or bound to null after a detach, are skipped.
                foreach (KeyValuePair<DirectedRelationship, BaseObjectList.Snapshot> pair in m_relations)
                {
                    BaseObjectList list;
                    if (m_instance.m_relations.TryGetValue(pair.Key, out list))
                    {
                        if (list != null)
                        {
                            pair.Value.Restore(list);
                        }
                    }
                }
                // True only for snapshots made by GetSnapshotOnStartTracking.
                return m_startTracking;
            }
        }


        #endregion BDF Serialization / Deserialization

        /// <summary>
        /// Filter for GetRelations: returning true excludes the list.
        /// </summary>
        private delegate bool FilterOutDelegate(DirectedRelationshipDescriptor descr);

        /// <summary>
        /// Frame kinds of BuildChangeSet: Initial visits an instance, Intermediate resumes its
        /// child cursor, Final writes its relationships after all children.
        /// </summary>
        private enum RecursionStackEntryState
        {
            Initial,
            Intermediate,
            Final
        }

        #region Relations



        /// <summary>
        /// One stack frame: the instance, its frame kind, and for Intermediate frames the child
        /// cursor.
        /// </summary>
        private class RecursionStackEntry
        {
            public RecursionStackEntryState State { get; private set; }
            public Instance Inst { get; private set; }
            public InstanceContext Context { get; private set; }

            public RecursionStackEntry(Instance inst, RecursionStackEntryState state, InstanceContext context)
            {
                Inst = inst;
                State = state;
                Context = context;
            }
        }

        /// <summary>
        /// Cursor over a sequence of relation lists and, inside the current one, its loaded
        /// buckets, handing out one child bucket per call.
        /// </summary>
        private class InstanceContext
        {
            private IEnumerator<BaseObjectList> Lists;
            private IEnumerator<ObjectBucket> Buckets;

            public InstanceContext(IEnumerable<BaseObjectList> l)
            {
                Lists = l.GetEnumerator();
            }

            public ObjectBucket GetNextBucket()
            {
                if (Buckets != null)
                {
                    // Buckets already persisted in the repository are skipped when the target
                    // class of the current list's relationship asks for change propagation to new
                    // children only.
                    bool notRepersistedIfAlreadyPersisted = ECHelpers.PersistChangesPropagationOnNewChildOnly(Lists.Current.Relation.DirectedRelationship.RelationshipClass.Target);

                    while (Buckets.MoveNext())
                    {
                        ObjectBucket bck = Buckets.Current;
                        if (!(bck.IsPersitedInRepository && notRepersistedIfAlreadyPersisted))
                            return bck;
                    }
                }
                // When the current list is exhausted, or none was started, the next list's loaded
                // buckets become the cursor and the search repeats; null means every list is done.
                if (Lists.MoveNext())
                {
                    IEnumerable<ObjectBucket> children = Lists.Current.GetLoaded();
                    Buckets = children.GetEnumerator();

                    // Example: lists A with no loaded buckets and B with one: the first call opens
                    // A, finds nothing, recurses to open B and returns its bucket.
                    return GetNextBucket();
                }

                return null;
            }
        }
        /// <summary>
        /// Category flags for GetRelations; All is 0x3E, the OR of 0x02, 0x04, 0x08, 0x10 and 0x20,
        /// i.e. every category.
        /// </summary>
        [Flags]
        private enum RelationCategories
        {
            None = 0x00,
            Holds = 0x02,
            Embeds = 0x04,
            HeldBy = 0x08,
            EmbeddedBy = 0x10,
            Referenced = 0x20,
            All = 0x3E,
        }

        /// <summary>
        /// Byte flags for HasUnresolvedReferences: IsUnresolved holds the answer,
        /// isUnresolvedVerified says that answer is current, lookAtMeForUnresolved marks a scan in
        /// progress.
        /// </summary>
        [Flags]
        private enum UnresolvedProcessState : byte
        {
            None = 0x00,
            IsUnresolved = 0x02,
            isUnresolvedVerified = 0x04,
            lookAtMeForUnresolved = 0x08,
        }



        #endregion Relations


        /// <summary>
        /// Selects relationships that can cascade a delete (false keeps them): an embedding always,
        /// anything else only when mandatory. A non-mandatory holding or reference is filtered out.
        /// </summary>
        private bool FilterOutNoCascadeDelete(DirectedRelationshipDescriptor descr)
        {
            if (descr.DirectedRelationship.Embeds)
                return false;
            if (descr.DirectedRelationship.Holds)
            {
                if (descr.IsMandatory)
                    return false;
                else
                    return true;
            }
            else if (!descr.IsMandatory)
                return true;
            return false;
        }
        /// <summary>
        /// Iterator over the buckets of a relationship that qualify for cascade deletion with this
        /// instance.
        /// </summary>
        private IEnumerable<ObjectBucket> FilterOutBuckets(IEnumerable<ObjectBucket> inBuckets, DirectedRelationshipDescriptor rel, bool rootIsDeleted, bool checkOrphanForRelation)
        {
            foreach (ObjectBucket bck in inBuckets)
            {
                // Unresolved links and pinned objects are never cascaded.
                if (bck.IsUnresolved || this.ObjectSpace.IsPinned(bck.ObjectKey))
                    continue;
                // A non-mandatory embedding cascades only when the root of the delete was deleted
                // explicitly; every other relationship passes this test.
                if (!rel.Embeds || !rel.IsNotMandatory || rootIsDeleted)
                {
                    if (rel.Holds)
                    {
                        // Held children must be orphans. With checkOrphanForRelation false the
                        // first clause asks IsOrphan and the second is always true; with it true
                        // the first is always true and IsOrphanForRelation is asked with this key
                        // and the inverse relationship.
                        if ((checkOrphanForRelation || m_objectSpace.IsOrphan(bck.ObjectKey))
                            && (!checkOrphanForRelation || m_objectSpace.IsOrphanForRelation(this.ObjectKey, bck.ObjectKey, rel.DirectedRelationship.ConstructInverse())))
                        {
                            yield return bck;
                        }
                    }
                    else
                    {
                        yield return bck;
                    }
                }
            }
        }

        /// <summary>
        /// Collects the children to delete along with this instance; for links in bound lists it
        /// also writes the deleted relationship instance into the change set.
        /// </summary>
        private List<ObjectBucket> CascadeDeleteChangeSet(InternalChangeSet changeSet, bool rootIsDeleted)
        {
            if (m_relations == null)
                return null;

            List<ObjectBucket> childsToBeCascadeDeleted = new List<ObjectBucket>();
            // Bound lists are first narrowed by FilterOutNoCascadeDelete, then their buckets by
            // FilterOutBuckets without the per-relationship orphan check.
            foreach (BaseObjectList list in GetRelations(RelationCategories.All, FilterOutNoCascadeDelete))
            {
                DirectedRelationshipDescriptor rel = list.Relation;
                IEnumerator<ObjectBucket> bucketEnumerator = list.GetBucketEnumerator();
                foreach (ObjectBucket bck in FilterOutBuckets(list.GetBuckets(), rel, rootIsDeleted, false))
                {
                    AddRemovedRelationship(changeSet, rel.DirectedRelationship, bck);
                    childsToBeCascadeDeleted.Add(bck);
                }
            }

            // Persisted instances also ask the broker for relationships stored for the heavyweight
            // instance; their targets are queued through the instance cache, without a deleted
            // relationship instance being written here.
            if (m_isPersisting)
            {// Cascade deleted relationship not ioniside
                // True when the class has no IsUnknownSubstituteOf value; then every relationship
                // returned is examined, otherwise only those not already bound in m_relations.
                bool onlyImplicitRelationship = ((ECClass as ModelLightweightClass).IsUnknownSubstituteOf == null);

                foreach (DirectedRelationship unknownRel in this.ObjectSpace.Master.DataConnection.ObjectSpaceDataBroker.GetRelations(HWInstance, onlyImplicitRelationship))
                {
                    if (onlyImplicitRelationship || !m_relations.Contains(unknownRel))
                    {
                        // A descriptor without class information is built so the same cascade
                        // filters apply; buckets here use the per-relationship orphan check.
                        DirectedRelationshipDescriptor rel = new DirectedRelationshipDescriptor(null, unknownRel);
                        if (!FilterOutNoCascadeDelete(rel))
                        {
                            foreach (ObjectBucket bck in FilterOutBuckets(LoadUnknownRelationships(unknownRel), rel, rootIsDeleted, true))
                            {
                                childsToBeCascadeDeleted.Add(bck);
                            }
                        }
                    }
                }
            }

            return childsToBeCascadeDeleted;
        }

        /// <summary>
        /// Decides which lists a persist traversal follows (true excludes): embedded-by, holds and
        /// embeds always; held-by only when the relationship class forces propagation to the
        /// holding parent; others only when they allow propagation and are reference relationships
        /// or force reference change.
        /// </summary>
        private bool FilterOutReferenced(DirectedRelationshipDescriptor rel)
        {
            if (rel.IsEmbeddedBy || rel.Holds || rel.Embeds)
                return false;
            if (rel.IsHeldBy)
            {
                if (ECHelpers.IsForcePersistChangePropagationToHoldingParent(rel.DirectedRelationship.RelationshipClass))
                    return false;
                return true;
            }
            if (rel.NoPersistChangePropagation)
                return true;

            IECClass ecClass = ECClass;
            if (!rel.ReferenceRelationship && !rel.ForceReferenceRelationshipChange)
                return true;
            return false;
        }

        /// <summary>
        /// Performs directly what Recurse schedules on the stack: starts tracking the object and,
        /// for the ObjectGraph depth, asks the ObjectSpace to build the change set of every loaded
        /// child on the followed lists.
        /// </summary>
        private void PersistChildrenChangeSet(InternalChangeSet changeSet, PersistDepth persistDepth)
        {
            if (m_object != null) m_objectSpace.CheckAndStartTracking(m_object);
            if (m_relations == null)
                return;
            if (persistDepth != PersistDepth.ObjectGraph)
                return;

            foreach (BaseObjectList list in GetRelations(RelationCategories.Holds | RelationCategories.Embeds | RelationCategories.HeldBy | RelationCategories.Referenced, FilterOutReferenced))
            {
                // Children already persisted in the repository are passed over when the target
                // class wants propagation to new children only.
                bool notRepersistedIfAlreadyPersisted = ECHelpers.PersistChangesPropagationOnNewChildOnly(list.Relation.DirectedRelationship.RelationshipClass.Target);
                foreach (ObjectBucket bck in list.GetLoaded())
                {
                    if (!(bck.IsPersitedInRepository && notRepersistedIfAlreadyPersisted))
                    {
                        m_objectSpace.BuildChangeSet(bck.ObjectKey, changeSet);
                    }
                }
            }
        }

        /// <summary>
        /// Compares the stored snapshot with the current values; the outputs say whether to rebuild
        /// the snapshot and whether the change is to be ignored as a dependency change.
        /// </summary>
        private bool IsDifferentFromSnapShot(out bool haveToRecreateSnapShot, out bool toIgnoreAsDependencyChange)
        {
            return LightECInstanceSerializer.Compare(m_snapshotProperties, out haveToRecreateSnapShot, out toIgnoreAsDependencyChange);
        }

        /// <summary>
        /// Moves a loaded Unchanged instance to Updated when its properties, extension data,
        /// representation or graphics differ from the last snapshot, and records on the lightweight
        /// instance how the change is to be treated.
        /// </summary>
        private void UpdateState(out bool haveToRecreateSnapShot)
        {
            haveToRecreateSnapShot = false;
            // A pending deletion keeps the state as it is; Before handles it separately.
            if (m_markedForDeletion)
                return;

            if (m_state == InstanceState.Unchanged && m_object != null)
            {
                bool toIgnoreAsDependencyChange = false;
                // A property difference sets Updated; when the comparison marks it as not a
                // dependency change, the IgnoredChange flag is set on m_instance.
                if (IsDifferentFromSnapShot(out haveToRecreateSnapShot, out toIgnoreAsDependencyChange))
                {
                    m_state = InstanceState.Updated;
                    if (toIgnoreAsDependencyChange)
                    {
                        NamedValueAccessor<IgnoredChangeAccessor, bool>.SetIn((IExtendable)m_instance, true);
                    }
                }

                ModelLightweightClass lightClass = ECClass as ModelLightweightClass;
                if (lightClass != null)
                {
                    // An extension difference reported by IsDirty takes precedence: the
                    // IgnoredChange flag is removed and the previous extension snapshot is
                    // attached to m_instance under PreviousStateAccessor.
                    if (lightClass.IsDirty(m_object, m_extensionSnapshot))
                    {
                        m_state = InstanceState.Updated;
                        NamedValueAccessor<IgnoredChangeAccessor, bool>.RemoveFrom((IExtendable)m_instance);
                        NamedValueAccessor<PreviousStateAccessor, ObjectSnapShot>.SetIn((IExtendable)m_instance, m_extensionSnapshot);
                    }
                    // A difference in representation alone still sets Updated, flagged as an
                    // ignored change.
                    if (m_state != InstanceState.Updated && lightClass.IsDifferentForRepresentation(m_object, m_extensionSnapshot))
                    {
                        m_state = InstanceState.Updated;
                        NamedValueAccessor<IgnoredChangeAccessor, bool>.SetIn((IExtendable)m_instance, true);
                    }
                }
            }

            // Outside post-commit processing, any state other than Updated is also checked for
            // changed graphics; the heavyweight instance is resolved from m_instance on first
            // need, and a change sets Updated with the IgnoredChange flag.
            if (!m_objectSpace.InPostCommit && m_state != InstanceState.Updated)
            {
                if (m_hwInstance == null)
                {
                    m_hwInstance = ModelLightweightClass.GetHeavyweightInstance(m_instance);
                }
                if (this.ObjectSpace.DataConnection.ObjectSpaceDataBroker.HasGraphicsChanged(m_hwInstance))
                {
                    m_state = InstanceState.Updated;
                    NamedValueAccessor<IgnoredChangeAccessor, bool>.SetIn((IExtendable)m_instance, true);
                }
            }
        }

        /// <summary>
        /// Rejects a relationship instance whose id equals the string form of Guid.Empty, then adds
        /// it to the change set once.
        /// </summary>
        private void AddInChangeSet(InternalChangeSet changeSet, IECRelationshipInstance inst)
        {
            if (inst.InstanceId == Guid.Empty.ToString())
                throw ThrowingPolicy.Apply(new Exception("InstanceId is Guid.Empty"));

            if (!changeSet.InChangeSet(inst))
            {
                changeSet.Add(inst);
            }
        }



        /// <summary>
        /// True when the relationship's list still has changes for the next
        /// PersistRelationshipsChangeSet.
        /// </summary>
        public bool IsListDirty(DirectedRelationship rel)
        {
            return m_dirtyRelations.Contains(rel);
        }



        #region Mapping CLR <=> ECInstance

        #region GetECInstanceFromCLRObject
        /// <summary>
        /// Builds the lightweight instance for a new CLR object from the class the mapper registers
        /// for its runtime type, and gives it the key's instance id; an unmapped type leaves
        /// m_instance null.
        /// </summary>
        private void GetECInstanceFromCLRObject()
        {
            LightweightInstance inst = null;

            if (m_object != null)
            {
                ModelLightweightClass lightClass = m_objectSpace.Context.Mapper.GetECClass(m_object.GetType());
                if (lightClass != null)
                {
                    inst = (LightweightInstance)lightClass.CreateInstance(m_object);
                }
                if (inst != null)
                {
                    inst.InstanceId = ObjectKey.InstanceId;
                }
            }
            else
            {
                throw ThrowingPolicy.Apply(new Exception("CLR object is not defined."));
            }

            m_instance = inst;
        }
        #endregion GetECInstanceCLRObject


        #region GetECInstanceFromProvider
        /// <summary>
        /// Loads this instance's data from the broker by instance id and installs it through
        /// SetECInstanceFromPersistence; deleted or new keys are not queried.
        /// </summary>
        private void GetECInstanceFromProvider()
        {
            string msInstanceId = ObjectKey.InstanceId;
            if (ObjectKey.IsDeletedOrNew)
                return;

            if (!ObjectKey.IsPersisting)
            {
                // shouldn't happen
                throw ThrowingPolicy.Apply(new Exception("The instance is not persisted."));
            }
            // The query results are disposed by the using block once the first element has been
            // applied.
            using (Bentley.EC.Persistence.QueryResults result = m_objectSpace.DataConnection.ObjectSpaceDataBroker.GetInstanceByInstanceId(msInstanceId))
            {
                // The state is reset before the result is inspected, so even an empty result
                // leaves the instance Unchanged with nothing loaded.
                m_state = InstanceState.Unchanged;

                if (result.Count == 0)
                {
                    // deleted but not marked as such in memory.
                    return;
                }
                else
                {
                    // Only the first result is used; a null first element loads nothing.
                    IECInstance modelInstance = result[0];

                    if (modelInstance != null)
                    {
                        SetECInstanceFromPersistence(modelInstance);
                    }
                }
            }
        }

        #endregion GetECInstanceFromProvider

        #region SetECInstanceFromPersistence

        /// <summary>
        /// Same as the single load, with the state forced to Unchanged afterwards.
        /// </summary>
        public void SetECInstanceFromBulkPersistence(IECInstance instance)
        {
            SetECInstanceFromPersistence(instance);
            m_state = InstanceState.Unchanged;
        }

        /// <summary>
        /// Applies an instance changed outside this ObjectSpace to the loaded lightweight instance
        /// and CLR object, then refreshes the property snapshot so the new values become the
        /// baseline for the next comparison.
        /// </summary>
        private void SynchronizeECInstanceFromPersistence(IECInstance instance)
        {
            // The cached integrity report is dropped because the data it describes is about to
            // change.
            RefetchReport();
            if (instance != null)
            {
                LightweightInstance lwInst = ModelLightweightClass.GetLightweightInstance(instance);
                if (lwInst != null)
                {
                    ModelLightweightClass lightClass = ECClass as ModelLightweightClass;
                    // The read-only flag is cleared so the incoming property values can be
                    // written.
                    m_instance.IsReadOnly = false;

                    SetNoECDataFromInstance(instance, lwInst.InstanceData);
                    ModelLightweightClass.CopyPropertyValues(m_instance, instance);

                    if (lightClass != null)
                    {
                        lightClass.SynchronizeInstance(m_object, lwInst.InstanceData);
                    }
                }

                // Extended data is replaced key by key: a local entry with the same key is removed
                // before the incoming one is added; keys present only locally stay.
                foreach (string key in instance.ExtendedData.Keys)
                {
                    if (m_instance.ExtendedData.ContainsKey(key))
                    {
                        m_instance.ExtendedData.Remove(key);
                    }
                    object val = instance.ExtendedData.GetValueAs<object>(key, null);
                    m_instance.ExtendedDataValueSetter.Add(key, val);
                }
                m_instance.InstanceId = instance.InstanceId;

                AssignInstanceIdToCLRObject(m_object, m_instance.InstanceId);
            }

            // The incoming instance becomes the heavyweight instance, even when it is null.
            m_hwInstance = instance;

            // An existing snapshot is rebuilt or updated only when Compare reports a difference,
            // recreated if Compare asks for it; without one a new snapshot is taken.
            if (m_snapshotProperties != null)
            {
                bool haveToRecreateSnapshot;
                bool toIgnoreAsDependencyChange;
                if (LightECInstanceSerializer.Compare(m_snapshotProperties, out haveToRecreateSnapshot, out toIgnoreAsDependencyChange))
                {
                    StoreSnapShot(haveToRecreateSnapshot);
                    return;
                }
            }
            else
            {
                StoreSnapShot();
            }
        }

        /// <summary>
        /// Installs a persisted IECInstance: on first load its lightweight counterpart becomes
        /// m_instance and its read-only flag is copied, then the CLR object is prepared and
        /// extended data merged.
        /// </summary>
        public void SetECInstanceFromPersistence(IECInstance instance)
        {
            if (instance == null)
                return;

            
            // An existing lightweight instance is kept; only the heavyweight reference, CLR object
            // setup and extended data are refreshed.
            if (m_instance == null)
            {
                m_instance = ModelLightweightClass.GetLightweightInstance(instance);
                if (m_instance == null)
                    return;
                m_isReadOnly = instance.IsReadOnly;
            }

            m_hwInstance = instance;
            SetCLRObjectFromECInstance(instance);

            // The no-EC persistent data entry is skipped because SetNoECDataFromInstance, reached
            // through SetCLRObjectFromECInstance, already applied it to the CLR object; other
            // entries replace local ones with the same key.
            foreach (var pair in instance.ExtendedData)
            {
                if (pair.Key == "ECInstance.NoECPersistentDataKey")
                    continue;
                if (m_instance.ExtendedData.ContainsKey(pair.Key))
                {
                    m_instance.ExtendedData.Remove(pair.Key);
                }

                m_instance.ExtendedDataValueSetter.Add(pair);
            }
        }
        #endregion SetLightWeighInstanceFromProviderFinish

        /// <summary>
        /// Takes the CLR object from the lightweight instance's InstanceData the first time and
        /// attaches it to this ObjectSpace. Non-EC data is applied on every call; list binding, id
        /// assignment and the first snapshot happen only for a newly obtained object.
        /// </summary>
        private void SetCLRObjectFromECInstance(IECInstance instance)
        {
            bool wasLoaded = m_object != null;
            if (!wasLoaded)
            {
                LightweightInstance lwInstance = m_instance;
                if (lwInstance != null)
                {
                    m_object = lwInstance.InstanceData;
                }
                if (m_object != null)
                {
                    ObjectExtensionMethods.SetObjectSpace(m_object, this.ObjectSpace);
                }
            }

            SetNoECDataFromInstance(instance, m_object);

            if (!wasLoaded)
            {
                DecorateCLRObject(m_object, m_instance);
                StoreSnapShot();
            }
        }

        /// <summary>
        /// Loads related buckets from persistence through the instance cache. The result is empty
        /// for an instance persisting without heavyweight instance, one not persisting, or a
        /// relationship whose schema is missing or not supported by the data connection for this
        /// instance.
        /// </summary>
        public IEnumerable<ObjectBucketInternal> LoadRelationships(DirectedRelationship relation, bool noReadOnly)
        {
            if (m_isPersisting && HWInstance == null)
                return new List<ObjectBucketInternal>();

            if (!m_isPersisting || ((IECClass)relation.RelationshipClass).Schema == null || !this.ObjectSpace.DataConnection.SupportsSchema(HWInstance, ((IECClass)relation.RelationshipClass).Schema))
                return new List<ObjectBucketInternal>();

            // The cache is queried with the heavyweight form of the relationship class, keeping
            // the direction.
            DirectedRelationship hwRelation = new DirectedRelationship(ModelLightweightClass.GetHeavyweightRelationshipClass(relation.RelationshipClass), relation.RelatedDirection);
            if (noReadOnly)
                return Cache.GetRelatedInstancesNoReadOnly(hwRelation);
            return Cache.GetRelatedInstances(hwRelation);
        }

        /// <summary>
        /// Iterator wrapping each bucket of the cache's GetUnknownRelationshipsRelatedInstances in
        /// an ObjectBucket bound to this instance; nothing is produced for an instance persisting
        /// without heavyweight instance.
        /// </summary>
        public IEnumerable<ObjectBucket> LoadUnknownRelationships(DirectedRelationship relation)
        {
            if (m_isPersisting && HWInstance == null)
                yield break;

            foreach (ObjectBucketInternal bck in Cache.GetUnknownRelationshipsRelatedInstances(relation))
            {
                yield return new ObjectBucket(bck, this);
            }
        }

        /// <summary>
        /// Marks the bound list unloaded so its next access reads from persistence again; unbound
        /// relationships are ignored.
        /// </summary>
        internal void ResetCache(DirectedRelationship relation)
        {
            BaseObjectList list;
            if (m_relations.TryGetValue(relation, out list))
            {
                list.IsLoaded = false;
            }
        }

        #endregion Mapping CLR <=> ECInstance

        #region One-side relationship handling

        /// <summary>
        /// Writes a deleted relationship instance for the link from this instance to the bucket's
        /// object. The bucket's relationship instance is reused when present, otherwise one is
        /// built from both ends.
        /// </summary>
        private void AddRemovedRelationship(InternalChangeSet changeSet, DirectedRelationship rel, ObjectBucket bck)
        {
            ObjectKeyInternal key = bck.ObjectKey;
            IECRelationshipClass relClass = rel.RelationshipClass;
            RelatedInstanceDirection direction = rel.RelatedDirection;

            // Loading the other end may query persistence; when it yields null and the bucket has
            // no relationship instance, nothing is written.
            IECInstance otherEnd = m_objectSpace.GetInstanceInternal(key, false).ECInstance;
            IECRelationshipInstance relInst = null;
            try
            {
                // The bucket's relationship instance is used as it is apart from the order links
                // removed below.
                if (bck.RelationshipInstance != null)
                {
                    relInst = bck.RelationshipInstance;
                    {
                        // Skip related order info.
                        OrderedECRelationshipHelper.RemoveNextRelationshipInstance(relInst, OrderedECRelationshipHelper.OrderEnd.Source);
                        OrderedECRelationshipHelper.RemoveNextRelationshipInstance(relInst, OrderedECRelationshipHelper.OrderEnd.Target);
                    }
                }
                // A built relationship instance has this instance as source for Forward links and
                // as target for Backward ones, and takes its id from the bucket's object key.
                if (relInst == null && otherEnd != null)
                {
                    relInst = new ECRelationshipInstance(relClass);
                    if (direction == RelatedInstanceDirection.Forward)
                    {
                        relInst.Source = ECInstance;
                        relInst.Target = otherEnd;
                    }
                    else
                    {
                        relInst.Source = otherEnd;
                        relInst.Target = ECInstance;
                    }
                    relInst.InstanceId = bck.ObjectKey.InstanceId;
                }
                if (relInst != null)
                {
                    // Associated strings for the related end: serialized relationship properties
                    // take precedence over the other end's name; Forward links store them as
                    // target strings, Backward links as source strings.
                    if (ECHelpers.HasTargetProperties(rel) && bck.ModelRelationshipInfo != null)
                    {
                        if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                            ECHelpers.SetRelationshipTargetAssociatedString(relInst, bck.ModelRelationshipInfo.Serialize(rel.RelationshipClass));
                        }
                        else
                        {
                            ECHelpers.SetRelationshipSourceAssociatedString(relInst, bck.ModelRelationshipInfo.Serialize(rel.RelationshipClass));
                        }
                    }
                    else if (ECHelpers.IsTargetNamed(rel) && bck.NameOfOtherEnd != null)
                    {
                        if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                            ECHelpers.SetRelationshipTargetAssociatedString(relInst, bck.NameOfOtherEnd);
                        }
                        else
                        {
                            ECHelpers.SetRelationshipSourceAssociatedString(relInst, bck.NameOfOtherEnd);
                        }
                    }

                    // For this instance's end the data comes from the other object's inverse list,
                    // from the bucket that still records this instance's key, with source and
                    // target strings swapped relative to the block above.
                    if (ECHelpers.IsSourceNamed(rel) || ECHelpers.HasSourceProperties(rel))
                    {
                        BaseObjectList list = m_objectSpace.GetObjectListForRelation(key, rel.ConstructInverse(), false);
                        if (list != null)
                        {
                            ObjectBucket bucket = list.GetObjectBucketFromDeletedKey(ObjectKey);
                            if (ECHelpers.HasSourceProperties(rel) && bucket != null)
                            {
                                ModelRelationshipInfo info = bucket.ModelRelationshipInfo;
                                if (info != null)
                                {
                                    if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                                    {
                                        ECHelpers.SetRelationshipSourceAssociatedString(relInst, info.Serialize(rel.RelationshipClass));
                                    }
                                    else
                                    {
                                        ECHelpers.SetRelationshipTargetAssociatedString(relInst, info.Serialize(rel.RelationshipClass));
                                    }
                                }
                            }
                            else if (ECHelpers.IsSourceNamed(rel) && bucket != null && bucket.NameOfOtherEnd != null)
                            {
                                if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                                {
                                    ECHelpers.SetRelationshipSourceAssociatedString(relInst, bucket.NameOfOtherEnd);
                                }
                                else
                                {
                                    ECHelpers.SetRelationshipTargetAssociatedString(relInst, bucket.NameOfOtherEnd);
                                }
                            }

                        }
                    }
                }


            }
            catch (Exception)
            {
                // Any failure while building the relationship instance drops it, so no entry is
                // written for this link.
                relInst = null;
            }

            // The relationship instance enters the change set once and is marked deleted.
            if (relInst != null)
            {
                AddInChangeSet(changeSet, relInst);
                changeSet.MarkDeleted(relInst);
            }
        }


        #endregion One-side relationship handling


        #region Retreiving Context Variables  (CLRObject, m_instance, LightweightClass, relationships)

        #region Relationships

        #region ToAdd
        /// <summary>
        /// Returns the relationship instance to write for a link: the bucket's own when it already
        /// has an id, otherwise a new one attached to the bucket. The ends are set again each time
        /// from the direction.
        /// </summary>
        private IECRelationshipInstance CreateRelationshipInstance(ObjectBucket bck, DirectedRelationship rel)
        {
            IECRelationshipInstance relInst = null;
            if (bck.RelationshipInstance != null && bck.RelationshipInstance.InstanceId != null)
            {
                relInst = bck.RelationshipInstance;
            }
            else
            {
                relInst = new ECRelationshipInstance(rel.RelationshipClass);
                bck.SetExplicitRelation(relInst);
            }
            try
            {
                if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    relInst.Source = ECInstance;
                    // The other end is the lightweight instance the ObjectSpace holds for the
                    // bucket's key.
                    relInst.Target = m_objectSpace.GetLWInstance(bck.ObjectKey);
                }
                else
                {
                    relInst.Source = m_objectSpace.GetLWInstance(bck.ObjectKey);
                    relInst.Target = ECInstance;
                }
            // Catch any exception for Diagnostic 


            if (relInst.InstanceId == null || relInst.InstanceId == string.Empty)
            {
                // A missing or empty id is generated only after both ends are set on relInst.
                relInst.InstanceId = InstanceIdHelper.CreateRelationshipInstanceId(relInst);
            }
            return relInst;
            }
            catch (Exception ex)
            {
                // Any failure while setting ends or generating the id becomes a type-mismatch
                // exception carrying the relationship, both instance ids and the original message.
                throw ThrowingPolicy.Apply(new ECPersistenceProviderException.ECRelationshipSourceOrTargetTypeMismatch(rel, ObjectKey.InstanceId, bck.ObjectKey.InstanceId,ex.Message));
            }

        }

        /// <summary>
        /// Writes the changes of every dirty relationship list: removed links become deleted
        /// relationship instances, possibly cascading deletes, then new, reordered or re-described
        /// links become new or modified relationship instances. Final calls it after the children
        /// are written, and deletion calls it last.
        /// </summary>
        private void PersistRelationshipsChangeSet(InternalChangeSet changeSet)
        {
            if (m_relations == null)
                return;

            // Dirty relationships whose list is unbound or null, such as after
            // DetachRelationships, are skipped.
            foreach (DirectedRelationship rel in m_dirtyRelations)
            {
                BaseObjectList list = m_relations[rel];
                if (list != null)
                {
                    // The list is offered to the transaction snapshot before its removed and added
                    // buckets are consumed.
                    list.CheckAndAddToSnapshot();
                    DirectedRelationshipDescriptor newRel = list.Relation;

                    foreach (ObjectBucket bck in list.GetRemoved())
                    {
                        if (bck.IsUnresolved)
                        {
                            continue;
                        }
                        // Only links stored in the repository or already added in this change set
                        // need a deleted relationship instance; the added flag is cleared
                        // afterwards.
                        if (bck.IsPersitedInRepository || bck.IsInChangeSetAsAddedOrModifed)
                        {
                            
                            AddRemovedRelationship(changeSet, rel, bck);
                            bck.IsInChangeSetAsAddedOrModifed = false;
                        }

                        // A removed, unpinned object not yet deleted is cascade-deleted when the
                        // link was mandatory: for holding relationships only when it is now an
                        // orphan, for other relationships always, since && binds before ||.
                        if (!this.ObjectSpace.IsPinned(bck.ObjectKey))
                        {
                            if (!m_objectSpace.IsObjectDeleted(bck.ObjectKey))
                            {
                                if (newRel.Holds && newRel.IsMandatory && m_objectSpace.IsOrphan(bck.ObjectKey) ||
                                    !newRel.Holds && newRel.IsMandatory)
                                {
                                    m_objectSpace.AddInstanceAsDeletedAndPerfomCascadeDelete(bck.ObjectKey, changeSet, false);
                                }
                            }
                        }
                    }
                    // Removed buckets are cleared so the next persist does not process them again.
                    list.ClearRemoved();

                    // Relationship instances are written from the owning or referencing side only:
                    // embedded-by, held-by and source-property lists are skipped. The operands are
                    // bools, so & gives the same result as &&.
                    if (!newRel.IsEmbeddedBy & !newRel.IsHeldBy & !newRel.HasSourceProperties) // Persist command never create relationship instance for child side..
                    {
                        // Last bucket passed over or written, used to chain ordered relationship
                        // instances.
                        ObjectBucket previousBucket = null;
                        for (int i = 0; i < list.CountInternal; i++)
                        {
                            ObjectBucket bck = list.GetBucketAt(i);
                            // Buckets are passed over, only becoming previousBucket, when already
                            // added in this change set with unchanged data; when persisted with no
                            // order change in an ordered relationship and no name or property
                            // change where those exist; or when pointing at an unpersisted object
                            // whose class has no enumerable for the inverse implicit relation and
                            // the relationship has no target properties.
                            if (bck.IsInChangeSetAsAddedOrModifed && !bck.IsDataModified)
                            {
                                // Since the source is modified, order will be automatically set by the data service provider.
                                previousBucket = bck;
                                continue;
                            }
                            else if (bck.IsPersitedInRepository)
                            {
                                //
                                //          Check if other instance have to get instantiated
                                //
                                if ((!newRel.IsOrdered || !bck.IsOrderModified) && ((!newRel.IsTargetNamed && !newRel.HasTargetProperties) || !bck.IsDataModified))
                                {// No Reason to create a dependency.
                                    previousBucket = bck;
                                    continue;
                                }
                            }
                            // Example: in an unordered plain relationship a persisted, unchanged
                            // target was passed over above; a new target whose class exposes an
                            // enumerable for the inverse implicit relation reaches this point and
                            // is written.
                            Instance otherEnd = m_objectSpace.GetInstanceInternal(bck.ObjectKey, false);
                            if (!otherEnd.IsPersisted)
                            {
                                if (!(((ModelLightweightClass)otherEnd.ECClass).HasEnumerableForImplicitRelation(rel.ConstructInverse())
                                    || newRel.HasTargetProperties))
                                {
                                    previousBucket = bck;
                                    continue;
                                }
                            }

                            IECRelationshipInstance relInst = CreateRelationshipInstance(bck, rel);

                            // A named target needs its name: Forward links store it as the target
                            // string, Backward as the source string; a missing name throws.
                            if (newRel.IsTargetNamed)
                            {
                                if (bck.NameOfOtherEnd == null)
                                    throw ThrowingPolicy.Apply(new NullReferenceException("Relation is named but have no name"));
                                if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                                {
                                    ECHelpers.SetRelationshipTargetAssociatedString(relInst, bck.NameOfOtherEnd);
                                }
                                else
                                {
                                    ECHelpers.SetRelationshipSourceAssociatedString(relInst, bck.NameOfOtherEnd);
                                }
                            }
                            else if (newRel.HasTargetProperties)
                            {
                                if (bck.ModelRelationshipInfo == null)
                                    throw ThrowingPolicy.Apply(new NullReferenceException("Relation has no properties"));
                                if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                                {
                                    ECHelpers.SetRelationshipTargetAssociatedString(relInst, bck.ModelRelationshipInfo.Serialize(rel.RelationshipClass));
                                }
                                else
                                {
                                    ECHelpers.SetRelationshipSourceAssociatedString(relInst, bck.ModelRelationshipInfo.Serialize(rel.RelationshipClass));
                                }
                            }
                            // Source-side name or properties come from the other object's inverse
                            // list, in the bucket recording this instance's key; a missing name or
                            // property set throws NullReferenceException.
                            BaseObjectList otherList = m_objectSpace.GetObjectListForRelation(bck.ObjectKey, rel.ConstructInverse(),false);
                            if (otherList != null)
                            {
                                ObjectBucket bucket = otherList.GetObjectBucketFromDeletedKey(ObjectKey);
                                if (newRel.IsSourceNamed)
                                {
                                    if (bucket.NameOfOtherEnd == null)
                                        throw ThrowingPolicy.Apply(new NullReferenceException("Relation is named but have no name"));
                                    if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                                    {
                                        ECHelpers.SetRelationshipSourceAssociatedString(relInst, bucket.NameOfOtherEnd);
                                    }
                                    else
                                    {
                                        ECHelpers.SetRelationshipTargetAssociatedString(relInst, bucket.NameOfOtherEnd);
                                    }
                                }
                                else if (newRel.HasSourceProperties)
                                {
                                    ModelRelationshipInfo info = bucket.ModelRelationshipInfo;
                                    if (info == null)
                                        throw ThrowingPolicy.Apply(new NullReferenceException("Relation has no properties"));
                                    if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                                    {
                                        ECHelpers.SetRelationshipSourceAssociatedString(relInst, info.Serialize(rel.RelationshipClass));
                                    }
                                    else
                                    {
                                        ECHelpers.SetRelationshipTargetAssociatedString(relInst, info.Serialize(rel.RelationshipClass));
                                    }
                                }
                            }
                            // Ordered relationships attach the relationship instance to the
                            // bucket, write or remove its order id, and chain it into the
                            // target-end sequence after the previous bucket and before the next
                            // one.
                            if (newRel.IsOrdered)
                            {

                                bck.SetExplicitRelation(relInst);
                                if (bck.OrderID != null)
                                {
                                    OrderedECRelationshipHelper.SetRelationshipOrderId(relInst, bck.OrderID.OrderId, OrderedECRelationshipHelper.OrderEnd.Target);
                                }
                                else
                                {
                                    OrderedECRelationshipHelper.RemoveRelationshipOrderId(relInst, OrderedECRelationshipHelper.OrderEnd.Target);
                                }

                                // With a previous bucket, that bucket's relationship instance is
                                // linked to this one and this one to the next bucket's existing
                                // instance; the last bucket has its next link removed.
                                if (previousBucket != null)
                                {
                                    IECRelationshipInstance previousRelInst = previousBucket.RelationshipInstance;
                                    if (previousRelInst != null)
                                    {
                                        OrderedECRelationshipHelper.SetNextRelationshipInstance(previousRelInst, relInst, OrderedECRelationshipHelper.OrderEnd.Target);
                                    }
                                    if (i + 1 < list.Count)
                                    {
                                        ObjectBucket nextBucket = list.GetBucketAt(i + 1);
                                        if (nextBucket.RelationshipInstance != null)
                                        {
                                            OrderedECRelationshipHelper.SetNextRelationshipInstance(relInst, nextBucket.RelationshipInstance, OrderedECRelationshipHelper.OrderEnd.Target);
                                        }
                                    }
                                    else
                                    {
                                        OrderedECRelationshipHelper.RemoveNextRelationshipInstance(relInst, OrderedECRelationshipHelper.OrderEnd.Target);
                                    }
                                }
                                else
                                {
                                    // Without a previous bucket, the next bucket's relationship
                                    // instance is created when missing and given its order id
                                    // before being linked. Example: for [A, B] with A written
                                    // first, B's instance is created, takes B's order id, and A's
                                    // instance links to it.
                                    int index = list.IndexOfValue(bck);
                                    if (index + 1 < list.Count)
                                    {
                                        ObjectBucket nextBucket = list.GetBucketAt(index + 1);
                                        var nextInstance = nextBucket.RelationshipInstance;
                                        if (nextInstance == null)
                                        {
                                            nextInstance = CreateRelationshipInstance(nextBucket, rel);
                                        }
                                        if (nextBucket.OrderID != null)
                                        {
                                            OrderedECRelationshipHelper.SetRelationshipOrderId(nextInstance, nextBucket.OrderID.OrderId, OrderedECRelationshipHelper.OrderEnd.Target);
                                        }
                                        else
                                        {
                                            OrderedECRelationshipHelper.RemoveRelationshipOrderId(nextInstance, OrderedECRelationshipHelper.OrderEnd.Target);
                                        }
                                        OrderedECRelationshipHelper.SetNextRelationshipInstance(relInst, nextInstance, OrderedECRelationshipHelper.OrderEnd.Target);
                                    }
                                    else
                                    {
                                        OrderedECRelationshipHelper.RemoveNextRelationshipInstance(relInst, OrderedECRelationshipHelper.OrderEnd.Target);
                                    }
                                }
                                previousBucket = bck;
                            }
                            // An instance already in the change set is not marked again. Otherwise
                            // an order change marks it modified for a link in the repository and
                            // new for one that is not, clearing both modification flags; anything
                            // else marks it new.
                            if (!changeSet.InChangeSet(relInst))
                            {
                                
                                AddInChangeSet(changeSet, relInst);
                                if (bck.IsOrderModified)
                                {
                                    if (bck.IsPersitedInRepository)
                                    {
                                        changeSet.MarkModified(relInst);
                                    }
                                    else
                                    {
                                        changeSet.MarkNew(relInst);
                                    }
                                    bck.IsOrderModified = false;
                                    bck.IsDataModified = false;
                                }
                                else
                                {
                                    changeSet.MarkNew(relInst);
                                }
                            }
                            // Both ends record the link as added or modified in this change set,
                            // so a later removal on either side writes a deleted relationship
                            // instance through the test above.
                            list.MarkAsInChangeSetAsAddedOrModified(bck.ObjectKey);
                            m_objectSpace.MarkRelationshipAsInChangeSetAsAddedOrModified(bck.ObjectKey, rel.ConstructInverse(), ObjectKey);
                        }
                    }

                }
            }
            // Every dirty relationship has been handled, including unbound ones skipped above.
            m_dirtyRelations.Clear();
        }

        #endregion ToAdd
        #region BindAndIntialize
        /// <summary>
        /// Binds one directed relationship: creates the list type matching the CLR member the light
        /// class exposes for it, or the relationship's naming, properties and cardinality when
        /// there is none; seeds it with objects the member already references; registers and files
        /// it by category. Null when the class is not a model light class or the relationship is
        /// skipped.
        /// </summary>
        private BaseObjectList AddRelation(DirectedRelationship rel, bool fromPersistence)
        {
            if (rel == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("rel"));

            BaseObjectList objList = null;
            ModelLightweightClass lightClass = ECClass as ModelLightweightClass;
            if (lightClass == null)
                return objList;

            object relationship = lightClass.GetRelationship(m_object, rel);
            DirectedRelationshipDescriptor descr = lightClass.GetDirectedRelationshipDescriptor(rel);
            // The member is tested against each supported interface; the first matching branch
            // below, in the order holder with properties, holder, named holder, list with
            // properties, plain list, named list, decides the list type.
            IObjectHolder holder = relationship as IObjectHolder;
            IListWithProperties listWithProperties = relationship as IListWithProperties;
            IObjectHolderWithProperties holderWithProperties = relationship as IObjectHolderWithProperties;
            IList plainList = relationship as IList;
            INamedList namedList = relationship as INamedList;
            INamedObjectHolder namedHolder = relationship as INamedObjectHolder;

            if (relationship == null)
            {
                // A referencing relationship with no member, no change propagation, not mandatory
                // and not a dependency is not bound: null is returned and nothing is registered.
                if (rel.RelationshipClass.Strength == StrengthType.Referencing && ECHelpers.NoPersistChangePropagation(rel) && !ECHelpers.IsMandatory(rel) && !ECHelpers.IsDependency(rel))
                    return null;

                // Without a member the list type follows the relationship: named targets first,
                // then target properties, then plain, each as a holder for cardinality one and a
                // list otherwise.
                if (ECHelpers.IsTargetNamed(rel))
                {
                    if (descr.IsRelatedCarinalityOne)
                        objList = new NamedObjectHolderInternal(this, descr);
                    else
                        objList = new NamedObjectList(this, descr);
                }
                else if (ECHelpers.HasTargetProperties(rel))
                {
                    if (descr.IsRelatedCarinalityOne)
                        objList = new ObjectHolderInternalWithProperties(this, descr);
                    else
                        objList = new ObjectListWithProperties(this, descr);
                }
                else if (descr.IsRelatedCarinalityOne)
                {
                    objList = new ObjectHolderInternal(this, descr);
                }
                else
                {
                    objList = new ObjectList(this, descr);
                }
            }
            else if (holderWithProperties != null)
            {
                // Holder members are accepted only for cardinality one; this and the other holder
                // branches throw otherwise.
                if (!descr.IsRelatedCarinalityOne)
                    throw ThrowingPolicy.Apply(new Exception("IObjectHolder for cardinality N."));

                objList = new ObjectHolderInternalWithProperties(this, descr);
                // Lists read from persistence start unloaded and fill on demand; lists taken from
                // a live CLR member are complete and start loaded.
                objList.IsLoaded = !fromPersistence;
                object reference = holderWithProperties.ObjectReference;
                if (reference != null)
                {
                    // An object deserialized from persistence must not reference anything yet, so
                    // a non-null reference then is an error.
                    if (fromPersistence)
                        throw ThrowingPolicy.Apply(new Exception("A holder ObjectReference filed should always be null when we come from persistence.You probably assign a holder ObjectReference in the internal parameterless constructor of the " + CLRObject.GetType().ToString() + " class/" + rel + ". You should never do that since this constructor is called by the system upon ECInstance deserialization."));

                    // The referenced object is tracked by the ObjectSpace, which yields its key,
                    // added without change notification, and the inverse list on that object is
                    // initialized with this instance's key and the relationship info.
                    ObjectKeyInternal key = m_objectSpace.CheckAndStartTracking(reference);
                    ((ObjectHolderInternalWithProperties)objList).AddWithoutNotification(reference, holderWithProperties.ModelRelationshipInfo, key);
                    SyncronizeOtherList(reference, rel, null, holderWithProperties.ModelRelationshipInfo, null, ObjectKey);
                }
            }
            else if (holder != null)
            {
                if (!descr.IsRelatedCarinalityOne)
                    throw ThrowingPolicy.Apply(new Exception("IObjectHolder for cardinality N."));

                objList = new ObjectHolderInternal(this, descr);
                objList.IsLoaded = !fromPersistence;
                object reference = holder.ObjectReference;
                if (reference != null)
                {
                    if (fromPersistence)
                        throw ThrowingPolicy.Apply(new Exception("A holder ObjectReference filed should always be null when we come from persistence.You probably assign a holder ObjectReference in the internal parameterless constructor of the " + CLRObject.GetType().ToString() + " class/" + rel + ". You should never do that since this constructor is called by the system upon ECInstance deserialization."));

                    ObjectKeyInternal key = m_objectSpace.CheckAndStartTracking(reference);
                    ((ObjectHolderInternal)objList).AddWithoutNotification(reference, key);
                    SyncronizeOtherList(reference, rel, null, null, null, ObjectKey);
                }
            }
            else if (namedHolder != null)
            {
                if (!descr.IsRelatedCarinalityOne)
                    throw ThrowingPolicy.Apply(new Exception("INamedObjectHolder for cardinality N."));

                objList = new NamedObjectHolderInternal(this, descr);
                objList.IsLoaded = !fromPersistence;
                object reference = namedHolder.ObjectReference;
                if (reference != null)
                {
                    if (fromPersistence)
                        throw ThrowingPolicy.Apply(new Exception("A holder ObjectReference filed should always be null when we come from persistence.You probably assign a holder ObjectReference in the internal parameterless constructor of the " + CLRObject.GetType().ToString() + "class. You should never do that since this constructor is called by the system upon ECInstance deserialization."));

                    ObjectKeyInternal key = m_objectSpace.CheckAndStartTracking(reference);
                    // A null name is stored as an empty string before the reference is added.
                    if (namedHolder.Name == null)
                        namedHolder.Name = "";
                    ((NamedObjectHolderInternal)objList).AddWithoutNotification(reference, namedHolder.Name, key);
                    SyncronizeOtherList(reference, rel, null, null, null, ObjectKey);
                }
            }
            else if (listWithProperties != null)
            {
                objList = new ObjectListWithProperties(this, descr);
                objList.IsLoaded = !fromPersistence;
                IEnumerator<KeyValuePair<object, ModelRelationshipInfo>> itr = listWithProperties.GetObjectModelRelationshipEnumerator();
                while (itr.MoveNext())
                {
                    object item = itr.Current.Key;
                    if (fromPersistence)
                        throw ThrowingPolicy.Apply(new Exception("There should no be any object when we come from persistence."));

                    ObjectKeyInternal key = m_objectSpace.CheckAndStartTracking(item);
                    ModelRelationshipInfo info = itr.Current.Value;
                    // Every item of a list with properties must carry its relationship info.
                    if (info == null)
                        throw ThrowingPolicy.Apply(new Exception("Property information not found."));
                    ((ObjectListWithProperties)objList).AddWithoutNotification(item, info, key);
                    SyncronizeOtherList(item, rel, null, info, null, ObjectKey);
                }
            }
            else if (plainList != null)
            {
                objList = new ObjectList(this, descr);
                objList.IsLoaded = !fromPersistence;
                foreach (object item in plainList)
                {
                    if (fromPersistence)
                        throw ThrowingPolicy.Apply(new Exception("There should no be any object when we come from persistence."));

                    ObjectKeyInternal key = m_objectSpace.CheckAndStartTracking(item);
                    ((ObjectList)objList).AddWithoutNotification(item, key);
                    SyncronizeOtherList(item, rel, null, null, null, ObjectKey);
                }
            }
            else if (namedList != null)
            {
                if (descr.IsRelatedCarinalityOne)
                    throw ThrowingPolicy.Apply(new Exception("INamedList for cardinality one."));

                objList = new NamedObjectList(this, descr);
                objList.IsLoaded = !fromPersistence;
                foreach (object item in namedList)
                {
                    if (fromPersistence)
                        throw ThrowingPolicy.Apply(new Exception("There should no be any object when we come from persistence."));

                    ObjectKeyInternal key = m_objectSpace.CheckAndStartTracking(item);
                    string name = namedList.GetNameFromObject(item);
                    ((NamedObjectList)objList).AddWithoutNotification(item, name, key);
                    SyncronizeOtherList(item, rel, null, null, null, ObjectKey);
                }
            }

            // A not yet persisted instance has nothing to load, so its list is always marked
            // loaded, whatever fromPersistence says.
            if (m_state == InstanceState.Inserted)
                objList.IsLoaded = true;

            // Lists taken from a live CLR member are offered to the transaction snapshot together
            // with the original member object.
            if (!fromPersistence)
                objList.CheckAndAddToSnapshot(relationship);

            // Dictionary.Add throws for a relationship already bound; BindObjectListsToCLRObject
            // checks Contains before calling here.
            m_relations.Add(rel, objList);

            DirectedRelationshipDescriptor relDescr = objList.Relation;
            // Filing takes the first matching kind in the order holds, embeds, held-by,
            // embedded-by; anything else goes to the referenced lists.
            if (relDescr.Holds)
            {
                if (m_holdsRelations == null)
                    m_holdsRelations = new List<BaseObjectList>();
                m_holdsRelations.Add(objList);
            }
            else if (relDescr.Embeds)
            {
                if (m_embedsRelations == null)
                    m_embedsRelations = new List<BaseObjectList>();
                m_embedsRelations.Add(objList);
            }
            else if (relDescr.IsHeldBy)
            {
                if (m_heldByRelations == null)
                    m_heldByRelations = new List<BaseObjectList>();
                m_heldByRelations.Add(objList);
            }
            else if (relDescr.IsEmbeddedBy)
            {
                if (m_embeddedByRelations == null)
                    m_embeddedByRelations = new List<BaseObjectList>();
                m_embeddedByRelations.Add(objList);
            }
            else
            {
                if (m_referencedRelations == null)
                    m_referencedRelations = new List<BaseObjectList>();
                m_referencedRelations.Add(objList);
            }
            return objList;
        }

        /// <summary>
        /// Iterator over bound lists of the requested categories in the fixed order holds, embeds,
        /// held-by, embedded-by, referenced. For example Holds | Referenced with
        /// FilterOutReferenced yields every holds list first, then only the referenced lists the
        /// filter keeps.
        /// </summary>
        private IEnumerable<BaseObjectList> GetRelations(RelationCategories categories, FilterOutDelegate filterOutDelegate)
        {
            // Each category is tested with a full mask compare; a null category list means nothing
            // of that kind was bound.
            if ((categories & RelationCategories.Holds) == RelationCategories.Holds && m_holdsRelations != null)
            {
                foreach (BaseObjectList l in m_holdsRelations)
                {
                    if (filterOutDelegate != null && filterOutDelegate(l.Relation))
                    {
                        continue;
                    }
                    yield return l;
                }
            }
            if ((categories & RelationCategories.Embeds) == RelationCategories.Embeds && m_embedsRelations != null)
            {
                foreach (BaseObjectList l in m_embedsRelations)
                {
                    if (filterOutDelegate != null && filterOutDelegate(l.Relation))
                    {
                        continue;
                    }
                    yield return l;
                }
            }
            if ((categories & RelationCategories.HeldBy) == RelationCategories.HeldBy && m_heldByRelations != null)
            {
                foreach (BaseObjectList l in m_heldByRelations)
                {
                    if (filterOutDelegate != null && filterOutDelegate(l.Relation))
                    {
                        continue;
                    }
                    yield return l;
                }
            }
            if ((categories & RelationCategories.EmbeddedBy) == RelationCategories.EmbeddedBy && m_embeddedByRelations != null)
            {
                foreach (BaseObjectList l in m_embeddedByRelations)
                {
                    if (filterOutDelegate != null && filterOutDelegate(l.Relation))
                    {
                        continue;
                    }
                    yield return l;
                }
            }
            if ((categories & RelationCategories.Referenced) == RelationCategories.Referenced && m_referencedRelations != null)
            {
                foreach (BaseObjectList l in m_referencedRelations)
                {
                    if (filterOutDelegate != null && filterOutDelegate(l.Relation))
                    {
                        continue;
                    }
                    yield return l;
                }
            }
        }
        #endregion BindAndIntialize


        /// <summary>
        /// Removes every bucket of every bound list through RemoveAt, last index first so each
        /// removal leaves the lower indexes unchanged.
        /// </summary>
        private void RemoveAllRelationships()
        {
            if (m_relations == null)
                return;

            foreach (BaseObjectList list in m_relations.Lists)
            {
                for (int i = list.Count - 1; i >= 0; i--)
                {
                    list.RemoveAt(i);
                }
            }
        }



        #endregion

        #region Deserialize Attributes to HWInstance ( Order is diference from set to HW Provider)
        /// <summary>
        /// Copies data kept outside the EC properties from the instance's extended data onto the
        /// CLR object through the light class: the no-EC persistence bag, the time stamp and the
        /// model tag, each only when present.
        /// </summary>
        private void SetNoECDataFromInstance(IECInstance instance, object clrObject)
        {
            ModelLightweightClass lightClass = ECClass as ModelLightweightClass;
            PersistenceBag bag = null;
            instance.ExtendedData.TryGetValueAs("ECInstance.NoECPersistentDataKey", out bag);
            if (bag != null)
            {
                lightClass.SetNoECDataFromPersistence(clrObject, bag);
            }

            double timeStamp = 0;
            if (instance.ExtendedData.TryGetValueAs("ECInstance.TimeStamp", out timeStamp))
            {
                lightClass.SetDate(clrObject, timeStamp);
            }

            // The model tag is read as an int and handed to the light class as uint.
            int modelTag = 0;
            if (instance.ExtendedData.TryGetValueAs("ECInstance.ModelTag", out modelTag))
            {
                lightClass.SetModelTag(clrObject, (uint)modelTag);
            }
        }


        #endregion

        #endregion Retreiving Context Variables  (CLRObject, m_instance, LightweightClass)

        #region Property Values

        /// <summary>
        /// Recursively copies one property value. A read-only destination or a null source leaves
        /// the destination as it was; arrays and structs are copied element by element, primitives
        /// by native value.
        /// </summary>
        private void CopyPropertyValue(IECPropertyValue destination, IECPropertyValue source)
        {
            if (destination.IsReadOnly)
            {
                return;
            }
            if (source.IsNull)
            {
                return;
            }
            else if (source.IsArray)
            {
                CopyArrayValue(destination as IECArrayValue, source as IECArrayValue);
            }
            else if (source.IsStruct)
            {
                CopyStructValue(destination as IECStructValue, source as IECStructValue);
            }
            else if (source.IsPrimitive)
            {
                destination.NativeValue = source.NativeValue;
            }
        }

        private void CopyArrayValue(IECArrayValue destination, IECArrayValue source)
        {
            bool clear = false;
            // When sizes differ the destination is cleared and refilled by appending; otherwise
            // elements are overwritten by index. Example: destination of 3, source of 2 gives a
            // cleared destination with 2 added elements.
            if (destination.Count != source.Count)
            {
                destination.Clear();
                clear = true;
            }
            foreach (IECPropertyValue sourceValue in source.ContainedValues)
            {
                IECPropertyValue destinationValue;
                if (clear)
                    destinationValue = destination.Add();
                else
                    destinationValue = destination[sourceValue.ArrayIndex];

                CopyPropertyValue(destinationValue, sourceValue);
            }
        }

        private void CopyStructValue(IECStructValue destination, IECStructValue source)
        {
            foreach (IECPropertyValue sourceValue in source.ContainedValues)
            {
                // Struct members are matched by property name.
                IECPropertyValue destinationValue = destination[sourceValue.Property.Name];
                CopyPropertyValue(destinationValue, sourceValue);
            }
        }

        #endregion Property Values

        #region HandleUndoRedo
        /// <summary>
        /// Reflects a deletion made outside the ObjectSpace: a given new key replaces the current
        /// one, dropping the cache, and the ObjectSpace reindexes; the instance becomes Deleted
        /// either way.
        /// </summary>
        public void HandleExternalDeletion(ObjectKeyInternal newKey)
        {
            ObjectKeyInternal oldKey = ObjectKey;
            if (newKey != null)
            {
                this.ObjectKey = newKey;
                this.m_objectSpace.UpdateKeyForDeletion(oldKey,ObjectKey);
            }
            this.m_state = InstanceState.Deleted;
        }

        /// <summary>
        /// Only loaded instances are synchronized; an unloaded one reads current data from the
        /// provider when next loaded.
        /// </summary>
        public void HandleExternalModification(IECInstance instance)
        {
            if (m_object == null)
            {
                return;
            }
            SynchronizeECInstanceFromPersistence(instance);
        }

        /// <summary>
        /// Undo or redo of a deletion: loaded data is discarded, every list marked unloaded and the
        /// property snapshot dropped; undo makes the instance Unchanged, redo makes it Deleted.
        /// </summary>
        public void HandleUndoRedoOfDeleted(bool isUndo, ObjectKeyInternal newKey)
        {
            ClearInstance();

            foreach (BaseObjectList list in m_relations.Lists)
            {
                list.IsLoaded = false;
            }
            m_snapshotProperties = null;
            // Marked persisting again so LoadRelationships reads related instances from
            // persistence.
            this.m_isPersisting = true;

            ObjectKeyInternal oldKey = ObjectKey;
            if (newKey != null)
            {
                ObjectKey = newKey;
                this.m_objectSpace.UpdateKeyForDeletedUndoRedo(oldKey, this.ObjectKey, isUndo);
            }

            if (isUndo)
            {
                m_state = InstanceState.Unchanged;
            }
            else
            {
                m_state = InstanceState.Deleted;
            }
        }

        /// <summary>
        /// Undo or redo of an insertion: loaded data and snapshot are discarded, the key replaced
        /// when a new one is given; undo makes the instance Deleted, redo Unchanged. Relation lists
        /// are kept.
        /// </summary>
        public void HandleUndoRedoOfAdded(bool isUndo, ObjectKeyInternal newKey)
        {
            this.ClearInstance();
            m_snapshotProperties = null;

            ObjectKeyInternal oldKey = ObjectKey;
            if (newKey != null)
            {
                ObjectKey = newKey;
                this.m_objectSpace.UpdateKeyForCreatedUndoRedo(oldKey, this.ObjectKey, isUndo);
            }

            if (isUndo)
            {
                m_state = InstanceState.Deleted;
            }
            else
            {
                m_state = InstanceState.Unchanged;
            }

        }
        /// <summary>
        /// Reloads a loaded instance after undo or redo while keeping the same CLR object: a fresh
        /// object is read from the provider, its non-public fields are copied into the existing
        /// one, which then replaces the fresh object here and in the lightweight instance.
        /// </summary>
        public void HandleUndoRedoOfModified(bool isUndo)
        {

            if (Logger.IsTraceEnabled)
            {
                Logger.trace("HandleUndoRedoOfModified / {0} : {1}", ECClass.Name, ObjectKey);
                Logger.Indent();
            }
            try
            {
                object clrObject = m_object;
                if (clrObject != null)
                {
                    ClearInstance();
                    m_snapshotProperties = null;
                    GetECInstanceFromProvider();

                    // ClearInstance must come before the load, so m_object is null and
                    // SetCLRObjectFromECInstance takes the fresh object; references held by
                    // callers keep seeing the original object, now holding the reloaded values.
                    MemberwiseCopy(clrObject, m_object);
                    m_object = clrObject;
                    m_instance.InstanceData = m_object;
                }
            }
            finally
            {
                if (Logger.IsTraceEnabled)
                {
                    Logger.Unindent();
                    Logger.trace("HandleUndoRedoOfModified END");
                }
            }
        }

        /// <summary>
        /// Copies every non-public instance field declared along the source's type chain into the
        /// target by reflection. Values are assigned as they are, so referenced objects are shared
        /// rather than duplicated, and public fields are not copied. The target must have each such
        /// field.
        /// </summary>
        private static void MemberwiseCopy(object target, object source)
        {
            // Implementation of Member Wise copy for the model CLR object when they rolled back in UNDO/REDO.
            for (Type runningType = source.GetType(); runningType != null; runningType = runningType.BaseType)
            {
                FieldInfo[] srcMembers = runningType.GetFields(BindingFlags.Instance | BindingFlags.NonPublic);
                foreach (FieldInfo srcprop in srcMembers)
                {
                    srcprop.SetValue(target, srcprop.GetValue(source));
                }
            }
        }
        #endregion HandleUndoRedo



        /// <summary>
        /// Drops loaded data: leaves the instance cache without clearing it permanently, lets the
        /// light class decouple the CLR object, then forgets the lightweight, CLR and heavyweight
        /// instances.
        /// </summary>
        private void ClearInstance()
        {
            Dispose(false);
            m_instance = null;
            m_object = null;
            m_hwInstance = null;

            // Relationship are no cleared
        }

        #region Signature

        /// <summary>
        /// Requires a lightweight instance; throws otherwise.
        /// </summary>
        private void MakeSignature(bool haveToRecreateSnapShot)
        {
            if (m_instance == null)
            {
                throw ThrowingPolicy.Apply(new NullReferenceException("field m_instance is null"));
            }

            //  if snapShot is null, we have to recreate the value for the original, 
            //  otherwise the existing snapshot is updated.

            if (m_snapshotProperties == null || haveToRecreateSnapShot)
            {
                // A missing snapshot, or a request to recreate it, builds a new snapshot from
                // m_instance.
                m_snapshotProperties = LightECInstanceSerializer.CreateSnapShot(m_instance);
            }
            else
            {
                // Otherwise the existing snapshot is updated in place.
                LightECInstanceSerializer.UpdateSnapShot(m_snapshotProperties);
            }
        }
        #endregion Signature



        /// <summary>
        /// Prepares an object materialized from persistence: its relationship lists are bound as
        /// unloaded lists and the instance id is written into it.
        /// </summary>
        private void DecorateCLRObject(object obj, IECInstance instance)
        {
            BindObjectListsToCLRObject(obj, true);
            AssignInstanceIdToCLRObject(obj, instance.InstanceId);
        }

        /// <summary>
        /// For each relationship the context defines for the class, an unbound one is bound through
        /// AddRelation and marked dirty, and the list is plugged into the CLR object by the light
        /// class. A relationship AddRelation skips stays unbound and is tried again on the next
        /// call.
        /// </summary>
        private void BindObjectListsToCLRObject(object obj, bool fromPersistence)
        {
            foreach (DirectedRelationship rel in m_objectSpace.Context.GetRelations(ECClass))
            {
                BaseObjectList objList;
                if (!m_relations.Contains(rel))
                {
                    objList = AddRelation(rel, fromPersistence);
                    this.AddInDirtyRelationships(rel);
                }
                else
                {
                    objList = m_relations[rel];
                }
                if (objList != null)
                {
                    ModelLightweightClass lightClass = ECClass as ModelLightweightClass;
                    DirectedRelationshipDescriptor descr = objList.Relation;
                    if (lightClass != null)
                    {
                        lightClass.SetList(obj, objList, descr);
                    }
                }
            }
        }
        /// <summary>
        /// The id must not be null. The light class is looked up from the object's runtime type,
        /// and an unmapped type is left untouched.
        /// </summary>
        private void AssignInstanceIdToCLRObject(object obj, string instanceId)
        {

            if(instanceId == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("instanceId"));
            ModelLightweightClass lightClass = m_objectSpace.Context.Mapper.GetECClass(obj.GetType());
            if (lightClass != null)
            {
                // The id is written together with this ObjectSpace's ID.
                lightClass.SetInstanceId(obj, m_objectSpace.ID, instanceId);
            }
        }

        /// <summary>
        /// Captures a transaction snapshot and sets m_hasCreatedSnashot, which StoreSnapShot reads
        /// to refresh the snapshot's extension data.
        /// </summary>
        public Snapshot GetSnapshot()
        {
            m_hasCreatedSnashot = true;
            return new Snapshot(this, false);
        }
        /// <summary>
        /// Same as GetSnapshot, except that Restore on the result returns true.
        /// </summary>
        public Snapshot GetSnapshotOnStartTracking()
        {
            m_hasCreatedSnashot = true;
            return new Snapshot(this, true);
        }


        #region initialization

        /// <summary>
        /// Begins tracking a CLR object supplied by the caller: registers it with the current
        /// transaction snapshot, if any, and binds lists from the object's own relationship members
        /// rather than from persistence, so their current contents are taken in.
        /// </summary>
        public void StartTracking()
        {
            if (this.m_objectSpace.CurrentDynamicTransactionSnapshot != null)
            {
                this.m_objectSpace.CurrentDynamicTransactionSnapshot.AddAndGetOnStartTracking(this);
            }
            BindObjectListsToCLRObject(m_object, false);
        }

        public bool IsReadOnly { get { return m_isReadOnly; } }


        /// <summary>
        /// Loaded from the provider on first access and may still be null when nothing could be
        /// loaded; ECClass reads through here and can trigger that load.
        /// </summary>
        public LightweightInstance ECInstance
        {
            get
            {
                if (m_instance == null)
                {
                    GetECInstanceFromProvider();
                }
                return m_instance;
            }
        }
        /// <summary>
        /// Not loaded on demand: null until data is loaded, synchronized or resolved by
        /// UpdateState.
        /// </summary>
        public IECInstance HWInstance
        {
            get
            {
                return m_hwInstance;
            }
        }

        /// <summary>
        /// Class of the lightweight instance, or null when none can be loaded.
        /// </summary>
        public IECClass ECClass
        {
            get
            {
                if (ECInstance != null)
                {
                    return ECInstance.ClassDefinition;
                }

                return null;
            }
        }

        public IECClass HWClass
        {
            get
            {
                if (this.m_hwInstance != null)
                {
                    return this.m_hwInstance.ClassDefinition;
                }

                return null;
            }
        }
        #endregion
        #region Delete
        /// <summary>
        /// Delete this instance and recursively propagate it to children.
        /// </summary>
        public void AddInstanceAsDeletedAndPerformCascadeDelete(InternalChangeSet changeSet, bool rootIsExplicitlyDeleted)
        {
            // Deleted instances are not processed twice, and an instance whose data cannot be
            // loaded is ignored.
            if (m_state == InstanceState.Deleted) return;
            if (ECInstance == null) return;

            // The instance enters the change set once; the current transaction snapshot, if any,
            // records it first so a rollback can restore it.
            if (!changeSet.InChangeSet(ECInstance))
            {
                if (this.m_objectSpace.CurrentDynamicTransactionSnapshot != null)
                {
                    this.m_objectSpace.CurrentDynamicTransactionSnapshot.AddAndGet(this);
                }
                changeSet.Add(ECInstance);

            }
            // A read-only instance stays in the change set without a delete mark and keeps its
            // state and relationships.
            if (IsReadOnly) return;

            changeSet.MarkDeleted(ECInstance);
            m_state = InstanceState.Deleted;

            // Children are gathered before RemoveAllRelationships empties the lists they are read
            // from.
            List<ObjectBucket> childsToBeCascadeDeleted = CascadeDeleteChangeSet(changeSet, rootIsExplicitlyDeleted);

            RemoveAllRelationships();

            foreach (ObjectBucket bck in childsToBeCascadeDeleted)
            {
                // Children are deleted through the ObjectSpace; a held child receives false as
                // rootIsExplicitlyDeleted, so its non-mandatory embeddings are not cascaded, while
                // an embedded child inherits the caller's flag.
                m_objectSpace.AddInstanceAsDeletedAndPerfomCascadeDelete(bck.ObjectKey, changeSet, rootIsExplicitlyDeleted && !bck.Holds);
            }

            // Generate delete of eventual related instance for current instance
            // Since all others do not have a reference to current instance
            PersistRelationshipsChangeSet(changeSet);
        }

        /// <summary>
        /// Puts the lightweight instance in the change set once and marks it new or modified; Unset
        /// only adds it, which still lets Condition treat it as visited. Deleted instances are
        /// ignored.
        /// </summary>
        private void AddInstance(InternalChangeSet changeSet, ChangeSetElementState modificationType)
        {
            if (m_state == InstanceState.Deleted) return;

            if (!changeSet.InChangeSet(ECInstance))
            {
                changeSet.Add(ECInstance);
            }

            switch (modificationType)
            {
                case ChangeSetElementState.New:
                    changeSet.MarkNew(ECInstance);
                    break;
                case ChangeSetElementState.Modified:
                    changeSet.MarkModified(ECInstance);
                    break;
                default:
                    break;
            }
        }
        #endregion

        #region Detaching
        /// <summary>
        /// Depth-first collection of this instance and everything reached through holds and embeds;
        /// the set doubles as the visited guard, so cycles end.
        /// </summary>
        public void GetListOfCandidatesToDetach(HashSet<Instance> listToDetach)
        {
            if (listToDetach.Contains(this))
                return;

            listToDetach.Add(this);
            foreach (var list in GetRelations(RelationCategories.Holds | RelationCategories.Embeds, null))
            {
                foreach (object relatedObject in list)
                {
                    this.m_objectSpace.GetListOfCandidatesToDetach(relatedObject, listToDetach);
                }
            }
        }
        public void Detach(HashSet<Instance> listToDetach)
        {
            DetachRelationships(listToDetach);
        }

        /// <summary>
        /// Decides whether this candidate can really be detached: every held-by parent must itself
        /// be a candidate that was visited and kept in realListToDetach. False for an unloaded
        /// instance or as soon as a parent fails.
        /// </summary>
        public bool Detach(HashSet<Instance> listOfCandidatesToDetach, HashSet<Instance> realListToDetach, Dictionary<Instance, bool> listOfVisited)
        {
            if (m_object == null)
            {
                return false;
            }
            bool ret = true;
            foreach (var list in GetRelations(RelationCategories.HeldBy, null))
            {
                for (int i = 0; i < list.Count; i++)
                {
                    ObjectBucket bck = list.GetBucketAt(i);
                    Instance inst = m_objectSpace.GetInstanceInternal(bck.ObjectKey, false);
                    if (listOfCandidatesToDetach.Contains(inst))
                    {
                        // A parent candidate must already have an entry in listOfVisited; a false
                        // entry returns at once without marking this instance visited.
                        if (!listOfVisited[inst])
                        {
                            return false; // recursive detach.
                        }
                        else if (!realListToDetach.Contains(inst))
                        {
                            ret = false;
                            break;
                        }
                    }
                    else // object is not candidate for detachement.
                    {
                        ret = false;
                        break;
                    }
                }
                if (!ret)
                    break;
            }
            // Reached after all parents were checked or one failed; the instance is marked visited
            // either way.
            listOfVisited[this] = true;
            return ret;
        }
        /// <summary>
        /// Turns each bound relationship back into plain CLR members so the object can be used
        /// without the ObjectSpace: unpersisted items are gathered into a standalone holder or
        /// list, every item is detached from its inverse list, and the bound entry is set to null.
        /// </summary>
        public void DetachRelationships(HashSet<Instance> listToDetach)
        {
            foreach (var list in this.m_objectSpace.Context.GetRelations(ECClass))
            {
                BaseObjectList objList = null;
                ModelLightweightClass lightClass = ECClass as ModelLightweightClass;
                if (m_relations.TryGetValue(list, out objList))
                {
                    DirectedRelationshipDescriptor descr = objList.Relation;

                    bool isTargetNamed = descr.IsTargetNamed;
                    bool hasTargetProperties = descr.HasTargetProperties;
                    if (lightClass != null)
                    {
                        ArrayList arrList = new ArrayList();
                        ArrayNamedList arrNamedList = new ArrayNamedList();
                        ArrayListWithProperties arrListWithProperties = new ArrayListWithProperties();
                        string name = null;
                        ModelRelationshipInfo modelRelationshipInfo = null;
                        for (int i = 0; i < objList.Count; i++)
                        {
                            ObjectBucket bck = objList.GetBucketAt(i);

                            object item = bck.GetObject();


                            // Only links not yet persisted in the repository are kept in the
                            // rebuilt member; all items are still detached from the other side
                            // below.
                            if (!bck.IsPersitedInRepository)
                            {
                                if (isTargetNamed)
                                {
                                    name = bck.NameOfOtherEnd;
                                    arrNamedList.Add(item, bck.NameOfOtherEnd);
                                }
                                else if (hasTargetProperties)
                                {
                                    modelRelationshipInfo = bck.ModelRelationshipInfo;
                                    arrListWithProperties.Add(item);
                                    arrListWithProperties.SetProperties(item, modelRelationshipInfo);
                                }
                                else
                                {
                                    arrList.Add(item);
                                }
                            }
                            m_objectSpace.DetachFromObjectList(item, list.ConstructInverse(), m_object, listToDetach);
                        }

                        // Cardinality-one holders reference an item only when exactly one was
                        // gathered; its name or properties come from the last gathered bucket.
                        if (descr.IsRelatedCarinalityOne)
                        {
                            if (isTargetNamed)
                            {
                                NamedObjectHolder holder = new NamedObjectHolder();
                                if (arrNamedList.Count == 1)
                                {
                                    holder.ObjectReference = arrNamedList[0];
                                    holder.Name = name;
                                }
                                lightClass.SetNamedObjectHolder(m_object, list, holder);
                            }
                            else if (hasTargetProperties)
                            {
                                ObjectHolderWithProperties holder = new ObjectHolderWithProperties();
                                if (arrListWithProperties.Count == 1)
                                {
                                    holder.ObjectReference = arrListWithProperties[0];
                                    holder.ModelRelationshipInfo = modelRelationshipInfo;
                                }
                                lightClass.SetObjectHolderWithProperties(m_object, list, holder);
                            }
                            else
                            {
                                ObjectHolder holder = new ObjectHolder();
                                if (arrList.Count == 1)
                                {
                                    holder.ObjectReference = arrList[0];
                                }
                                lightClass.SetObjectHolder(m_object, list, holder);
                            }
                        }
                        else
                        {
                            if (isTargetNamed)
                            {
                                lightClass.SetNamedObjectList(m_object, list, arrNamedList);
                            }
                            else if (hasTargetProperties)
                            {
                                lightClass.SetObjectListWithProperties(m_object, list, arrListWithProperties);
                            }
                            else if (lightClass.HasEnumerableForImplicitRelation(descr))
                            {
                                // A relation exposed as an implicit enumerable gets null instead
                                // of a list.
                                lightClass.SetObjectEnumerable(m_object, list, null);
                            }
                            else
                            {
                                lightClass.SetObjectList(m_object, list, arrList);
                            }
                        }
                    }
                    // The relationship stays known with a null list, which later lookups treat as
                    // unbound.
                    m_relations[list] = null;
                }
            }
        }
        /// <summary>
        /// Removes the other object's key from the bound list; unbound or null lists are left
        /// alone.
        /// </summary>
        public void DetachFromObjectList(DirectedRelationship rel, object otherObj)
        {
            BaseObjectList list = m_relations[rel];
            if (list == null)
                return;
            ObjectKeyInternal ecKey = ObjectKeyInternal.GetKey(otherObj, m_objectSpace, true);

            list.RemoveByKey(ecKey);
        }
        /// <summary>
        /// Reloads a persisted, loaded instance while keeping the same CLR object, like
        /// HandleUndoRedoOfModified, but also unbinds every relation list so the load rebinds them
        /// as unloaded lists read from persistence.
        /// </summary>
        public void RefreshFromPersistence()
        {
            if (!m_isPersisting)
                throw ThrowingPolicy.Apply(new Exception("Not a persistent object."));

            // Nothing happens when no object is loaded.
            object myClr = m_object;
            if (myClr != null)
            {
                ClearInstance();
                m_relations.Clear();
                if (m_embeddedByRelations != null)
                    m_embeddedByRelations.Clear();
                if (m_heldByRelations != null)
                    m_heldByRelations.Clear();
                if (m_embedsRelations != null)
                    m_embedsRelations.Clear();
                if (m_holdsRelations != null)
                    m_holdsRelations.Clear();
                if (m_referencedRelations != null)
                    m_referencedRelations.Clear();
                GetECInstanceFromProvider();

                // The fresh object's non-public fields, including the lists bound during the load,
                // are copied into the kept object.
                MemberwiseCopy(myClr, m_object);
                m_object = myClr;
                m_instance.InstanceData = m_object;
            }
        }
        #endregion Detaching
        #region Report
        public bool IsMarkedForDeletion
        {
            get
            {
                return m_markedForDeletion;
            }
        }

        /// <summary>
        /// Integrity report cached in the instance cache; CheckIntegrity runs on the first read
        /// unless the instance is deleted, in which case whatever is cached is returned.
        /// </summary>
        public ModelIntegrityReport Report
        {
            get
            {
                if (m_state != InstanceState.Deleted && Cache.Report == null)
                {
                    Cache.Report = CheckIntegrity();
                }
                return Cache.Report;
            }
        }
        /// <summary>
        /// Clears the cached report so the next Report read recomputes it.
        /// </summary>
        internal void RefetchReport()
        {
            Cache.Report = null;
        }
        #endregion Report

        #region private
        private IEnumerable<ObjectBucket> GetChildren()
        {
            if (m_relations == null)
                yield break;

            yield break;
        }
        // Calculate parent
        private ObjectSet GetParentsInternal(bool embedding, bool holding, bool onlyAffectedByChange, bool firstOnly)
        {
            // Collects parents through embedded-by and/or held-by lists, loading the object first;
            // unresolved links and duplicate keys are skipped and firstOnly stops at the first
            // parent. For IsOrphan one resolved parent makes the set non-empty.
            ObjectSetInternal set = new ObjectSetInternal();

            if (m_state == InstanceState.Deleted) return set;
            LoadCLRObjectIfNotLoaded();
            if (m_relations == null || m_relations.IsEmpty)
                return set;
            RelationCategories cat = RelationCategories.None;
            if (embedding)
                cat |= RelationCategories.EmbeddedBy;
            if (holding)
                cat |= RelationCategories.HeldBy;

            foreach (BaseObjectList list in GetRelations(cat, null))
            {
                DirectedRelationshipDescriptor relationDescriptor = list.Relation;
                // With onlyAffectedByChange, relationships marked NoChangePropagationToParent are
                // left out.
                if (!onlyAffectedByChange || !relationDescriptor.NoChangePropagationToParent)
                {
                    IEnumerator<ObjectBucket> itr = list.GetBucketEnumerator();
                    while (itr.MoveNext())
                    {
                        if (!itr.Current.IsUnresolved && !set.ContainsKey(itr.Current.ObjectKey))
                        {
                            set.Add(itr.Current.ObjectKey, itr.Current.GetObject());
                            if (firstOnly)
                                return set;
                        }
                    }
                }
            }
            return set;
        }

        /// <summary>
        /// The graphic hierarchy test is always asked about the forward form of the relationship:
        /// rel itself when it points Forward, its inverse otherwise. Both values of forward reach
        /// the same test.
        /// </summary>
        private bool IsGraphicRelation(DirectedRelationship rel, bool forward)
        {
            bool ret = false;
            if (forward)
            {
                if (rel.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    if (ECHelpers.GraphicHierarchy(rel))
                        ret = true;
                }
                else if (ECHelpers.GraphicHierarchy(rel.ConstructInverse()))
                {
                    ret = true;
                }
            }
            else
            {
                if (rel.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    if (ECHelpers.GraphicHierarchy(rel.ConstructInverse()))
                        ret = true;
                }
                else if (ECHelpers.GraphicHierarchy(rel))
                {
                    ret = true;
                }
            }

            return ret;
        }

        #endregion private

        #endregion Internals
    }

}
