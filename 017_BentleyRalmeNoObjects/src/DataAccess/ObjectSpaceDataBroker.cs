using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.EC.Persistence;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.Objects.DataAccess
{
	/// <summary>
	/// This class provides an interface to access and persist instances of ECClasses(dynamic objects) from a data source model.
	/// </summary>
	public abstract class ObjectSpaceDataBroker
	{
		/// <summary>
		/// Stays null until SetObjectSpace runs. Every On* forwarder and IsReadOnly dereference it,
		/// so none of them may be called before that.
		/// </summary>
		private MasterObjectSpace m_objectSpace;

		/// <summary>
		/// This class is to configure all about GetRelatedInstances(). <c>GetRelatedInstances</c> will filter out instances which are associated to but not present in the Master object space.
		/// </summary>
		public class GetRelatedInstanceOptions
		{
			/// <summary>
			/// Filter out readonly relationship instances.
			/// </summary>
			public bool NoReadOnly {
				get;
				private set;
			}
			/// <summary>
			/// Access the associated string of the other side of strength.
			/// </summary>
			public bool AccessOtherEndAssociatedString {
				get;
				private set;
			}
			/// <summary>
			/// Unresolved associated instances are not filtered out.
			/// </summary>
			public bool CanBeUnresolved {
				get;
				private set;
			}
			/// <summary>
			/// Record the inconsistent ends of the retrieving relationship instances.
			/// </summary>
			public bool NeedCheckInconsistentEnds;

			/// <summary>
			/// Only this assembly can build options. The three properties are fixed after
			/// construction, but NeedCheckInconsistentEnds is a public field that any holder can
			/// change.
			/// </summary>
			internal GetRelatedInstanceOptions(bool noReadOnly, bool accessOtherEndAssociatedString, bool canBeUnresolved, bool needCheckInconsistentEnd)
			{
				NoReadOnly = noReadOnly;
				AccessOtherEndAssociatedString = accessOtherEndAssociatedString;
				CanBeUnresolved = canBeUnresolved;
				NeedCheckInconsistentEnds = needCheckInconsistentEnd;
			}
		}

		/// <summary>
		/// Gets the current ObjectSpace
		/// </summary>
		/// <value>The ObjectSpace.</value>
		public IObjectSpace ObjectSpace
		{
			get { return m_objectSpace; }
		}
		/// <summary>
		/// Called to commit a ChangeSet to an ECDbFile. It is called at commit or save action in the application.
		/// </summary>
		/// <param name="changeSet">The changeSet to commit.</param>
		/// <param name="postCommit"><c>true</c> if it is run after the commit.</param>
		/// <returns></returns>
		protected abstract CommitChangeSetReport CommitChangeSet(ChangeSet changeSet, bool postCommit);

		/// <summary>
		/// Gets all the instances which belongs to a class.
		/// </summary>
		/// <param name="ecClass">The class.</param>
		/// <param name="criteria">The criteria.</param>
		/// <returns></returns>
		protected internal abstract QueryResults GetInstancesByClass(IECClass ecClass, ModelScanningCriteria criteria);

		/// <summary>
		/// Gets instances on multiple ECClasses(dynamic objects).
		/// </summary>
		/// <param name="ecClasses">The classes.</param>
		/// <param name="criteria">Conditional sentence</param>
		/// <returns></returns>
		protected internal abstract Bentley.EC.Persistence.QueryResults GetInstancesByClasses(IEnumerable<IECClass> ecClasses, ModelScanningCriteria criteria);
		/// <summary>
		/// Gets all the dynamic objects of any class.
		/// </summary>
		/// <param name="criteria">The selection criteria.</param>
		/// <returns></returns>
		protected internal abstract QueryResults GetInstancesOfAnyClass(ModelScanningCriteria criteria);
		/// <summary>
		/// Gets an instance by its instanceId string.
		/// </summary>
		/// <param name="instanceId">The instanceId.</param>
		/// <returns></returns>
		protected internal abstract QueryResults GetInstanceByInstanceId(string instanceId);
		/// <summary>
		/// Get the dynamic objects by Ids
		/// </summary>
		/// <param name="instanceId">The collection of Ids.</param>
		/// <returns></returns>
		protected internal abstract QueryResults GetInstancesByInstanceIds(IEnumerable<string> instanceId);
		/// <summary>
		/// Gets the related instance.
		/// </summary>
		/// <param name="instance">The entity instance to retrieve related instances.</param>
		/// <param name="relation">The relationship object definition.</param>
		/// <param name="options">The configure method about GetRelatedInstances() </param>
		/// <returns></returns>
		protected internal abstract IEnumerable<RelationDescriptor> GetRelatedInstances(IECInstance instance, DirectedRelationship relation, GetRelatedInstanceOptions options);

		/// <summary>
		/// Checks the relationship integrity by getting all the instances and verifying their lookup table consistency.
		/// </summary>
		/// <param name="instance">the object to verify integrity of.</param>
		/// <param name="relation">the relationship to verify.</param>
		/// <returns></returns>
		protected internal abstract IEnumerable<RelationDescriptor> CheckRelationshipIntegrity(IECInstance instance, DirectedRelationship relation);
		/// <summary>
		/// Gets all the inconsitent relationship instance.
		/// </summary>
		/// <param name="instance">The object to verify inconsistencies of.</param>
		/// <param name="relation">The relationship to verify.</param>
		/// <returns></returns>
		protected internal abstract IEnumerable<RelationDescriptor> GetInconsistentRelationships(IECInstance instance, DirectedRelationship relation);
		/// <summary>
		/// Gets the directed relations of a instance.
		/// </summary>
		/// <param name="instance">the object to scan for relations.</param>
		/// <param name="unknownOnly">return only inconsistent ends</param>
		/// <returns></returns>
		protected internal abstract IEnumerable<DirectedRelationship> GetRelations(IECInstance instance, bool unknownOnly);

		/// <summary>
		/// Gets the dynamic instance id string of a qualified instance id.
		/// </summary>
		/// <param name="instanceId">The qualified instance id.</param>
		/// <returns></returns>
		protected internal abstract string GetDynamicInstanceId(QualifiedInstanceId instanceId);

		/// <summary>
		/// Filled by OnRootChangesInternal and drained by ProcessRootChanges. Duplicates are kept,
		/// so an id queued twice gets OnRootChanges twice.
		/// </summary>
		private List<QualifiedInstanceId> m_onRootChangedIds = new List<QualifiedInstanceId>();

		/// <summary>
		/// Constructor
		/// </summary>
		protected ObjectSpaceDataBroker()
		{
		}

		/// <summary>
		/// Gets the qualified instance id from an instance id string, optionally prefixed with the object space id and a colon.
		/// </summary>
		/// <param name="instanceIdString">The instance id string.</param>
		/// <returns>The qualified instance id, or null if the object space was not found.</returns>
		protected QualifiedInstanceId GetQualifiedInstanceId(string instanceIdString)
		{
			// With a count of 2 only the first colon splits, so "7:a:b" gives "7" and "a:b". If
			// the prefix is not a uint, the whole string is kept and the master object space is
			// used.
			string[] parts = instanceIdString.Split(new char[] { ':' }, 2);
			uint objectSpaceId;
			Engine.ObjectSpace objectSpace = m_objectSpace;
			if (parts.Length == 2 && uint.TryParse(parts[0], out objectSpaceId)) {
				objectSpace = ObjectSpacesDictionary.Instance.GetById(objectSpaceId);
				instanceIdString = parts[1];
			}
			// An unknown object space id leaves objectSpace null, and null is returned instead of
			// throwing.
			if (objectSpace != null)
				return objectSpace.GetQualifiedInstanceId(new QualifiedInstanceKeyHolder(InstanceIdHelper.GetObjectKey(instanceIdString), null));
			return null;
		}

		/// <summary>
		/// Gets the qualified instance ids of all the instances of a class in an object space.
		/// </summary>
		/// <param name="osID">The object space id.</param>
		/// <param name="schemaName">The schema name.</param>
		/// <param name="className">The class name.</param>
		/// <returns></returns>
		protected IEnumerable<QualifiedInstanceId> GetAllQualifiedInstanceIds(uint osID, string schemaName, string className)
		{
			Engine.ObjectSpace objectSpace = ObjectSpacesDictionary.Instance.GetById(osID);
			// This is an iterator, so the object space lookup and scan run on first enumeration,
			// not when the method is called.
			foreach (ObjectKey key in objectSpace.GetAllInstances(schemaName, className)) {
				yield return objectSpace.GetQualifiedInstanceId(new QualifiedInstanceKeyHolder(key, null));
			}
		}

		/// <summary>
		/// Changing the object space also discards the relationship cache, so no entries from the
		/// previous space survive.
		/// </summary>
		internal void SetObjectSpace(MasterObjectSpace objectSpace)
		{
			m_objectSpace = objectSpace;
			m_cache = new ConnectionCache(this);
		}

		/// <summary>
		/// Performs processes to handle in graphics operations and process the commits.
		/// </summary>
		/// <param name="changeSet">The changeSet</param>
		protected internal abstract void ProcessChangeSetForGraphics(IReadChangeSet changeSet);
		/// <summary>
		/// Checks whether an instance of ECObject has graphics change.
		/// </summary>
		/// <param name="ecInstance">ECIntance</param>
		/// <returns></returns>
		protected internal abstract bool HasGraphicsChanged(IECInstance ecInstance);

		private ConnectionCache m_cache;

		/// <summary>
		/// Clear relationship cache in data provider.
		/// </summary>
		protected void ClearRelationshipCache()
		{
			// The cache is replaced by a new instance rather than emptied.
			m_cache = new ConnectionCache(this);
		}

		/// <summary>
		/// To modify the flags of the additional data attached to the instance.
		/// </summary>
		/// <param name="instanceId">QualifiedInstanceId</param>
		internal void OnRootChangesInternal(QualifiedInstanceId instanceId)
		{
			// This only queues the id. OnRootChanges runs later, from ProcessRootChanges.
			m_onRootChangedIds.Add(instanceId);
		}

		/// <summary>
		/// Handles to execute transactions at the end of each instance transaction. Status of the changed instances are evalutated,  
		/// and the IObjectSpace that acts as a wrapper for InstanceChange and RelationshipChange collections is applied to the change events.  
		/// It also processes the changeds to the heavy weight objects hanging on to the instance.
		/// </summary>
		public void OnEndOfDependencyWave()
		{
			m_objectSpace.OnEndOfDependencyWave();
		}
		/// <summary>
		/// Called to handle event when there are some instances changed.
		/// </summary>
		/// <param name="changeClassification">change classification.</param>
		/// <param name="changedInstances">Collection of InstanceChanges.</param>
		public void OnInstanceChanges(ChangeClassification changeClassification, IEnumerable<InstanceChange> changedInstances)
		{
			m_objectSpace.OnInstanceChanges(changedInstances, changeClassification);
		}
		/// <summary>
		/// Called to handle event when there are relationship changes.
		/// </summary>
		/// <param name="changeClassification">change classification.</param>
		/// <param name="changedRelationships">Collection of RelationshipChanges.</param>
		public void OnRelationshipChanges(ChangeClassification changeClassification, IEnumerable<RelationshipChange> changedRelationships)
		{
			m_objectSpace.OnRelationshipChanges(changedRelationships, changeClassification);
		}
		/// <summary>
		/// Refreshes the cache info and calls OnRelationshipChange of the heavy weight objects.
		/// </summary>
		/// <param name="changedRelationship"></param>
		protected void OnRelationshipChange(RelationshipChange changedRelationship)
		{
			// A null change and a relationship class with no lightweight mapping are both ignored.
			// Neither the cache nor the object space hears of them.
			if (changedRelationship == null) {
				return;
			}
			var lwClass = ModelLightweightClass.GetLightweightRelationshipClass(changedRelationship.ClassOfInstance);
			// The cast to object forces a reference null check and bypasses any == overload on the
			// class.
			if ((object)lwClass == null)
				return;

			// The cache is refreshed before the object space is notified. Keep this order so the
			// notification runs against current relations.
			RefreshRelation(changedRelationship, false);
			m_objectSpace.OnRelationshipChange(changedRelationship);
		}
		/// <summary>
		/// Called to handle event when a transaction starts.
		/// </summary>
		/// <param name="changeClassification">change classification.</param>
		public void OnTransactionStart(ChangeClassification changeClassification)
		{
			m_objectSpace.OnTransactionStart(changeClassification);
		}
		/// <summary>
		/// Called to handle event when a transaction ends.
		/// </summary>
		public void OnTransactionEnd()
		{
			m_objectSpace.OnTransactionEnd();
		}
		/// <summary>
		/// Called to handle event when a dependent object is changed.
		/// </summary>
		/// <param name="args">Event arguments.</param>
		public void OnDependentChange(InstanceChangeEventArguments args)
		{
			m_objectSpace.OnDependentChange(args);
		}
		/// <summary>
		/// Called to handle event when the file is compressed.
		/// </summary>
		public void OnCompress()
		{
			m_objectSpace.OnCompress();
		}
		/// <summary>
		/// Called to handle event when the reference is reloaded.
		/// </summary>
		public void OnReloadReference()
		{
			m_objectSpace.OnReloadReference();
			// Cache generations are cleared only after the object space has handled the reload.
			m_cache.ClearGenerations();
		}
		/// <summary>
		/// Called to handle event when a schema is deleted.
		/// </summary>
		public void OnSchemaDeleted()
		{
			m_objectSpace.OnSchemaDeleted();
		}
		/// <summary>
		/// Called to handle event when an attachment is removed.
		/// </summary>
		/// <param name="instanceIdPrefix">Instance Id.</param>
		public void OnDetachReference(string instanceIdPrefix)
		{
			// Cache entries under the prefix are removed before the object space is told of the
			// detach.
			m_cache.RemoveReferenceTo(instanceIdPrefix);
			m_objectSpace.OnDetachReference(instanceIdPrefix);
		}
		/// <summary>
		/// Called to handle event when an attachment is added.
		/// </summary>
		public void OnAttachReference()
		{
			// As with detach, the cache handles the attach before the object space does.
			m_cache.OnAttachReference();
			m_objectSpace.OnAttachReference();
		}
		/// <summary>
		/// Called on the end of the undo and redo operation.
		/// </summary>
		/// <param name="isUndo"><c>true</c> if the operation was undo; <c>false</c> if it was redo.</param>
		public void OnUndoRedoFinished(bool isUndo)
		{
			m_objectSpace.OnUndoRedoFinished(isUndo);
		}

		/// <summary>
		/// Gets the cache for the given instance.
		/// </summary>
		/// <param name="inst"></param>
		/// <returns></returns>
		internal InstanceCache GetInstanceCache(Instance inst)
		{
			// The cache is keyed by the instance id string of the object key. GetOrCreate adds an
			// entry on first request.
			return m_cache.GetOrCreateInstanceCache(inst, inst.ObjectKey.InstanceId);
		}

		/// <summary>
		/// Handles a change when an instance is changed outside CIF.
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <param name="processingMode"></param>
		internal void OnExternalChanges(InstanceChangeEventAggregation eventArgs, DependencyCycleInfo.ProcessingMode processingMode)
		{
			// Relationship changes are refreshed in every processing mode and never flagged as
			// undo or redo.
			Refresh(eventArgs.RelationshipChanges, false);
			//If processingMode is Unresolved we refresh the instances to remove them from the cache and then again when they are resolved to reload them.
			//If processingMode is Resolved we cannot use the InstanceChange that are store in a InstanceChange struct since it will contain unmapped classe,
			//Therefore we'll load instances that was updated the instance from the DC.
			if (processingMode == DependencyCycleInfo.ProcessingMode.Resolved) {
				Refresh(eventArgs.InstanceChanges);
			}
		}

		internal CommitChangeSetReport CommitChangeSetInternal(ChangeSet changeSet, bool postCommit)
		{
			return CommitChangeSet(changeSet, postCommit);
		}
		internal void ProcessRootChanges()
		{
			// OnRootChanges must not queue new ids here, because adding to the list during foreach
			// throws. If it throws, the list keeps every id, including ones already handled.
			foreach (var instId in m_onRootChangedIds) {
				OnRootChanges(instId);
			}
			m_onRootChangedIds.Clear();
		}

		/// <summary>
		/// Called to modify the flags of the additional data attached to the instance.
		/// </summary>
		/// <param name="instanceId">instanceId.</param>
		protected abstract void OnRootChanges(QualifiedInstanceId instanceId);

		/// <summary>
		/// Refreshes the relations.
		/// </summary>
		/// <param name="instId">The instance Identifier.</param>
		protected void RefreshRelations(string instId)
		{
			// When no cache exists for instId, nothing is refreshed.
			InstanceCache cache = m_cache.GetInstanceCache(instId);
			if (cache != null)
				cache.RefreshRelations();
		}
		private void RefreshRelation(RelationshipChange info, bool onUndoRedo)
		{
			m_cache.RefreshRelation(info, onUndoRedo);
		}

		private void RefreshInstance(InstanceChange info)
		{
			m_cache.RefreshInstance(info);

			//Navigate on relationships to refresh associated relationship cache ()
			if (info.ClassOfInstance.Name == "LinearEntity2dInPlan") {
				foreach (IECSchema schm in ObjectSpace.Schemas) {
					if (schm.Name == "LW_Bentley_Civil__Model_Geometry") {
						// The instance is looked up by the id it had before the change.
						using (var myQI = this.GetInstanceByInstanceId(info.InstanceIdBeforeChange)) {
							foreach (var iecInstance in myQI.ElementsInAllPages) {
								DirectedRelationship relation = new DirectedRelationship((schm as ModelLightweightSchema).GetHeavyweightClass("SectionSpace__LinearEntity2dInPlan_IsDefinedBy") as IECRelationshipClass, RelatedInstanceDirection.Backward);
								// Count() only forces the query to be enumerated, and its result
								// is discarded. The options exclude read-only and unresolved
								// relationships and skip the inconsistency check.
								this.GetRelatedInstances(iecInstance, relation, new GetRelatedInstanceOptions(true, false, false, false)).Count();
							}
							// Only the first schema with that name is used. Leaving the loop here
							// still disposes the query results.
							break;
						}
					}
				}
			}

		}

		/// <summary>
		/// onUndoRedo is passed unchanged to every relationship refresh.
		/// </summary>
		internal void Refresh(IEnumerable<RelationshipChange> changes, bool onUndoRedo)
		{
			foreach (var change in changes) {
				RefreshRelation(change, onUndoRedo);
			}
		}
		internal void Refresh(IEnumerable<InstanceChange> changes)
		{
			foreach (var change in changes) {
				RefreshInstance(change);
			}
		}

		/// <summary>
		/// This is a lazy iterator. With deleted true it yields only Deleted relationships, and
		/// with false it yields every other state. Buckets without a heavyweight instance are
		/// skipped.
		/// </summary>
		private IEnumerable<RelationshipChange> GetFromInternalChangeSetBucket(InternalChangeSetBucket changeSet, bool deleted)
		{
			foreach (RelationshipBucket relBucket in changeSet.Relationships) {
				var changeState = relBucket.ChangeAction;
				if (deleted && changeState != ChangeSetElementState.Deleted)
					continue;
				if (!deleted && changeState == ChangeSetElementState.Deleted)
					continue;
				var relationshipInstance = relBucket.HWInstance;
				if (relationshipInstance != null) {
					RelationshipChange info = new RelationshipChange(changeState, relationshipInstance,
						relationshipInstance.InstanceId,
						relationshipInstance.Source.InstanceId,
						relationshipInstance.Source.ClassDefinition,
						relationshipInstance.Target.InstanceId,
						relationshipInstance.Target.ClassDefinition);
					yield return info;
				}
			}
		}

		internal void Refresh(InternalChangeSetBucket changeSet)
		{
			// Deleted relationships reach the cache before all others, so removals are applied
			// ahead of additions and modifications from the same bucket. The bucket is enumerated
			// twice.
			Refresh(GetFromInternalChangeSetBucket(changeSet, true), false); //deleted relationships
			Refresh(GetFromInternalChangeSetBucket(changeSet, false), false); //Other relationships
		}

		/// <summary>
		/// Get a value indicating whether the underlying connection is read-only.
		/// </summary>
		public bool IsReadOnly { get => m_objectSpace.Connection.IsReadOnly; }

	}
}
