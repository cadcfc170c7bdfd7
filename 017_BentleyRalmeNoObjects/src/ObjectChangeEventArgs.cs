/*
 * Carries one object change to event handlers: the tracker that owns the object, the recorded
 * ObjectChangeInfo and the transaction type. Handlers read the change through ChangeInfoProxy. It
 * exposes the info's fields read-only and turns keys into live objects through the tracker on
 * demand. Relationship details come through a nested RelationshipChangeInfoProxy, which the
 * ChangeInfoProxy builds lazily. Neither proxy copies the info, so each property reads the stored
 * ObjectChangeInfo or RelationshipChangeInfo at the time of the call.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;
using Bentley.ECObjects.Enumerators;
using static Bentley.ECObjects.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Utils;
using Bentley.ECObjects.Property;
using Bentley.Exceptions;
using Bentley.ECObjects;
using Bentley.ECSystem.Repository;
using Bentley.EC.Persistence.Operation;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Schema.Custom;
using Bentley.ECObjects.ECSchemaConversion;
using Bentley.EC.Schema.Interop;
using Bentley.EC.Persistence.Inference;
using Bentley.ECObject.Schema;
using Bentley.ECSystem.Session;


namespace Bentley.RalmeNo.Objects {
		public class ObjectChangeEventArgs : EventArgs {
				private IObjectTracker m_objectSpace;
				private ObjectChangeInfo m_info;
				private TransactionType m_transcationType;

				internal ObjectChangeEventArgs(IObjectTracker objectTracker, ObjectChangeInfo info, TransactionType transactionType) {
						m_info = info;
						m_transcationType = transactionType;
						m_objectSpace = objectTracker;
				}

				/// <summary>
				/// Builds a new ChangeInfoProxy on each read, so the relationship proxy cached
				/// inside one ChangeInfoProxy is not shared between separate reads of this
				/// property.
				/// </summary>
				public ChangeInfoProxy ObjectChangeInfo {
						get {
								return new ChangeInfoProxy(m_objectSpace, m_info);
						}
				}

				public TransactionType TransactionType {
						get {
								return m_transcationType;
						}
				}

				public class RelationshipChangeInfoProxy {

						private RelationshipChangeInfo m_info;
						private IObjectTracker m_objectSpace;

						internal RelationshipChangeInfoProxy(RelationshipChangeInfo info, IObjectTracker objectSpace) {
								m_info = info;
								m_objectSpace = objectSpace;
						}

						/// <summary>
						/// Type of the object
						/// </summary>
						public Type TargetType {
								get {
										return m_info.TargetType;
								}
						}


						/// <summary>
						/// Was the target itself deleted ?
						/// </summary>
						public bool TargetIsDeleted {
								get {
										return m_info.TargetIsDeleted;
								}
						}

						/// <summary>
						/// The action that was performed on the object
						/// </summary>
						public ChangeSetElementState Action {
								get {
										return m_info.Action;
								}
						}

						/// <summary>
						/// Resolves TargetKey through the tracker at the time of the call, and
						/// yields null when the change recorded no target key.
						/// </summary>
						public object TargetCLRObject {
								get {
										if (m_info.TargetKey != null) {
												return m_objectSpace.GetObject(m_info.TargetKey);
										}

										return null;
								}
						}


						public ObjectKey TargetKey {
								get {
										return m_info.TargetKey;
								}
						}

				}

				public class ChangeInfoProxy {

						private ObjectChangeInfo m_info;
						private IObjectTracker m_objectSpace;

						private RelationshipChangeInfoProxy m_relationshipChangeInfoProxy = null;

						internal ChangeInfoProxy(IObjectTracker objectSpace, ObjectChangeInfo info) {
								m_info = info;
								m_objectSpace = objectSpace;
						}

						/// <summary>
						/// Type of the object
						/// </summary>
						public Type ObjectType {
								get {
										return m_info.ObjectType;
								}
						}

						public bool ReferenceChanged {
								get {
										return m_info.ReferenceChanged;
								}

						}

						public ReferenceAttachOperation AttachOperation {
								get {
										return m_info.AttachOperation;
								}

						}

						/// <summary>
						/// The action that was performed on the object
						/// </summary>
						public ChangeSetElementState Action {
								get {
										return m_info.Action;
								}
						}

						public ObjectKey ObjectKey {
								get {
										return m_info.ObjectKey;
								}

						}

						/// <summary>
						/// Returns null for a Deleted action or a missing ObjectKey before asking
						/// the tracker, so GetObject is only called with the key of an object not
						/// recorded as deleted.
						/// </summary>
						public object CLRObject {
								get {

										if (m_info.Action == ChangeSetElementState.Deleted) {
												return null;
										}

										if (m_info.ObjectKey == null) {
												return null;
										}

										return m_objectSpace.GetObject(m_info.ObjectKey);
								}

						}

						public int TransactionNumber {
								get {
										return m_info.TransactionNumber;
								}
						}

						/// <summary>
						/// Creates the relationship proxy on first read and returns that same
						/// instance afterwards. It returns null when the change carries no
						/// RelationshipChangeInfo; nothing is cached then, so a later read checks
						/// again.
						/// </summary>
						public RelationshipChangeInfoProxy RelationshipChangeInfo {
								get {
										if (m_info.RelationshipChangeInfo != null) {
												if (m_relationshipChangeInfoProxy == null) {
														m_relationshipChangeInfoProxy = new RelationshipChangeInfoProxy(m_info.RelationshipChangeInfo, m_objectSpace);
												}

												return m_relationshipChangeInfoProxy;
										}

										return null;
								}
						}


						public bool IsOnRelationship {
								get {
										return m_info.IsOnRelationship;
								}

						}

						public bool IsOnApplicationData {
								get {
										return m_info.IsOnApplicationData;
								}

						}

				}
		}
}
