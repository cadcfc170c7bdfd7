using System;
using System.Collections;
using System.Collections.Specialized;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Typed wrapper over the non-generic ordered dictionary; TValue must be a reference type so a
    /// missing key can be reported as null.
    /// </summary>
    public class OrderedDictionary<TKey, TValue> : OrderedDictionary
        where TValue : class
    {
        /// <summary>
        /// Creates a OrderedDictionary
        /// </summary>
        public OrderedDictionary()
            : base()
        {
        }

        /// <summary>
        /// Creates a OrderedDictionary
        /// </summary>
        /// <param name="comparer">Enum Comparer</param>
        public OrderedDictionary(IEqualityComparer comparer)
            : base(comparer)
        {
        }

        /// <summary>
        /// ContainsKey
        /// </summary>
        /// <param name="key">key</param>
        /// <returns>true if Key exist</returns>
        public bool ContainsKey(TKey key)
        {
            return Contains(key);
        }

        /// <summary>
        /// TryGetValue
        /// </summary>
        /// <param name="key">key</param>
        /// <param name="value">value</param>
        /// <returns>true if success</returns>
        public bool TryGetValue(TKey key, out TValue value)
        {
            // The indexer returns null for a missing key, so a stored null value also makes this
            // return false.
            value = (TValue)(this[key]);

            if (value == null)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Inde Of a Key
        /// </summary>
        /// <param name="key">key</param>
        /// <returns>Index value</returns>
        public int IndexOfKey(TKey key)
        {
            // Linear scan in insertion order; a null key in the collection would throw on Equals.
            int index = 0;

            foreach (TKey keyValue in Keys)
            {
                if (keyValue.Equals(key) == true)
                {
                    return index;
                }
                index++;
            }

            return -1;
        }

        /// <summary>
        /// Index of a Value
        /// </summary>
        /// <param name="value">value</param>
        /// <returns>Index value</returns>
        public int IndexOfValue(TValue value)
        {
            int index = 0;

            foreach (object valueObject in Values)
            {
                // A null stored value throws here; the first match wins when values repeat.
                if (((TValue)valueObject).Equals(value))
                {
                    return index;
                }
                index++;
            }

            return -1;
        }
    }
}
