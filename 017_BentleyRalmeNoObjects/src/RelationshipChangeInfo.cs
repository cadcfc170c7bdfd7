using System;

using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;

using Lw = Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects.Engine;

#pragma warning disable CS1591

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Describes a change to a relationship of an object.
    /// </summary>
    public class RelationshipChangeInfo
    {
        #region Class Members

        private ObjectKey                   m_targetKey;
        private bool                        m_targetIsDeleted;
        private ChangeSetElementState        m_action;
        private ModelRelationshipInfo       m_relationshipInfo;
        private IObjectTracker              m_objectTracker;

        private bool                        m_isStructural;
        private string                      m_str;
        private ECObjects.Schema.DirectedRelationship   m_relation;
        private IECClass                    m_targetClass;

        #endregion Class Members

        #region Constructors

        /// <summary>
        /// Builds a change info with no associated relationship info, so ModelRelationshipInfo
        /// stays null.
        /// </summary>
        internal RelationshipChangeInfo ( IObjectTracker objectTracker, ObjectKey targetKey, ChangeSetElementState action, bool targetIsDeleted,
                                        ECObjects.Schema.DirectedRelationship relation, IECClass targetClass, bool isStructural )
            {
            m_objectTracker = objectTracker;
            m_targetKey = targetKey;
            m_targetClass = targetClass;
            m_action = action;
            m_targetIsDeleted = targetIsDeleted;
            m_relation = relation;
            m_isStructural = isStructural;
            }

        /// <summary>
        /// Constructing with associated relationship information.
        /// </summary>
        /// <param name="objectTracker"></param>
        /// <param name="targetKey"></param>
        /// <param name="action"></param>
        /// <param name="targetIsDeleted"></param>
        /// <param name="relationshipInfo"></param>
        /// <param name="relation"></param>
        /// <param name="targetClass"></param>
        /// <param name="isStructural"></param>
        internal RelationshipChangeInfo ( IObjectTracker objectTracker, ObjectKey targetKey, ChangeSetElementState action, 
            bool targetIsDeleted, ModelRelationshipInfo relationshipInfo, ECObjects.Schema.DirectedRelationship relation, IECClass targetClass,
            bool isStructural )
            {
            m_objectTracker = objectTracker;
            m_targetKey = targetKey;
            m_targetClass = targetClass;
            m_action = action;
            m_targetIsDeleted = targetIsDeleted;
            m_relation = relation;
            m_isStructural = isStructural;
            m_relationshipInfo = relationshipInfo;
            }

        #endregion

        #region Properties

        /// <summary>
        /// Get the relationship info if it is an associated relationship
        /// </summary>
        public ModelRelationshipInfo ModelRelationshipInfo
            {
            get { return m_relationshipInfo; }
            }

        internal ObjectKey TargetKey
            {
            get { return m_targetKey; }
            }

        /// <summary>
        /// Gets the target of the relationship or null if the target is not available.
        /// The target may be null if any of the following is true:
        /// 1. The relationship is deleted
        /// 2. The target class of the object does not have any ModelClasses associated with it
        /// </summary>
        public object TargetCLRObject
            {
            get
                {
                // With no key there is nothing to resolve, and the object is null.
                if (m_targetKey != null)
                    return m_objectTracker.GetObject( m_targetKey );
                return null;
                }
            }

        /// <summary>
        /// Classes type of the target object.
        /// </summary>
        public Type TargetType
            {
            get
                {
                // Tries the lightweight class directly first, and falls back to converting the
                // heavyweight class.
                ModelLightweightClass targetClass = this.m_targetClass as ModelLightweightClass;
                if ( null == targetClass )
                    {
                    targetClass = ModelLightweightClass.GetFromHeavyweight ( this.m_targetClass );
                    }
                // Gives null when neither route yields a model class.
                if ( null != targetClass )
                    return targetClass.CLRType;
                return null;
                }
            }

        /// <summary>
        /// Returns the relationship class.
        /// </summary>
        public IECRelationshipClass RelationClass
            {
            get { return m_relation.RelationshipClass; }
            }

        /// <summary>
        /// Returns the action that changed the relationship ("inserted", "modified", "deleted")
        /// </summary>
        public ChangeSetElementState Action
            {
            get { return m_action; }
            }

        /// <summary>
        /// Flags whether the target object is deleted through the relationship.
        /// </summary>
        public bool TargetIsDeleted
            {
            get { return m_targetIsDeleted; }
            }

        /// <summary>
        /// Returns true if the target node plays a structural role with the source node (e.g. the source node embeds the target node). Returns false if it is content-related.
        /// </summary>
        public bool IsStructural
            {
            get { return m_isStructural; }
            }

        #endregion Properties

        #region override

        public override bool Equals ( object obj )
            {
            if ( !( obj is RelationshipChangeInfo ) )
                return false;
            RelationshipChangeInfo other = (RelationshipChangeInfo) obj;
            // Equality ignores m_targetIsDeleted, m_isStructural and the target class, and two null
            // target keys count as equal.
            return object.Equals(m_targetKey, other.m_targetKey) &&
                m_action == other.m_action &&
                m_relation.RelationshipClass == other.m_relation.RelationshipClass &&
                m_relation.RelatedDirection == other.m_relation.RelatedDirection;
            }

        public int CompareTo ( RelationshipChangeInfo other )
            {
            // Orders first by action, then by target key text, then by direction, then by
            // relationship class name.
            if ( m_action != other.m_action )
                {
                if ( m_action < other.m_action )
                    return -1;
                return +1;
                }

            // The keys are compared as text, so the order follows the key string rather than any
            // numeric value; a null key sorts first.
            int result = string.Compare(m_targetKey?.ToString(), other.m_targetKey?.ToString());
            if ( result != 0 )
                return result;

            if ( m_relation.RelatedDirection != other.m_relation.RelatedDirection )
                {
                if ( m_relation.RelatedDirection < other.m_relation.RelatedDirection )
                    return -1;
                return +1;
                }

            result = m_relation.RelationshipClass.Name.CompareTo ( other.m_relation.RelationshipClass.Name );

            return result;
            }

        public override int GetHashCode ()
            {
            // Uses the same four fields as Equals so that equal instances always hash the same.
            return (m_targetKey != null ? m_targetKey.GetHashCode() : 0) ^ 
                m_action.GetHashCode() ^
                m_relation.RelationshipClass.GetHashCode() ^ 
                m_relation.RelatedDirection.GetHashCode();
            }

        public override string ToString ()
            {
            // The text is built once and then cached, so later changes to the referenced objects
            // do not show in it.
            if ( m_str == null )
                {
                // A missing target class or key prints as "Unknown" or as empty brackets, not as
                // an error.
                string className = m_targetClass != null ? m_targetClass.Name : "Unknown";

                string targetKeyStr = "";
                if ( m_targetKey != null )
                    {
                    targetKeyStr = m_targetKey.ToString();
                    }

                m_str = "[" + m_action.ToString() + "] [" + m_relation.RelationshipClass.Name + "] [" + m_relation.RelatedDirection.ToString() + "] [" + targetKeyStr + "] [" + className + "]";
                }

            return m_str;
            }

        #endregion

        }
}
