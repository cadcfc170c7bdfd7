using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.EC.Persistence;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;
using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
	{
	/// <summary>
	/// The ECInstance ChangeEvent set.
	/// You can get the change list either as raw changes, or post-processed
	/// </summary>
	public class InstanceChangeEventArguments
		{
		/// <summary>
		/// Create a new instance change event object with the specified change classification
		/// </summary>
		/// <param name="connection"></param>
		/// <param name="changeClassification"></param>
		public InstanceChangeEventArguments(Bentley.ECSystem.Repository.RepositoryConnection connection, ChangeClassification changeClassification)
			{
			this.ChangeClassification = changeClassification;
			this.Connection = connection;
			}

		/// <summary>
		/// Just like the filed ECInstanceChangeEventArguments(ChangeClassification changeClassification)
		/// except you can set the changes in the event
		/// </summary>
		/// <param name="connection"></param>
		/// <param name="changeClassification"></param>
		/// <param name="instanceChangeRecords"></param>
		/// <param name="relationshipChangeRecords"></param>
		public InstanceChangeEventArguments(Bentley.ECSystem.Repository.RepositoryConnection connection, ChangeClassification changeClassification,
													 IEnumerable<InstanceChange> instanceChangeRecords,
													 IEnumerable<RelationshipChange> relationshipChangeRecords)
			{
			this.ChangeClassification = changeClassification;
			this.Connection = connection;
			this.InstanceChanges = instanceChangeRecords;
			this.RelationshipChanges = relationshipChangeRecords;
			}

		/// <summary>
		/// Gets the instance change classification.
		/// </summary>
		public ChangeClassification ChangeClassification { get; private set; }

		/// <summary>
		/// Gets the Repository connection.
		/// </summary>
		public Bentley.ECSystem.Repository.RepositoryConnection Connection { get; private set; }

		/// <summary>
		/// Gets the instance up changes.
		/// </summary>
		public IEnumerable<InstanceChange> InstanceChanges { get; private set; }

		/// <summary>
		/// Gets the relationship up changes.
		/// </summary>
		public IEnumerable<RelationshipChange> RelationshipChanges { get; private set; }


		/// <summary>
		/// Both sets are filled together on the first call and then cached. Later calls reuse them
		/// even when they pass a different object space or transaction number.
		/// </summary>
		private HashSet<ObjectChangeInfo> m_onlyCreatedAndModifiedChanges;		
		private HashSet<ObjectChangeInfo> m_allChanges;

		/// <summary>
		/// Gets the change list.
		/// It gets a change list for the classes in this object space for this transaction.
		/// If onlyCreatedAndModified is specified the list is limited to (pardon the redundancy) create or modified classes.
		/// </summary>
		/// <param name="objectSpace"></param>
		/// <param name="transactionNumber"></param>
		/// <param name="onlyCreatedAndModified"></param>
		/// <returns></returns>
		internal IEnumerable<ObjectChangeInfo> GetChangeList(ObjectSpace objectSpace, Int32 transactionNumber, bool onlyCreatedAndModified)
			{
			if (m_allChanges == null)
				{
				m_allChanges = new HashSet<ObjectChangeInfo>();
				m_onlyCreatedAndModifiedChanges = new HashSet<ObjectChangeInfo>();

				HashSet<String> createdObjects = new HashSet<String>();
				HashSet<String> deletedObjects = new HashSet<String>();

				// Modified relationships are excluded here, because the wantModifiedRelationships
				// argument is false.
				this.GetChangeList(m_onlyCreatedAndModifiedChanges, m_allChanges, createdObjects, deletedObjects, objectSpace, transactionNumber, false);
				}

			// The created-or-modified set is always a subset of the full set; both hold only
			// changes whose ECClass resolved.
			if (onlyCreatedAndModified)
				return m_onlyCreatedAndModifiedChanges;
			return m_allChanges;
			}

		/// <summary>
		/// The created and deleted id sets are filled here, so this method must run before
		/// GetRelationshipChangeList, which uses them to skip endpoints.
		/// </summary>
		internal void GetInstanceChangeList(HashSet<ObjectChangeInfo> onlyCreatedAndModified, HashSet<ObjectChangeInfo> chgs, HashSet<String> createdObjects, HashSet<String> deletedObjects,
															ObjectSpace objectSpace, Int32 transactionNumber)
			{
			foreach (InstanceChange instanceChange in this.InstanceChanges ?? Enumerable.Empty<InstanceChange>())
				{
				if (instanceChange.InstanceChangeType == ChangeSetElementState.New)
					{
					// The sets key on the id before the change. An id that was both created and
					// removed in one change set ends up in both sets.
					if (!createdObjects.Contains(instanceChange.InstanceIdBeforeChange))
						{
						createdObjects.Add(instanceChange.InstanceIdBeforeChange);
						}
					}

				if (instanceChange.InstanceChangeType == ChangeSetElementState.Removed)
					{
					if (!deletedObjects.Contains(instanceChange.InstanceIdBeforeChange))
						{
						deletedObjects.Add(instanceChange.InstanceIdBeforeChange);
						}
					}

				ObjectChangeInfo ui = new ObjectChangeInfo(objectSpace, instanceChange, transactionNumber);
				// A change whose ECClass does not resolve against the object space is dropped from
				// both result sets, but its id still counts as created or deleted.
				if (ui.ECClass != null)
					{
					// HashSet.Add already ignores duplicates; equality comes from
					// ObjectChangeInfo.
					if (!chgs.Contains(ui))
						{
						chgs.Add(ui);
						}

					if (instanceChange.InstanceChangeType == ChangeSetElementState.Modified || instanceChange.InstanceChangeType == ChangeSetElementState.New)
						{
						if (!onlyCreatedAndModified.Contains(ui))
							{
							onlyCreatedAndModified.Add(ui);
							}
						}
					}
				}

			}

		internal void GetRelationshipChangeList(HashSet<ObjectChangeInfo> chgs, HashSet<String> createdObjects, HashSet<String> deletedObjects,
															ObjectSpace objectSpace, Int32 transactionNumber, bool wantModifiedRelationships = false)
			{
			foreach (RelationshipChange relationshipChange in this.RelationshipChanges ?? Enumerable.Empty<RelationshipChange>())
				{
				// Modified relationships are skipped unless asked for; new and removed ones are
				// always considered.
				if (!wantModifiedRelationships && relationshipChange.InstanceChangeType == ChangeSetElementState.Modified)
					continue; // we don't need to process relationships on modified.				

				// A relationship is recorded from the source side only when its source existed
				// before and still exists. An endpoint that was just created or deleted is covered
				// by its own instance change.
				if (!string.IsNullOrEmpty(relationshipChange.SourceInstanceIdBeforeChange) && !deletedObjects.Contains(relationshipChange.SourceInstanceIdBeforeChange) && !createdObjects.Contains(relationshipChange.SourceInstanceIdBeforeChange))
					{
					IECRelationshipClass t = ModelLightweightClass.GetLightweightRelationshipClass(relationshipChange.ClassOfInstance);
					// The relation value built here is never used afterwards. The side is passed
					// to ObjectChangeInfo as the boolean flag instead.
					DirectedRelationship relation = new DirectedRelationship(t, RelatedInstanceDirection.Forward);
					// The last flag marks whether the opposite end, the target, was deleted in
					// this change set.
					ObjectChangeInfo ui = new ObjectChangeInfo(objectSpace, relationshipChange, true, deletedObjects.Contains(relationshipChange.TargetInstanceIdBeforeChange), transactionNumber);

					if (ui.ECClass == null)
						continue;

					if (!chgs.Contains(ui))
						{
						chgs.Add(ui);
						}
					}

				// This mirrors the source-side check for the target end; a single relationship can
				// add one entry for each end.
				if (!string.IsNullOrEmpty(relationshipChange.TargetInstanceIdBeforeChange) && !deletedObjects.Contains(relationshipChange.TargetInstanceIdBeforeChange) && !createdObjects.Contains(relationshipChange.TargetInstanceIdBeforeChange))
					{
					IECRelationshipClass t = ModelLightweightClass.GetLightweightRelationshipClass(relationshipChange.ClassOfInstance);
					DirectedRelationship relation = new DirectedRelationship(t, RelatedInstanceDirection.Backward);
					// Here the flag reports whether the source end was deleted.
					ObjectChangeInfo ui = new ObjectChangeInfo(objectSpace, relationshipChange, false, deletedObjects.Contains(relationshipChange.SourceInstanceIdBeforeChange), transactionNumber);
					if (ui.ECClass == null)
						continue;

					if (!chgs.Contains(ui))
						{
						chgs.Add(ui);
						}
					}
				}
			}

		internal void GetChangeList(HashSet<ObjectChangeInfo> onlyCreatedAndModified, HashSet<ObjectChangeInfo> chgs, HashSet<String> createdObjects, HashSet<String> deletedObjects,
	ObjectSpace objectSpace, Int32 transactionNumber, bool wantModifiedRelationships = false)
			{
			// Instance changes are processed first, so the created and deleted sets are complete
			// before relationships are filtered.
			GetInstanceChangeList(onlyCreatedAndModified, chgs, createdObjects, deletedObjects, objectSpace, transactionNumber);
			GetRelationshipChangeList(chgs, createdObjects, deletedObjects, objectSpace, transactionNumber, wantModifiedRelationships);
			}
		}
	}
