using System;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Event arguments for notification of item added or removed from a list.
    /// </summary>
    internal class ListModifedEventArgs : EventArgs
    {
        /// <summary>
        /// Holds one list change: kind, relationship, item key, plus an optional name or
        /// relationship persistency info depending on the constructor used.
        /// </summary>
        private ListModificationType m_type;
        private ObjectKeyInternal m_ecKey;
        private DirectedRelationship m_relation;
        private string m_name;
        private ModelRelationshipInfo m_modelRelationshipInfo;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="type">
        /// Operation type: ObjectAdded, ObjectReplaced, ObjectRemoved.
        /// </param>
        /// <param name="relation">
        /// DirectedRelationship.
        /// </param>
        /// <param name="key">
        /// ObjectKeyInternal of the list item 
        /// </param>
        public ListModifedEventArgs(ListModificationType type, DirectedRelationship relation, ObjectKeyInternal key)
        {
            m_type = type;
            m_ecKey = key;
            m_relation = relation;
            // The name and the persistency info are left null by this constructor; listeners must
            // allow for that.
            m_name = null;
            m_modelRelationshipInfo = null;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="type">
        /// Operation type: ObjectAdded, ObjectReplaced, ObjectRemoved.
        /// </param>
        /// <param name="relation">
        /// DirectedRelationship.
        /// </param>
        /// <param name="key">
        /// ObjectKeyInternal of the list item.
        /// </param>
        /// <param name="name">
        /// Name of the list item.
        /// </param>
        public ListModifedEventArgs(ListModificationType type, DirectedRelationship relation, ObjectKeyInternal key, string name)
        {
            m_type = type;
            m_ecKey = key;
            m_relation = relation;
            m_name = name;
            m_modelRelationshipInfo = null;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="type">
        /// Operation type: ObjectAdded, ObjectReplaced, ObjectRemoved.
        /// </param>
        /// <param name="relation">
        /// DirectedRelationship.
        /// </param>
        /// <param name="key">
        /// ObjectKeyInternal of the list item.
        /// </param>
        /// <param name="modelRelationshipInfo">
        /// Relationship persistency info.
        /// </param>
        public ListModifedEventArgs(ListModificationType type, DirectedRelationship relation, ObjectKeyInternal key, ModelRelationshipInfo modelRelationshipInfo)
        {
            m_type = type;
            m_ecKey = key;
            m_relation = relation;
            m_name = null;
            m_modelRelationshipInfo = modelRelationshipInfo;
        }

        /// <summary>
        /// ObjectKeyInternal.
        /// </summary>
        public ObjectKeyInternal ObjectKey
        {
            get { return m_ecKey; }
        }

        /// <summary>
        /// ListModificationType: Operation type: ObjectAdded, ObjectReplaced, ObjectRemoved.
        /// </summary>
        public ListModificationType ListModificationType
        {
            get { return m_type; }
        }

        /// <summary>
        /// The DirectedRelationship.
        /// </summary>
        public DirectedRelationship Relation
        {
            get { return m_relation; }
        }

        /// <summary>
        /// The name of the list item.
        /// </summary>
        public string Name
        {
            get { return m_name; }
        }

        /// <summary>
        /// The Relationship persistency info. If the return value is null, the relationship does not hold the persistency info.
        /// </summary>
        public ModelRelationshipInfo ModelRelationshipInfo
        {
            get
            {
                return m_modelRelationshipInfo;
            }
        }
    }
}
