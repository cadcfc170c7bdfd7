namespace Bentley.RalmeNo.Objects
{
    using System;
    using System.Collections;
    using System.Collections.Generic;

    /// <summary>
    /// Object Key Collection Class
    /// </summary>
    public class ObjectKeyCollection : IObjectKeyCollection
    {
        private int m_count;
        private IEnumerable<ObjectKey> m_innerEnumerable;

        /// <summary>
        /// Accepts array of Model Objects
        /// </summary>
        /// <param name="array">Array of type Model Object</param>
        public ObjectKeyCollection(ObjectKey[] array)
        {
            // The count is captured once. Later changes to the collection are not reflected in
            // Count but are seen when enumerating.
            m_count = array.Length;
            m_innerEnumerable = array;
        }

        /// <summary>
        /// Accepts collection of multiple types Model Objects
        /// </summary>
        /// <param name="collection">Collection of ModelObjects</param>
        public ObjectKeyCollection(ICollection<ObjectKey> collection)
        {
            m_count = collection.Count;
            m_innerEnumerable = collection;
        }

        /// <summary>
        /// Count
        /// </summary>
        int IObjectKeyCollection.Count
        {
            get { return m_count; }
        }

        /// <summary>
        /// Enumerate type
        /// </summary>
        /// <returns>Enumerator of type ObjectKey</returns>
        IEnumerator<ObjectKey> IEnumerable<ObjectKey>.GetEnumerator()
        {
            return m_innerEnumerable.GetEnumerator();
        }

        /// <summary>
        /// Enumerator Class
        /// </summary>
        /// <returns>Returns Object Enumerator</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_innerEnumerable.GetEnumerator();
        }
    }
}
