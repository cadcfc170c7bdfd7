using System.Collections;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Application;
using System;
using System.Xml.Linq;
using Bentley.DgnPlatformNET.Elements;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using Bentley.ECSystem3;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema.CustomAttribute;
using Bentley.ECObjects.XML;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// A named entity set holds <see cref="NamedEntity"/>s and <see cref="DependencyRelationship"/>s and a Dependency Tree.<br/>
    /// It can be: <br/>
    /// 1) Embedding The Entities (FeatureDefinition, TransitionType, ParcelDefinition, CrossSection, NetworkDefinition, ...), <br/>
    /// 2) Referencing Entities (Alignment, feature, ...).
    /// </summary>
    /// <see cref="NamedEntitySetReferencing"/>
    /// <seealso cref="NamedEntitySetEmbedding"/>
    public abstract class NamedEntitySetReferencing : NamedEntitySet { }

    /// <summary>
    /// Marker base for sets that own their entities, as opposed to NamedEntitySetReferencing.
    /// </summary>
    public abstract class NamedEntitySetEmbedding : NamedEntitySet { }

    /// <summary>
    /// A NamedEntity set holds <see cref="DependencyTreeObject"/>s using the "Dependency Rule".
    /// It can be: <br/>
    /// 1) Embedding The Entities (FeatureDefinition, TransitionType, ParcelDefinition, CrossSection, NetworkDefinition, ...), <br/>
    /// 2) Referencing Entities (Alignment, Feature, ...).
    /// </summary>
    /// <see cref="NamedEntitySetReferencing"/>
    /// <seealso cref="NamedEntitySetEmbedding"/>
    public abstract class NamedEntitySet : Entity, IEnumerable
    {
        protected NamedEntitySet()
        { }

        /// <summary>
        /// Get the amount of NamedEntity of given type exist in the NamedEntitySet.
        /// </summary>
        /// <typeparam name="TEntity">The type of required Named Entities.</typeparam>
        /// <returns>The count of the Named Entities of the type TEntity exists in this NamedEntitySet.</returns>
        public int GetCountOfType<TEntity>()
        {
            var count = 0;
            // Walks the whole set each call, so the cost grows with Count.
            foreach (var item in this)
            {
                if (typeof(TEntity).IsInstanceOfType(item))
                    ++count;
            }

            return count;
        }

        /// <summary>
        /// Get all the Named Entities of the type <typeparamref name="TEntity"/>.
        /// </summary>
        /// <typeparam name="TEntity">The type of required Named Entities.</typeparam>
        /// <returns>An IEnumerable holds all the Entities of type <typeparamref name="TEntity"/> exists in this NamedEntitySet.</returns>
        public System.Collections.Generic.IEnumerable<TEntity> GetEntitiesOfType<TEntity>()
        {
            // Lazy: members are filtered as the caller enumerates, so changes to the set during
            // enumeration affect the result.
            foreach (var item in this)
            {
                if (typeof(TEntity).IsInstanceOfType(item))
                    yield return (TEntity)item;
            }
        }

        /// <summary>
        /// Get the first name that's available (does not conflict with an already taken one)
        /// </summary>
        /// <param name="prefix"></param>
        /// <param name="suffix"></param>
        public string GetNextAvailableName(string prefix)
        {
            return GetNextAvailableName(prefix, null);
        }

        public string GetNextAvailableName(string prefix, string suffix)
        {
            return m_entityList.GetNextAvailableName(prefix, suffix);
        }

        public string GetUniqueName(string name)
        {
            return GetUniqueName(name, null);
        }

        public string GetIncrementalName(string rootName)
        {
            return m_entityList.GetIncrementalName(rootName);
        }
 
        public string GetUniqueName(string name, string suffix)
        {
            return m_entityList.GetUniqueName(name, suffix);
        }

        public bool ExistName(string name)
        {
            return m_entityList.ExistName(name);
        }

        /// <summary>
        /// The amount of the NamedEntity exists in the NamedEntitySet.
        /// </summary>
        public int Count
        {
            get
            {
                return m_entityList.Count;
            }
        }

        /// <summary>
        /// Get the Named Entity in the NamedEntitySet represented by given name.
        /// </summary>
        /// <param name="name">The name of the NamedEntity.</param>
        /// <returns>The <see cref="INamedEntity"/> represented by <paramref name="name"/>.</returns>
        public INamedEntity Get(string name)
        {
            return (INamedEntity)m_entityList.GetFromName(name);
        }

        /// <summary>
        /// Remove the Named Entity in the NamedEntitySet represented by given name.
        /// </summary>
        /// <param name="name">The name of the NamedEntity.</param>
        public void Remove(string name)
        {
            m_entityList.RemoveFromName(name);
        }

        /// <summary>
        /// Rename the NamedEntity in the NamedEntitySet represented by given name to a new name.
        /// </summary>
        /// <param name="oldName">The old name of the NamedEntity.</param>
        /// <param name="newName">The new name of the NamedEntity.</param>
        public void Rename(string oldName, string newName)
        {
            // The new name is made unique first, so it may differ from newName when that name is
            // already taken.
            newName = m_entityList.GetUniqueName(newName);
            m_entityList.Rename(oldName, newName);
        }

        public string GetNameFromObject(object o)
        {
            return m_entityList.GetNameFromObject(o);
        }

        /// <summary>
        /// The indexer of the set.
        /// </summary>
        /// <param name="index">the index.</param>
        /// <returns>the i'th object in the collection.</returns>
        public INamedEntity this[int index]
        {
            get
            {
                // Returns null when the item at index is not an INamedEntity.
                return m_entityList[index] as INamedEntity;
            }
        }

        /// <summary>
        /// Creates the entity through the factory and adds it under a unique name that carries the
        /// factory suffix.
        /// </summary>
        protected INamedEntity Add(string name, INamedEntityFactory namedEntityFactory)
        {
            //Hack to remove the suffix otherwise will add another suffix.
            if (!String.IsNullOrEmpty(namedEntityFactory.Suffix) && name.EndsWith(namedEntityFactory.Suffix))
            {
                name = name.Remove(name.Length - namedEntityFactory.Suffix.Length);
            }

            name = GetUniqueName(name, namedEntityFactory.Suffix);
            INamedEntity namedEntity = namedEntityFactory.CreateEntity();

            // A factory that returns null adds nothing, and null is returned to the caller.
            if (namedEntity != null)
                AddEntityInternal(name, namedEntity as NamedEntity);

            return namedEntity;
        }

        protected INamedEntity Add(string name, NamedEntity namedEntity)
        {
            // The name is made unique before adding, so the caller's name may be changed.
            name = GetUniqueName(name);
            AddEntityInternal(name, namedEntity);

            return namedEntity;
        }

        private void AddEntityInternal(string name, NamedEntity namedEntity)
        {
            // Avoid duplicate in set
            // may happen if the name is created (GetUniqueName)
            // By two different process at the same time
            if (m_entityList.ExistName(name))
                return;

            //If the named entity already has a name and in the set, rename it.
            var oldName = m_entityList.GetNameFromObject(namedEntity);
            // An entity already in the set is renamed rather than added twice.
            if (null != oldName) 
            {
                m_entityList.Rename(oldName, name);
                return;
            }

            // Or just add it:
            m_entityList.Add(namedEntity, name);
        }

        internal Objects.INamedList Entities
        {
            get { return m_entityList; }
            set { m_entityList = value; }
        }

        /// <summary>
        /// The set Iterator
        /// </summary>
        /// <returns>An iterator</returns>
        public IEnumerator GetEnumerator()
        {
            return Entities.GetEnumerator();
        }

        /// <summary>
        /// Starts as an empty ArrayNamedList; the internal Entities setter can replace it.
        /// </summary>
        private Objects.INamedList m_entityList = new Objects.ArrayNamedList();
    }
}
