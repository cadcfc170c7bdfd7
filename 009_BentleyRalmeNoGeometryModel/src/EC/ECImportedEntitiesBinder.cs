/*
 * Registers the ImportedEntities schema class under the base entity class and connects its one
 * multi-valued relationship to a list property. On its first read, Class creates the class with
 * ImportedEntities.Create as the factory and installs the list delegates. Both delegates act only
 * when the relationship is ImportedEntities__ImportedEntity in the forward direction, so the list
 * is reached from the ImportedEntities side.
 */
using System.Collections;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// The class is internal, so this binder is used only from within its own assembly.
    /// </summary>
    internal class ECImportedEntitiesBinder
        {
        #region STATIC

        private const string CLASS_ImportedEntities = "ImportedEntities"; // EC 

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is configured only on the first read; later reads return the cached
                // instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<ImportedEntities>(CLASS_ImportedEntities, ECClassBinder<ECEntityBinder>.Class, ImportedEntities.Create);                    
                    
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);                    
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Returns ImportedEntitiesList only when both the name and the forward direction match.
        /// Every other case, including the backward direction, returns null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
            {
            IList rslt = null;
            if (relation.RelationshipClass.Name == "ImportedEntities__ImportedEntity")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    return ((ImportedEntities)instance).ImportedEntitiesList;
                    }
                }
            return rslt;
            }

        /// <summary>
        /// Assigns the list under the same name and forward-direction test as GetObjectList;
        /// otherwise it does nothing.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
            {
            if (relation.RelationshipClass.Name == "ImportedEntities__ImportedEntity")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((ImportedEntities)instance).ImportedEntitiesList = list;
                    }
                }
            }

        #endregion
        }
    }
