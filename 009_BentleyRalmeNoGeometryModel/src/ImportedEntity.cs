using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley
{
  namespace RalmeNo
  {
    namespace GeometryModel
    {
      public class ImportedEntities : Entity
      {
        #region Private Variables
        /// <summary>
        /// This is a lookup cache over m_importList. It is built on first use and thrown away
        /// whenever the list is replaced.
        /// </summary>
        private Dictionary<ImportedEntity, ImportedEntity> m_importListDictionary;
        private IList m_importList = new ArrayList();
        #endregion

        #region Constructors
        protected ImportedEntities()
        {
          // Create only providing the key
        }
        internal static ImportedEntities Create()
        {
          return new ImportedEntities();
        }
        #endregion

        #region Properties
        private Dictionary<ImportedEntity, ImportedEntity> Dictionary
        {
          get
          {
            if (m_importListDictionary == null)
            {
              m_importListDictionary =
                   new System.Collections.Generic.Dictionary<ImportedEntity, ImportedEntity>();

              foreach (ImportedEntity ie in m_importList)
              {
                // Entries that are equal by type, name, application and parent are kept only once
                // in the cache. The list can still hold all of them.
                if (!m_importListDictionary.ContainsKey(ie))
                {
                  m_importListDictionary.Add(ie, ie);
                }
              }
            }
            return m_importListDictionary;

          }
        }

        #endregion

        #region DataAccessors

        /// <summary>
        /// The number of entities imported.
        /// </summary>
        public int ImportedEntitiesCount
        {
          get { return m_importList.Count; }
        }

        internal IList ImportedEntitiesList
        {
          get { return m_importList; }
          set
          {
            //Invalidate the dictionary
            m_importList = value;
            // The cache is cleared so that the next lookup rebuilds it from the new list.
            m_importListDictionary = null;
          }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Removes a passed entity from the imported entities collection
        /// </summary>
        public  void RemoveImportedEntity(ImportedEntity importedEntity)
        {
          m_importList.Remove(importedEntity);

          //If the dictionary exists then we have to maintain it too
          if (null != m_importListDictionary)
          {
            // Removal uses ImportedEntity equality, so any equal entry is removed, not only this
            // exact instance.
            if (m_importList.Contains(importedEntity))
              m_importListDictionary = null;
            else
              m_importListDictionary.Remove(importedEntity);
          }
        }

        /// <summary>
        /// Adds an entity to the imported entities collection
        /// </summary>
        public  int AddImportedEntity(ImportedEntity importedEntity)
        {
          m_importList.Add(importedEntity);

          //If the dictionary exists then we have to maintain it too
          if (null != m_importListDictionary)
          {
            // Once the cache exists, an entry equal to one already cached is kept only in the
            // list, as when the cache is built.
            if (!m_importListDictionary.ContainsKey(importedEntity))
              m_importListDictionary.Add(importedEntity, importedEntity);
          }

          // The returned value is the new item's index in the list.
          return (m_importList.Count - 1);
        }

        /// <summary>
        /// Adds an entity to the imported entities collection.
        /// </summary>
        public int AddImportedEntity(string applicationIdentifierName,
            string entityname, // Entity Name
            string hParentName,          // Horiz Parent Entity Name
            int entityType, Entity entity)// Entity Type
        {
          ImportedEntity newImportedEntity =
              new ImportedEntity(applicationIdentifierName, entityname, hParentName, entityType, entity);

          m_importList.Add(newImportedEntity);

          //If the dictionary exists then we have to maintain it too
          if (null != m_importListDictionary)
          {
            if (!m_importListDictionary.ContainsKey(newImportedEntity))
              m_importListDictionary.Add(newImportedEntity, newImportedEntity);
          }
          return m_importList.Count - 1;
        }

        #region "imported entity look-up functions"
        /// <summary>
        /// Tests if the elements have been imported.
        /// </summary>
        public bool ImportedEntityExists(ImportedEntity importedEntity)
        {
          return Dictionary.ContainsKey(importedEntity);
        }

        /// <summary>
        /// Returns the imported entity.
        /// </summary>
        public ImportedEntity GetImportedEntity(string applicationIdentifierName,
            string entityname,
            string hParentName,
            int entityType)
        {
          // A key object is built with a null entity. Equality ignores the referenced entity, so
          // this is enough to find the stored entry.
          ImportedEntity tmp = new ImportedEntity(applicationIdentifierName, entityname, hParentName, entityType, null);
          ImportedEntity value = null;

          Dictionary.TryGetValue(tmp, out value);

          return value;
        }

        public ImportedEntity GetImportedEntity(Entity entity)
        {
          // This is a linear scan that matches by reference on the held entity, not by the
          // name-based equality.
          foreach (ImportedEntity tmp in m_importList)
          {
            Entity tmpEntity = tmp.EntityHolder.ObjectReference as Entity;

            if (tmpEntity != null && tmpEntity == entity)
            {
              return tmp;
            }
          }

          return null;
        }

        #endregion
        #endregion

      }

      ///<summary>
      ///This class holds all information about an imported entity in the Geometry Model.
      ///Information such as the external name of the entity, the name of its horizontal parent
      ///and the identifying name and key of the external application.
      ///</summary>
      public sealed class ImportedEntity : Entity
      {
        #region Constructors
        private ImportedEntity()
            : base()
        {
          // Create only providing the key
        }
        internal static ImportedEntity Create()
        {
          return new ImportedEntity();
        }
        #endregion

        #region dataAccessors
        public string Name
        {
          get { return m_name; }
          set { m_name = value; }
        }

        public string HorzParentName
        {
          get { return m_horzParent; }
          set { m_horzParent = value; }
        }
        public string ApplicationIdentifyingName
        {
          get { return m_applicationKey; }
          set { m_applicationKey = value; }
        }

        public int Type
        {
          get { return m_type; }
          set { m_type = value; }
        }

        public Entity ReferenceEntity
        {
          get { return this.EntityHolder.ObjectReference as Entity; }
        }

        internal IObjectHolder EntityHolder
        {
          get { return m_entityHolder; }
          set { m_entityHolder = value; }
        }
        #endregion

        #region Private Variables
        private string m_applicationKey;
        private string m_name;
        private int m_type;
        /// <summary>
        /// The parent starts out empty, and the constructor keeps it that way when the parent name
        /// passed in is null.
        /// </summary>
        private string m_horzParent = "";
        IObjectHolder m_entityHolder = new ObjectHolder();
        #endregion

        #region publicMethods

        /// <summary>
        /// Creates the object.
        /// </summary>
        public ImportedEntity(string applicationIdentifierName,
                               string entityname, // Entity Name
                               string horzEntityname, // Horiz Parent Entity Name
                               int    entityType,     // Entity Type
                               Entity entity)
        {
          m_entityHolder.ObjectReference = entity;
          m_applicationKey = applicationIdentifierName;
          m_type = entityType;
          m_name = entityname;
          if (horzEntityname != null)
            m_horzParent = horzEntityname;
        }
        #endregion

        #region Overrides

        public override int GetHashCode()
        {
          // The hash folds the fields in order type, name, application key, parent, multiplying by
          // 7 at each step. For example, type 2 gives (91 + 2) * 7 = 651 before the name term is
          // added. The referenced entity is not part of the hash.
          return (((unchecked(13 * 7) + m_type.GetHashCode()) * 7 +
                        (null != m_name ? m_name.GetHashCode() : 0)) * 7 +
                        (null != m_applicationKey ? m_applicationKey.GetHashCode() : 0)) * 7 +
                        (null != m_horzParent ? m_horzParent.GetHashCode() : 0);
        }

        public override bool Equals(object obj)
        {
          //nulls are unequal
          ImportedEntity crt = obj as ImportedEntity;
          if (null == crt)
          {
            return false;
          }

          //Two entities are equal if they have the same type, same name, same parent name
          //same application key
          if (crt.m_type != m_type)
          {
            return false;
          }
          if (!string.Equals(crt.m_name, m_name, System.StringComparison.Ordinal))
          {
            return false;
          }
          if (!string.Equals(crt.m_applicationKey, m_applicationKey, System.StringComparison.Ordinal))
          {
            return false;
          }
          // A null parent and an empty parent compare as equal. Any other parent must match
          // exactly, by ordinal comparison.
          if (string.IsNullOrEmpty(crt.m_horzParent) ? !string.IsNullOrEmpty(m_horzParent) : !crt.m_horzParent.Equals(m_horzParent, System.StringComparison.Ordinal))
          {
            return false;
          }

          return true;
        }

        /// <summary>
        /// An entry with no referenced entity is logged as an error, even though equality and
        /// lookups work without one.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
          base.CheckIntegrity(report);

          if (!m_entityHolder.IsReferenceDefined)
          {
            report.AddLog(true, this, "ImportedEntity has no Related Entity.");
          }
        }
        #endregion
      }
    }
  }
}
