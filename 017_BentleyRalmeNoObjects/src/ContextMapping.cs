using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Mapping of context objects
    /// </summary>
    /// <remarks> 
    /// This is pair of two lists that are used when copying objects
    /// form the source context to the target context. 
    /// The lists can reference same object or be disjoint.
    /// </remarks>
    public class ContextMapping
    {
        /// <summary>
        /// Dictionary of object from source context to target context mapping
        /// </summary>
        private Dictionary<object, object> m_objectMap = new Dictionary<object, object>();

        /// <summary>
        /// Default public constructor
        /// </summary>
        public ContextMapping()
        {
        }

        /// <summary>
        /// Public constructor from another ContextMapping
        /// </summary>
        /// <param name="contextMappingIn"> ContextMapping </param>
        public ContextMapping(ContextMapping contextMappingIn)
        {
            // Copies only the pairs. The keys and values are the same object references as in the
            // original mapping.
            foreach (var keyPair in contextMappingIn.GetPairs())
            {
                Add(keyPair.Key, keyPair.Value);
            }
        }

        /// <summary>
        /// Map one object from the source context to the target context. 
        /// </summary>
        public void Add(object sourceContextObject, object newContextObject)
        {
            if (m_objectMap.ContainsKey(sourceContextObject))
            {
                throw new Exception("Object already in the list.");
            }

            m_objectMap.Add(sourceContextObject, newContextObject);
        }

        /// <summary>
        /// Returns the source to target object pairs
        /// </summary>
        internal IEnumerable<KeyValuePair<object, object>> GetPairs()
        {
            // Enumerates the live dictionary, so the mapping must not be changed while the pairs
            // are being iterated.
            foreach (var keyPair in m_objectMap)
            {
                yield return keyPair;
            }
        }

        /// <summary>
        /// Returns a list of source entities
        /// </summary>
        public IEnumerable GetSourceEntityList()
        {
            return m_objectMap.Keys;

        }
        /// <summary>
        /// Returns true if the source context objects contains input object
        /// </summary>
        public bool SourceContains(object obj)
        {
            return m_objectMap.ContainsKey(obj);
        }

        /// <summary>
        /// Returns a list of equivalent entities
        /// </summary>
        public IEnumerable GetEquivalentEntityList()
        {
            return m_objectMap.Values;
        }

        /// <summary>
        /// Returns the equivalent entity
        /// </summary>
        public object GetEquivalent(object sourceObject)
        {
            object equivalent;
            m_objectMap.TryGetValue(sourceObject, out equivalent);
            return equivalent;
        }
    }
}
