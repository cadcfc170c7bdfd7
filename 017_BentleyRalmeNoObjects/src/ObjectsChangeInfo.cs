/*
 * Describes single changes to a model as comparable values. An abstract base records the kind of
 * change, whether it was resolved, and an optional bag of named extra data. One subclass describes
 * a change to an instance and another a change to a relationship between two instances. Instances
 * are built from a persistence change, copied from another change, or assembled from an action
 * plus key, class or instance, and several constructors derive the instance id from the object
 * key. Both subclasses define equality and hashing over their identifying fields and write a
 * one-line text form through Dump.
 */
using Bentley.EC.Persistence;
using System.IO;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.RalmeNo.Objects;
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.ModelInterface;
using Bentley.Collections;
using Bentley.Exceptions.CodeAnalysis.Annotations;
using Bentley.RalmeNo.ModelInterface.Enhanceable;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// short representation of the change.
    /// </summary>
    public abstract class ChangeInfo : IExtendable
        {
        private ChangeSetElementState m_action;
        private bool m_isResolved;

        #region IExtendible internals
        private OptimizedDictionary<object> m_extendedData;
        #endregion

        #region constructors

        /// <summary>
        /// Creates a <see cref="ChangeInfo"/> from an InstanceChangeInfo coming from persistence
        /// </summary>
        /// <param name="changeInfo"></param>
        protected ChangeInfo
            (
            InstanceChange changeInfo
            )
            {
            // Only a Resolved dependency status marks the change resolved; every other status
            // leaves the flag false.
            m_isResolved = false;
            if (changeInfo.ChangeStatus == DependencyChangeStatus.Resolved)
                m_isResolved = true;

            m_action = changeInfo.InstanceChangeType;
            }

        protected ChangeInfo
            (
            ChangeInfo changeInfo
            )
            {
            // The copy constructor copies each extended entry into this object's own store, so
            // later additions on the copy do not reach the source. The resolved flag is copied
            // from the source.
            foreach (KeyValuePair<string, object> keyValue in changeInfo.ExtendedData)
                {
                this.ExtendedDataValueSetter.Add(keyValue.Key, keyValue.Value);
                }

            m_action = changeInfo.Action;
            m_isResolved = changeInfo.IsResolved;
            }

        /// <summary>
        /// The resolved flag keeps its default of false, and no extended data exists until
        /// something is set.
        /// </summary>
        protected ChangeInfo
            (
            ChangeSetElementState action
            )
            {
            m_action = action;
            }
        #endregion

        #region IExtendable interface

        /// <summary>
        /// Structure used to retain extended attributes.
        /// </summary>
        /// <remarks>
        /// This structure is optimized for the extension of a few value per object. Some objects cannot have any extension; they
        /// do not pay the cost of the extra field, which is only allocated upon first use.
        /// <para/>Optimized for memory (0), speed (O(1) and low memory usage)
        /// </remarks>
        public IAddAndSetNamedValues<object> ExtendedDataValueSetter
            {
            // The field is passed by ref so the helper can create the store and assign it here;
            // ExtendedData passes it by value, so reading never allocates it.
            get { return OptimizedDictionary<object>.GetToAddAndSetNamedValues (ref m_extendedData); }
            }


        public IReadAndRemoveNamedValues<object> ExtendedData
            {
            get { return OptimizedDictionary<object>.GetToReadAndRemoveNamedValues (m_extendedData); }
            }

        #endregion

        #region properties
        /// <summary>
        /// Gets the change type information for the object
        /// </summary>
        public ChangeSetElementState Action
            {
            get { return m_action; }
            }

        public bool IsResolved
            {
            get { return m_isResolved; }
            }

        #endregion
        }

    /// <summary>
    /// short representation of the change.
    /// </summary>
    public class ECInstanceChangeInfo : ChangeInfo
        {
        private string m_instanceId;
        private ModelLightweightClass m_ecClass;

        private ObjectKey m_objectKey;

        #region constructors

        /// <summary>
        /// Creates a <see cref="ECInstanceChangeInfo"/> from an InstanceChangeInfo coming from a persistence event
        /// </summary>
        /// <param name="source"></param>
        /// <param name="ecClass"></param>
        protected ECInstanceChangeInfo
            (
            InstanceChange source,
            ModelLightweightClass ecClass
            )
            : base (source)
            {
            // The id is taken as it was before the change; this constructor does not set the
            // object key.
            m_instanceId = source.InstanceIdBeforeChange;
            m_ecClass = ecClass;
            }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="source"></param>
        protected ECInstanceChangeInfo
            (
            ECInstanceChangeInfo source
            )
            : base (source)
            {
            // The object key is not copied, so the copy's ObjectKey keeps its default value even
            // when the source had one.
            m_instanceId = source.InstanceId;
            m_ecClass = source.ECClass;
            }

        protected ECInstanceChangeInfo
            (
            ChangeSetElementState action
            )
            : base (action)
            {
            }

        protected ECInstanceChangeInfo
            (
            ChangeSetElementState action,
            ModelLightweightClass ecClass,
            ObjectKey objectKey
            )
            : base (action)
            {
            m_objectKey = objectKey;
            // The instance id becomes the text of the object key, so InstanceId and ObjectKey
            // agree after this constructor.
            m_instanceId = m_objectKey.ToString ();
            m_ecClass = ecClass;

            }

        protected ECInstanceChangeInfo
            (
            ChangeSetElementState action,
            ModelLightweightClass ecClass,
            IECInstance newStateInstance
            )
            : base (action)
            {
            m_instanceId = newStateInstance.InstanceId;
            m_ecClass = ecClass;
            }

        protected ECInstanceChangeInfo
            (
            ChangeSetElementState action,
            ObjectKey objectKey,
            ModelLightweightClass ecClass,
            IECInstance newStateInstance
            )
            : this (action, ecClass, newStateInstance)
            {
            // The chained constructor first sets the id from the new-state instance; this line
            // replaces it with the object key's text, so the key wins.
            m_objectKey = objectKey;
            m_instanceId = m_objectKey.ToString ();
            }

        protected void Set
            (
            ModelLightweightClass ecClass,
            ObjectKey objectKey
            )
            {
            // Reassigns key, class and id together so the id text stays derived from the key.
            m_objectKey = objectKey;
            m_instanceId = m_objectKey.ToString ();
            m_ecClass = ecClass;
            }

        #endregion

        #region properties

        /// <summary>
        /// Gets the RALMENO identifier for the object
        /// </summary>
        public string InstanceId
            {
            get { return m_instanceId; }
            }

        public ObjectKey ObjectKey
            {
            get { return m_objectKey; }
            // Setting the key here does not refresh InstanceId; Set changes both.
            set { m_objectKey = value; }
            }
        internal ModelLightweightClass ECClass
            {
            get { return m_ecClass; }
            }

        #endregion

        #region Overrides of Object

        public override bool Equals
            (
            [NotNull] Object obj
            )
            {
            // Requires the exact runtime type, so an object of a derived type is never equal here,
            // even with the same action and id.
            if (obj.GetType() != typeof (ECInstanceChangeInfo))
                return false;

            var other = (ECInstanceChangeInfo) obj;
            if (Action != other.Action)
                return false;

            // The class is not compared: two changes with the same action and id are equal even
            // when their classes differ.
            if (!InstanceId.Equals (other.InstanceId))
                return false;

            return true;
            }

        public override int GetHashCode()
            {
            // Hashes the text id::action, built from the same two fields Equals compares, so equal
            // changes get equal hashes; for id 42 and an action named X the text is 42::X.
            return ToString ().GetHashCode ();
            }

        public override string ToString()
            {
            return InstanceId + "::" + Action;
            }
        #endregion

        public void Dump
            (
            StreamWriter streamWriter
            )
            {
            // Writes one line such as Object Change: X [42] for action X and id 42.
            streamWriter.WriteLine ("Object Change: " + Action + " [" + InstanceId + "]");
            }
        }

    /// <summary>
    /// short representation of the change.
    /// </summary>
    public class ECRelationshipChangeInfo : ChangeInfo
        {
        /// <summary>
        /// The relationship that changed; its class name appears in Dump.
        /// </summary>
        private DirectedRelationship m_relation;
        private string m_sourceInstanceId;
        private string m_targetInstanceId;
        private IECClass m_sourceClass;
        private IECClass m_targetClass;

        #region Constructors
        public ECRelationshipChangeInfo
            (
            ChangeSetElementState action,
            DirectedRelationship relation,
            string sourceInstanceId,
            IECClass sourceClass,
            string targetInstanceId,
            IECClass targetClass
            )
            : base (action)
            {
            m_relation = relation;
            m_sourceInstanceId = sourceInstanceId;
            m_targetInstanceId = targetInstanceId;
            m_sourceClass = sourceClass;
            m_targetClass = targetClass;
            }
        #endregion

        public DirectedRelationship Relation
            {
            get { return m_relation; }
            }

        public string SourceInstanceId
            {
            get { return m_sourceInstanceId; }
            }

        public string TargetInstanceId
            {
            get { return m_targetInstanceId; }
            }
        #region Overrides of Object

        public override bool Equals
            (
            [NotNull] Object obj
            )
            {
            // As in the instance change, only the exact type matches; the relationship, both ids
            // and the action must all be equal, while the stored classes play no part.
            if (obj.GetType() != typeof (ECRelationshipChangeInfo))
                return false;

            var other = (ECRelationshipChangeInfo) obj;
            if (Action != other.Action)
                return false;

            if (!Relation.Equals (other.Relation))
                return false;

            if (!SourceInstanceId.Equals (other.SourceInstanceId))
                return false;

            if (!TargetInstanceId.Equals (other.TargetInstanceId))
                return false;
            return true;
            }

        public override int GetHashCode()
            {
            // Hashes the same text ToString produces, for example R {1-->2} X for relationship R
            // from id 1 to id 2 with action X.
            return ToString ().GetHashCode ();
            }

        public override string ToString()
            {
            return Relation + " {" + SourceInstanceId + "-->" + TargetInstanceId + "} " + Action;
            }
        #endregion

        public void Dump
            (
            StreamWriter streamWriter
            )
            {
            if (streamWriter == null)
                throw new ArgumentNullException ("streamWriter");

            // The line names the relationship class rather than using the relationship's own text
            // form as ToString does.
            streamWriter.WriteLine ("Relationship " + Relation.RelationshipClass.Name + " - " + Action + " [" + SourceInstanceId + " - " + TargetInstanceId + " ] ");
            }
        }
    }
