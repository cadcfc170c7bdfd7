/*
 * A set-like collection that stores each item as both key and value in an inner dictionary.
 * Membership, removal and enumeration all go through the dictionary's keys. Every member is an
 * explicit interface implementation, so it is reachable only through an ICollection or IEnumerable
 * reference.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;


namespace Bentley.RalmeNo.Objects
    {
    // This 'looks' like a Collection<T>, but it can't use one because its implementation
    // uses a Dictionary.
    [DebuggerDisplay("Count = {Count}")]
    public class KeyedCollection<TKeyValue> : ICollection<TKeyValue>
        {
        /// <summary>
        /// Key and value are always the same item, and only the keys are ever read back.
        /// </summary>
        private IDictionary<TKeyValue, TKeyValue> m_innerDictionary = new ChunkyDictionary<TKeyValue, TKeyValue>();

        #region ICollection<TKeyValue> Members

        void ICollection<TKeyValue>.Add(TKeyValue item)
            {
            // Adding a duplicate item behaves however the inner dictionary's Add behaves.
            m_innerDictionary.Add(item, item);
            }

        void ICollection<TKeyValue>.Clear()
            {
            m_innerDictionary.Clear();
            }

        bool ICollection<TKeyValue>.Contains(TKeyValue item)
            {
            return m_innerDictionary.ContainsKey(item);
            }

        void ICollection<TKeyValue>.CopyTo(TKeyValue[] array, int arrayIndex)
            {
            if (null == array)
                throw new ArgumentNullException();
            if (arrayIndex < 0)
                throw new ArgumentOutOfRangeException();
            if (1 < array.Rank)
                throw new ArgumentException();
            // A start index at or past the end of the array copies nothing instead of throwing.
            if (arrayIndex >= array.Length)
                return;

            // Only the items that fit are copied, instead of rejecting a short array, and the long
            // sum keeps a large arrayIndex from overflowing. With an array length of 5, an
            // arrayIndex of 3 and 4 items, stopIndex is 5 and two items are copied.
            int stopIndex = (int)Math.Min(array.Length, (long)arrayIndex + m_innerDictionary.Count);
            int targetIndex = arrayIndex;
            foreach (TKeyValue kv in m_innerDictionary.Keys)
                {
                if (targetIndex == stopIndex)
                    break;

                array.SetValue(kv, targetIndex++);
                }
            }

        int ICollection<TKeyValue>.Count
            {
            get
                {
                return m_innerDictionary.Count;
                }
            }

        bool ICollection<TKeyValue>.IsReadOnly
            {
            get
                {
                return m_innerDictionary.IsReadOnly;
                }
            }

        bool ICollection<TKeyValue>.Remove(TKeyValue item)
            {
            return m_innerDictionary.Remove(item);
            }

        #endregion

        #region IEnumerable<TKeyValue> Members

        IEnumerator<TKeyValue> IEnumerable<TKeyValue>.GetEnumerator()
            {
            // Items are returned in the inner dictionary's key order.
            return m_innerDictionary.Keys.GetEnumerator();
            }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
            {
            return ((IEnumerable<TKeyValue>)this).GetEnumerator();
            }

        #endregion
        }
    }
