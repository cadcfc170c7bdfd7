/*
 * Keeps objects in a ChunkyDictionary keyed by ObjectKey and exposes Add and Remove to callers. It
 * implements the enumeration and count members of ObjectSet over that dictionary: plain
 * enumeration yields the stored objects, and the pair enumeration yields each key together with
 * its object.
 */
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Represents an abstract lazy-loaded collection of objects in the ObjectSpace.
    /// </summary>
    internal class ObjectSetInternal : ObjectSet
    {
        #region Fields
        IDictionary<ObjectKey, object> m_innerDictionary;
        #endregion  

        #region CTOR
        public ObjectSetInternal()
        {
            m_innerDictionary = new ChunkyDictionary<ObjectKey, object>();
        }

        public void Add(ObjectKey objectKey, object obj)
        {
            m_innerDictionary.Add(objectKey, obj);
        }

        public void Remove(ObjectKey objectKey)
        {
            // Removing an absent key is ignored, since the result of Remove is not checked.
            m_innerDictionary.Remove(objectKey);
        }

        #endregion  
        #region Abstract Methods Implementation

        protected override IEnumerator<object> GetEnumeratorInternal()
        {
            return m_innerDictionary.Values.GetEnumerator();
        }
        #endregion  

        protected override IEnumerable<KeyValuePair<ObjectKey, object>> GetObjectKeyObjectInstancePairsInternal()
        {
            // The iterator runs lazily, so pairs are read from the dictionary when the caller
            // enumerates, not when this method is called.
            foreach (KeyValuePair<ObjectKey, object> pair in m_innerDictionary)
            {
                yield return pair;
            }
        }

        /// <summary>
        /// Gets the number of objects held in the set
        /// </summary>
        public override int Count
        {
            get
            {
                return m_innerDictionary.Count;
            }
        }

        public bool ContainsKey(ObjectKey key)
        {
            return m_innerDictionary.ContainsKey(key);
        }
    }
}
