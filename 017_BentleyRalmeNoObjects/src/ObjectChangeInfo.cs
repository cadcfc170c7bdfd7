using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Bentley.Collections;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECSystem;

using LightWeight = Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.RalmeNo.Objects;

#pragma warning disable CS1591

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Describes a single change to a single object.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Each ObjectChangeInfo instance represents a single change to a single object.
    /// That is, if the application recieves from the ObjectSpace back a set of n ObjectChangeInfo instances,
    /// each ObjectChangeInfo instance will indicate the change to a single object.
    /// This holds even in the case of an object having multiple changes.
    /// For example, if a single object is inserted (ObjectSpace.Insert(obj)),
    /// and then soon after is deleted (ObjectSpace.Insert(obj)), only one ObjectChangeInfo will be returned,
    /// which will indicate a modification to the object.
    /// </para>
    /// <para>
    /// Because each ObjectChangeInfo represents a single change to a single object, it does not take long
    /// to produce an ObjectChangeInfo instance.
    /// Objects of interest, such as ECInstanceChangeInfo and RelationshipChangeInfo, are created only
    /// if the relevant methods are called.
    /// </para>
    /// <para>
    /// When a healed change is passed in, a substitute ObjectChangeInfo will be created.
    /// If any properties are not overridden in the substitute, they will be queried from the original.
    /// </para>
    /// </remarks>
    public class ObjectChangeInfo : ECInstanceChangeInfo
        {
        #region Class Members

        //if this info has no relationship or embedded info, this could be a substitute for related changes
        ObjectChangeInfo        m_substituteObjectChange;
        /// <summary>
        /// Set only for embedded object changes; the IsOn... properties read it only when the
        /// qualifier is EmbeddedObject.
        /// </summary>
        ObjectChangeInfo        m_embeddedObjectChange;

        ModificationQualifiers  m_modificationQualifier;

        Type                    m_objectType;

        RelationshipChangeInfo  m_relationshipChangeInfo;

        /// <summary>
        /// Worked out once in the constructor and never again, so any later change to the fields
        /// used does not alter the hash.
        /// </summary>
        int                     m_hashCode;

        /// <summary>
        /// A value of -1 marks a change that did not come from a numbered transaction.
        /// </summary>
        int                     m_transactionNumber;

        private string          m_str;

        private IObjectTracker  m_objectTracker;

        private object          m_clrObject;

        private ObjectSnapShot  m_previousStateSnapshot;

        private ReferenceChangeInfo m_referenceAttachInfo;

        #endregion


        /// <summary>
        /// Creates a substitute ObjectChangeInfo from an ObjectChangeInfo.
        /// </summary>
        /// <param name="objectTracker"></param>
        /// <param name="obj">the object that is an equivalent of the original change</param>
        /// <param name="chg">the original change</param>
        private ObjectChangeInfo ( IObjectTracker objectTracker, object obj, ObjectChangeInfo chg )
            : base ( chg.Action, objectTracker.GetECClass ( obj.GetType () ), objectTracker.GetObjectKey ( obj ) )
            {
            // A substitute reads its relationship and embedded info from the original change.
            m_substituteObjectChange = chg;
            m_objectTracker = objectTracker;
            m_objectType = obj.GetType ();
            m_clrObject = obj;

            // Copies the original's qualifier so that equality and the flag properties act as they
            // did for the original.
            m_modificationQualifier = chg.m_modificationQualifier;
            m_transactionNumber = -1;

            // The qualifier is copied before hashing because the hash includes it and, for
            // embedded or relationship kinds, reads through to the original.
            CreateHashCode ();
            }

        /// <summary>
        /// Return an instace of ObjectChangeInfo by using its internal constructor.
        /// </summary>
        /// <param name="objectTracker"></param>
        /// <param name="action"></param>
        /// <param name="obj"></param>
        /// <param name="symbologyChange"></param>
        /// <returns></returns>
        public static ObjectChangeInfo Create_ObsoleteDoNotUse ( IObjectTracker objectTracker, ChangeSetElementState action, object obj, 
                       bool symbologyChange )
            {
            return new ObjectChangeInfo(objectTracker, action, obj, symbologyChange);
            }
        
        /// <summary>
        /// Construct based on change information.
        /// </summary>
        /// <param name="objectTracker"></param>
        /// <param name="action"></param>
        /// <param name="obj"></param>
        /// <param name="symbologyChange"></param>
        internal ObjectChangeInfo ( IObjectTracker objectTracker, ChangeSetElementState action, object obj, bool symbologyChange )
            : base ( action, objectTracker.GetECClass ( obj.GetType () ), objectTracker.GetObjectKey ( obj ) )
            {
            m_objectTracker = objectTracker;
            m_objectType = obj.GetType ();
            m_clrObject = obj;

            if ( symbologyChange )
                m_modificationQualifier = ModificationQualifiers.Presentation;
            else
                m_modificationQualifier = ModificationQualifiers.ApplicationData;

            m_transactionNumber = -1;

            CreateHashCode ();
            }

        /// <summary>
        /// Construct based on attach information.
        /// </summary>
        /// <param name="referenceAttachOperation"></param>
        /// <param name="key"></param>
        internal ObjectChangeInfo(ReferenceAttachOperation referenceAttachOperation, List<ObjectKeyInternal> key) : base(default(ChangeSetElementState))
            {
            // This path never sets the class, key, tracker or hash code, so CLRObject and ToString
            // must not be counted on for reference-attach changes.
            m_referenceAttachInfo = new ReferenceChangeInfo();
            m_referenceAttachInfo.ChangeType = referenceAttachOperation;
            m_objectType = typeof(ReferenceChangeInfo);
            }

        /// <summary>
        /// Is a substitute version of changes.
        /// </summary>
        public bool IsSubstituteChange 
            {
            get { return m_substituteObjectChange != null; }
            }

        /// <summary>
        /// Denotes if a reference has changed.
        /// </summary>
        public bool ReferenceChanged
            {
            get { return m_referenceAttachInfo != null; }
            }

        /// <summary>
        /// Returns the reference attach operation, or None if no reference has changed.
        /// </summary>
        public ReferenceAttachOperation AttachOperation
            {
            get
                {
                if (m_referenceAttachInfo != null)
                    {
                    return m_referenceAttachInfo.ChangeType;
                    }
                return ReferenceAttachOperation.None;
                }
            }

        //construct an ObjectChangeInfo from an ECInstanceChangeInfo

        private static ModelLightweightClass GetLightWeightClass ( ObjectSpace objectSpace, InstanceChange ecIntanceChangeInfo )
            {
            return ModelLightweightClass.GetFromHeavyweight ( ecIntanceChangeInfo.ClassOfInstance );
            }

        /// <summary>
        /// Construct based on ECInstanceChangeInfo
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="ecInstanceChangeInfo"></param>
        /// <param name="transactionNumber"></param>
        internal ObjectChangeInfo ( ObjectSpace objectSpace, InstanceChange ecInstanceChangeInfo, int transactionNumber )
            : base ( ecInstanceChangeInfo, GetLightWeightClass ( objectSpace, ecInstanceChangeInfo ) )
            {
            m_previousStateSnapshot = ecInstanceChangeInfo.PreviousState;

            m_objectTracker = objectSpace;

            // The key is set before the class check, so an instance whose class cannot be mapped
            // still has a key.
            this.ObjectKey = new ObjectKeyInternal ( objectSpace, ecInstanceChangeInfo );

            // Returns early when no model class exists, which leaves the type unset, the
            // transaction number at 0 and the hash at 0.
            if ( ECClass == null )
                return;

            m_objectType = objectSpace.GetCLRType ( ECClass );

            m_modificationQualifier = ModificationQualifiers.ApplicationData;

            m_transactionNumber = transactionNumber;

            CreateHashCode ();
            }

        /// <summary>
        /// Construct based on changing ECInstance.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="instance"></param>
        /// <param name="action"></param>
        /// <param name="transactionNumber"></param>
        /// <param name="differentForPresentationSynchronization"></param>
        internal ObjectChangeInfo ( ObjectSpace objectSpace, IECInstance instance, ChangeSetElementState action, int transactionNumber, bool differentForPresentationSynchronization )
            : base ( action, instance.ClassDefinition as ModelLightweightClass, instance )
            {
            // The snapshot stays null when the instance carries no stored previous state.
            NamedValueAccessor<PreviousStateAccessor, ObjectSnapShot>.TryGetFrom ( instance, out m_previousStateSnapshot );
            m_objectTracker = objectSpace;
            this.ObjectKey = new ObjectKeyInternal ( instance );
            m_objectType = objectSpace.GetCLRType ( ECClass );

            // Presentation-sync differences are kept apart from ordinary application data so they
            // do not drive events on their own.
            if ( differentForPresentationSynchronization )
                m_modificationQualifier = ModificationQualifiers.ForPresentationSynchronization;
            else
                m_modificationQualifier = ModificationQualifiers.ApplicationData;
            m_transactionNumber = transactionNumber;
            CreateHashCode ();
            }

        /// <summary>
        /// Construct based on changing embedded object.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="action"></param>
        /// <param name="obj"></param>
        /// <param name="embeddedObjectChange"></param>
        /// <param name="transactionNumber"></param>
        internal ObjectChangeInfo ( IObjectTracker objectSpace, ChangeSetElementState action, object obj,
            ObjectChangeInfo embeddedObjectChange, int transactionNumber )
            : base ( action, objectSpace.GetECClass ( obj.GetType () ), objectSpace.GetObjectKey ( obj ) )
            {
            m_objectTracker = objectSpace;

            m_objectType = obj.GetType ();
            m_modificationQualifier = ModificationQualifiers.EmbeddedObject;

            // The embedded change must be set before CreateHashCode, which reads it for this
            // qualifier.
            m_embeddedObjectChange = embeddedObjectChange;
            m_transactionNumber = transactionNumber;

            CreateHashCode ();
            }

        /// <summary>
        /// Creates a substitute of this change for an equivalent object.
        /// </summary>
        /// <param name="obj">the object that is an equivalent of this object change</param>
        internal ObjectChangeInfo CreateSubstitute ( object obj )
            {
            return new ObjectChangeInfo ( m_objectTracker, obj, this );
            }

        //construct an ObjectChangeInfo from a RelationshipChange

        private static ObjectKeyInternal GetRelationshipSourceObjectKey ( ObjectSpace objectSpace, RelationshipChange record, bool
          onSourceOfRelationship )
            {
            if ( onSourceOfRelationship )
                return ObjectKeyInternal.GetSourceFromRelationshipChange ( objectSpace, record );
            return ObjectKeyInternal.GetTargetFromRelationshipChange ( objectSpace, record );
            }

        private static ObjectKeyInternal GetRelationshipTargetObjectKey ( ObjectSpace objectSpace, RelationshipChange record, bool
          onSourceOfRelationship )
            {
            if ( onSourceOfRelationship )
                return ObjectKeyInternal.GetTargetFromRelationshipChange ( objectSpace, record );
            return ObjectKeyInternal.GetSourceFromRelationshipChange ( objectSpace, record );
            }

        private static ModelLightweightClass GetRelationshipSourceLightWeightClass ( ObjectSpace objectSpace, RelationshipChange record, bool
          onSourceOfRelationship )
            {
            // Picks the class recorded before the change for the side being described.
            ModelLightweightClass modelLWClass = ModelLightweightClass.GetFromHeavyweight ( 
                onSourceOfRelationship ? record.SourceClassBeforeChange : record.TargetClassBeforeChange );

            // Falls back to loading the instance only when the change record held no usable class.
            if ( modelLWClass == null )
                {
                // On a modification to the relationship instance, the class of the source or the target of 
                // the relationship may not have been logged. In that case, the class of the source or target object is parameterised.
                // EC Persistence returns a LightweightInstance in case of a relationship for both source and target,
                // Therefore we will query the instance from the database so that we can get the correct class
                // for the source/target of the relationship in terms of CIF API.
                ObjectKeyInternal objKey = GetRelationshipSourceObjectKey(objectSpace, record, onSourceOfRelationship);
                LightWeight.LightweightInstance lightWeightInstance =
                    objectSpace.GetLWInstance(objKey);
                  if (lightWeightInstance != null)
                      modelLWClass = lightWeightInstance.ClassDefinition as ModelLightweightClass;
                  }

                return modelLWClass;
                }

        /// <summary>
        /// Get the key of the object on the changed side of a relationship instance.
        /// </summary>
        /// <param name="relInst"></param>
        /// <param name="onSourceOfRelationship"></param>
        /// <returns></returns>
        private static ObjectKeyInternal GetRelationshipSourceObjectKey (
            Bentley.ECObjects.Instance.IECRelationshipInstance relInst, bool onSourceOfRelationship )
            {
            if (onSourceOfRelationship)
                return new ObjectKeyInternal(relInst.Source);
            return new ObjectKeyInternal(relInst.Target);
            }

        /// <summary>
        /// Get the source class for a relationship instance.
        /// </summary>
        /// <param name="relInst"></param>
        /// <param name="onSourceOfRelationship"></param>
        /// <returns></returns>
        private static ModelLightweightClass GetRelationshipSourceLightWeightClass(
            Bentley.ECObjects.Instance.IECRelationshipInstance relInst, bool onSourceOfRelationship)
            {
            if (onSourceOfRelationship)
                return relInst.Source.ClassDefinition as ModelLightweightClass;
            return relInst.Target.ClassDefinition as ModelLightweightClass;
            }

        /// <summary>
        /// Get the key of the object on the other side of a relationship instance.
        /// </summary>
        /// <param name="relInst"></param>
        /// <param name="onSourceOfRelationship"></param>
        /// <returns></returns>
        private static ObjectKeyInternal GetRelationshipTargetObjectKey (
            Bentley.ECObjects.Instance.IECRelationshipInstance relInst, bool onSourceOfRelationship )
            {
            if (onSourceOfRelationship)
                return new ObjectKeyInternal(relInst.Target);
            return new ObjectKeyInternal(relInst.Source);        
            }

        /// <summary>
        /// Construct based on ECRelationship changes.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="changeRecord"></param>
        /// <param name="onSourceOfRelationship"></param>
        /// <param name="targetIsDeleted"></param>
        /// <param name="transactionNumber"></param>
        internal ObjectChangeInfo ( ObjectSpace objectSpace, RelationshipChange changeRecord, bool onSourceOfRelationship,
                                  bool targetIsDeleted, int transactionNumber )
            : base ( ChangeSetElementState.Modified,
            GetRelationshipSourceLightWeightClass ( objectSpace, changeRecord, onSourceOfRelationship ),
            GetRelationshipSourceObjectKey ( objectSpace, changeRecord, onSourceOfRelationship ) )
            {
            // Without a model class the change cannot be described; this leaves the relationship
            // info, type and hash unset.
            if ( ECClass == null )
                return;

            // Forward means the described object is the relationship source, and Backward means it
            // is the target.
            ECObjects.Schema.RelatedInstanceDirection direction = onSourceOfRelationship ?
                ECObjects.Schema.RelatedInstanceDirection.Forward : ECObjects.Schema.RelatedInstanceDirection.Backward;

            m_objectTracker = objectSpace;

            m_objectType = objectSpace.GetCLRType ( ECClass );
            m_modificationQualifier = ModificationQualifiers.Relationship;

            ECObjects.Schema.DirectedRelationship directedRelationship = new ECObjects.Schema.DirectedRelationship ( objectSpace.GetLightweightRelationshipClass ( changeRecord.ClassOfInstance ),
                direction );

            ObjectKeyInternal targetKey = GetRelationshipTargetObjectKey ( objectSpace, changeRecord, onSourceOfRelationship );

            // A relationship is structural only when it embeds or holds and the inverse direction
            // still passes changes up to the parent.
            bool structural = (directedRelationship.Embeds || directedRelationship.Holds) 
                && !ECHelpers.NoChangePropagationToParent ( directedRelationship.ConstructInverse () );

            // New code is called only when we have associated relations
            ModelRelationshipInfo  modRelInfo = null;

            // Retrieve the associated relation info when the change is in the source.
            if ( onSourceOfRelationship)
                modRelInfo = changeRecord.GetInfo(OrderedECRelationshipHelper.OrderEnd.Target);
            else
                modRelInfo = changeRecord.GetInfo(OrderedECRelationshipHelper.OrderEnd.Source);

            // Create the object based on the relationship information
            if ( modRelInfo != null)
                {
                // The target class passed is the one on the far side from the described object,
                // taken before the change.
                m_relationshipChangeInfo = new RelationshipChangeInfo(objectSpace, targetKey, changeRecord.InstanceChangeType, targetIsDeleted, modRelInfo,
                    directedRelationship,
                    direction == RelatedInstanceDirection.Forward ? changeRecord.TargetClassBeforeChange : changeRecord.SourceClassBeforeChange,
                    structural);
                }
            else
                {
                m_relationshipChangeInfo = new RelationshipChangeInfo ( objectSpace, targetKey, changeRecord.InstanceChangeType, targetIsDeleted,
                    directedRelationship,
                    direction == RelatedInstanceDirection.Forward ? changeRecord.TargetClassBeforeChange : changeRecord.SourceClassBeforeChange,
                    structural);
                }

            // The relationship info must be built before hashing, because the hash includes it for
            // the Relationship qualifier.
            m_transactionNumber = transactionNumber;
            CreateHashCode ();
            }

        /// <summary>
        /// Construct based on ECRelationship changes.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="action"></param>
        /// <param name="relInstance"></param>
        /// <param name="onSourceOfRelationship"></param>
        /// <param name="targetIsDeleted"></param>
        /// <param name="transactionNumber"></param>
        internal ObjectChangeInfo(ObjectSpace objectSpace, ChangeSetElementState action, ECObjects.Instance.IECRelationshipInstance relInstance,
            bool onSourceOfRelationship,
            bool targetIsDeleted, int transactionNumber)
            : base(ChangeSetElementState.Modified,
            GetRelationshipSourceLightWeightClass(relInstance, onSourceOfRelationship),
            GetRelationshipSourceObjectKey(relInstance, onSourceOfRelationship))
            {
            // The base action is always Modified for the described object, while the relationship
            // keeps the action that was passed in.
            ECObjects.Schema.RelatedInstanceDirection direction = onSourceOfRelationship ?
                ECObjects.Schema.RelatedInstanceDirection.Forward :
                ECObjects.Schema.RelatedInstanceDirection.Backward;

            m_objectTracker = objectSpace;

            m_objectType = objectSpace.GetCLRType(ECClass);
            m_modificationQualifier = ModificationQualifiers.Relationship;

            var directedRelationship = new ECObjects.Schema.DirectedRelationship(
                relInstance.ClassDefinition as ECObjects.Schema.IECRelationshipClass, direction);

            ObjectKeyInternal targetKey = GetRelationshipTargetObjectKey(relInstance, onSourceOfRelationship);

            bool structural = (directedRelationship.Embeds || directedRelationship.Holds)
                && !ECHelpers.NoChangePropagationToParent(directedRelationship.ConstructInverse());

            // New code is called only when we have associated relations
            string  assocString = null;

            // Retrieve the associated string
            if (onSourceOfRelationship)
                ECHelpers.TryGetRelationshipTargetAssociatedString ( relInstance, out assocString );
            else
                ECHelpers.TryGetRelationshipSourceAssociatedString ( relInstance, out assocString );

            // Create the object based on the relationship information
            if (assocString != null)
                {
                // A non-null associated string means the relationship carries associated info, so
                // it is wrapped as a ModelRelationshipInfo.
                m_relationshipChangeInfo = new RelationshipChangeInfo(objectSpace, targetKey, action, targetIsDeleted,
                    new ModelRelationshipInfo(assocString,
                    (ECObjects.Schema.IECRelationshipClass)relInstance.ClassDefinition),
                    directedRelationship,
                    direction == RelatedInstanceDirection.Forward ?
                        relInstance.Target.ClassDefinition :
                        relInstance.Source.ClassDefinition,
                    structural);
                }
            else
                {
                m_relationshipChangeInfo = new RelationshipChangeInfo(objectSpace, targetKey, action, targetIsDeleted,
                    directedRelationship,
                    direction == RelatedInstanceDirection.Forward ?
                        relInstance.Target.ClassDefinition :
                        relInstance.Source.ClassDefinition,
                    structural);
                }

            m_transactionNumber = transactionNumber;
            CreateHashCode();
            }

        /// <summary>
        /// The transaction number in which the change was made.
        /// </summary>
        public int TransactionNumber
            {
            get { return m_transactionNumber; }
            }

        /// <summary>
        /// Get Type of the ObjectChangeInfo
        /// </summary>
        public Type ObjectType
            {
            get { return m_objectType; }
            }

        /// <summary>
        /// Gets the current value of the changed CLR object.
        /// </summary>
        public object CLRObject
            {
            get
                {
                if ( ECClass == null )
                    return null;

                // Deleted objects always give null, even when an object was cached.
                if ( this.Action == ChangeSetElementState.Deleted )
                    return null;

                //for a modified object, the object key used is incorrect to get the latest CLR object -
                //we have to cache this in the first place!
                if ( m_clrObject != null )
                    return m_clrObject;

                // Used only when no object was cached, looking it up again by key.
                return m_objectTracker.GetObject(this.ObjectKey); //returns null for saved changes
                }
            }

        /// <summary>
        /// Get the snapshot of an object if the information is returned.
        /// </summary>
        public object PreviousStateSnapshot
            {
            get
                {
                return m_previousStateSnapshot;
                }
            }

        /// <summary>
        /// Get the substitute info if the relationship info is healed.
        /// </summary>
        public RelationshipChangeInfo RelationshipChangeInfo
            {
            get
                {
                // A substitute always defers to the original, even if it has relationship info of
                // its own.
                if ( m_substituteObjectChange != null )
                    return m_substituteObjectChange.RelationshipChangeInfo;

                return m_relationshipChangeInfo;
                }
            }

        /// <summary>
        /// Get the substitute info if the embedded info is healed.
        /// </summary>
        public ObjectChangeInfo EmbeddedObjectChange
            {
            get
                {
                if ( m_substituteObjectChange != null )
                    return m_substituteObjectChange.EmbeddedObjectChange;
                return m_embeddedObjectChange;
                }
            }

        private ModificationQualifiers ModificationQualifier
            {
            get { return m_modificationQualifier; }
            }

        /// <summary>
        /// Returns true if the modification is on presentation, or on an embedded object that is.
        /// </summary>
        public bool IsOnPresentation
            {
            get
                {
                if ( this.m_modificationQualifier == ModificationQualifiers.Presentation )
                    return true;
                // Recurses through nested embedded changes to find a presentation change.
                return ( this.IsOnEmbedded && this.EmbeddedObjectChange.IsOnPresentation );
                }
            }

        /// <summary>
        /// Returns true if the modification is of an embedded object property.
        /// </summary>
        public bool IsOnEmbedded
            {
            get { return m_modificationQualifier == ModificationQualifiers.EmbeddedObject; }
            }

        /// <summary>
        /// Returns true if the modification is associated with a relationship.
        /// </summary>
        public bool IsOnRelationship
            {
            get { return m_modificationQualifier == ModificationQualifiers.Relationship; }
            }

        /// <summary>
        /// Returns true if the object is on a relationship, or an embedded object that
        /// is related to a relationship (recursively).
        /// </summary>
        public bool IsOnRelationshipEvenEmbedded
            {
            get
                {
                if ( this.IsOnRelationship )
                    return true;
                return ( this.IsOnEmbedded && this.EmbeddedObjectChange.IsOnRelationshipEvenEmbedded );
                }
            }

        /// <summary>
        /// Determines whether a representation relationship update is made - this is used in a mechanism to
        /// modify default presentation rules when using the SavedChanges.
        /// </summary>
        public bool IsOnRepresentationRelationshipEvenEmbedded
            {
            get
                {
                // Only the relationship class's source constraint is checked to decide whether it
                // is a presentation dependency.
                if ( this.IsOnRelationship && ECHelpers.IsDependencyPresentation ( this.RelationshipChangeInfo.RelationClass.Source ) )
                    return true;
                return ( this.IsOnEmbedded && this.EmbeddedObjectChange.IsOnRepresentationRelationshipEvenEmbedded );
                }
            }

        /// <summary>
        /// returns true if this instance has changed BUT is marked as application data
        /// so is the result of change propagation BUT is NOT marked for presentation
        /// so should never cause a presentation change alone
        /// </summary>
        public bool IsOnApplicationData
            {
            get { return m_modificationQualifier == ModificationQualifiers.ApplicationData; }
            }

        /// <summary>
        /// Returns true if this instance has changed BUT is marked as data that should ONLY be used
        /// for presentation synchronization, but not for event propagation or presentation.
        /// </summary>
        public bool IsDifferentForPresentationSynchronization
            {
            get
                {
                if ( this.m_modificationQualifier == ModificationQualifiers.ForPresentationSynchronization )
                    return true;
                return ( this.IsOnEmbedded && this.EmbeddedObjectChange.IsDifferentForPresentationSynchronization );
                }
            }

        /// <summary>
        /// Returns true if the instance is on a structural relationship or an embedded instance that is
        /// on a structural relationship.
        /// </summary>
        public bool IsStructural
            {
            get
                {
                if ( this.IsOnRelationship )
                    return this.RelationshipChangeInfo.IsStructural;

                return ( this.IsOnEmbedded && this.EmbeddedObjectChange.IsStructural );
                }
            }

        public override bool Equals ( object obj )
            {
            // Throws on null rather than returning false, unlike most Equals overrides.
            if ( obj == null )
                throw new ArgumentNullException ( "obj" );

            ObjectChangeInfo other = obj as ObjectChangeInfo;
            if ( other == null )
                return false;

            if ( this.Action != other.Action )
                return false;

            // Changes are compared by instance id, not by object identity, so two changes to the
            // same instance can be equal.
            if ( !this.InstanceId.Equals ( other.InstanceId ) )
                return false;

            if ( this.ModificationQualifier != other.ModificationQualifier )
                return false;

            // Relationship and embedded details are compared only when both sides share that
            // qualifier, which the check above ensures.
            if ( this.ModificationQualifier == ModificationQualifiers.Relationship && !this.RelationshipChangeInfo.Equals ( other.RelationshipChangeInfo ) )
                return false;

            if ( this.ModificationQualifier == ModificationQualifiers.EmbeddedObject && !this.EmbeddedObjectChange.Equals ( other.EmbeddedObjectChange ) )
                return false;

            return true;
            }

        /// <summary>
        /// Compares the ecinstance changes of two objectchangeinfos.
        /// NOTE: The intent of this method is NOT to distinguish between the root objects
        /// as that will already have been done if needed - this is just to determine when
        /// the relationships or other objects are the same
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        public int CompareTo ( ObjectChangeInfo o )
            {
            // Orders by action, then instance id, then qualifier, and only then by relationship or
            // embedded details.
            if ( this.Action != o.Action )
                {
                if ( this.Action < o.Action )
                    return -1;
                return +1;
                }

            int result = this.InstanceId.CompareTo ( o.InstanceId );

            if ( result != 0 )
                return result;

            if ( this.ModificationQualifier != o.ModificationQualifier )
                {
                if ( this.ModificationQualifier < o.ModificationQualifier )
                    return -1;
                return +1;
                }

            if ( this.ModificationQualifier == ModificationQualifiers.Relationship )
                {
                result = this.RelationshipChangeInfo.CompareTo ( o.RelationshipChangeInfo );

                if ( result != 0 )
                    return result;
                }

            if ( this.ModificationQualifier == ModificationQualifiers.EmbeddedObject )
                {
                result = this.EmbeddedObjectChange.CompareTo ( o.EmbeddedObjectChange );

                if ( result != 0 )
                    return result;
                }

            return 0;
            }

        /// <summary>
        /// Returns the value cached at construction, so it stays fixed while the change is stored
        /// in a hash set.
        /// </summary>
        public override int GetHashCode ()
            {
            return m_hashCode;
            }
      
        public override string ToString ()
            {
            if ( m_str == null )
                {
                switch ( this.ModificationQualifier )
                    {
                    case ModificationQualifiers.ApplicationData:
                        m_str = "[APP] ";
                        break;
                    case ModificationQualifiers.EmbeddedObject:
                        m_str = "[EMB] ";
                        break;
                    case ModificationQualifiers.Presentation:
                        m_str = "[PRE] ";
                        break;
                    case ModificationQualifiers.Relationship:
                        m_str = "[REL] ";
                        break;
                    default:
                        m_str = "[---] ";
                        break;
                    }

                // The ECClass is assumed to be set here; a change built without a class fails
                // here.
                m_str = m_str + "[" + this.ECClass.Name + "] [" + this.InstanceId + "] [" + this.Action.ToString () + "]";

                if ( ModificationQualifier == ModificationQualifiers.EmbeddedObject )
                    m_str = m_str + " ===> " + EmbeddedObjectChange.ToString ();

                if ( ModificationQualifier == ModificationQualifiers.Relationship )
                    m_str = m_str + " ===> " + RelationshipChangeInfo.ToString ();
                }

            return m_str;
            }

        void CreateHashCode ()
            {
            // Operator precedence makes this InstanceId hash XOR (action hash plus qualifier
            // hash); the addition happens first.
            m_hashCode =
                InstanceId.GetHashCode () ^
                Action.GetHashCode () +
                ModificationQualifier.GetHashCode ();
            // This folds in the nested hash so changes that differ only in their embedded or
            // relationship part spread apart.
            if ( ModificationQualifier == ModificationQualifiers.EmbeddedObject )
                m_hashCode ^= EmbeddedObjectChange.GetHashCode ();
            if ( ModificationQualifier == ModificationQualifiers.Relationship )
                m_hashCode ^= RelationshipChangeInfo.GetHashCode ();

            }

        /// <summary>
        /// writes a description of the model change to a text file
        /// </summary>
        /// <param name="streamWriter"></param>
        public void Dump ( StreamWriter streamWriter )
            {
            streamWriter.WriteLine ( "Object Change " + this.ToString () );
            }
        }
}
