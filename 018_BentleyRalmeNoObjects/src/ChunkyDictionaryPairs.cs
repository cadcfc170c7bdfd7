using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects {
    /// <summary>
    /// The pair members of ChunkyDictionary's ICollection implementation: a pair is held when its key is and maps to an
    /// equal value; pairs are copied in enumeration order.
    /// </summary>
    public partial class ChunkyDictionary<TKey, TValue> {
        /// <summary>
        /// Tells whether the dictionary holds the key with an equal value.
        /// </summary>
        /// <param name="item">The pair to look for.</param>
        public Boolean Contains(KeyValuePair<TKey, TValue> item) {
            TValue value;
            return TryGetValue(item.Key, out value) && EqualityComparer<TValue>.Default.Equals(value, item.Value);
        }

        /// <summary>
        /// Copies the pairs of this dictionary to an array.
        /// </summary>
        /// <param name="array">The destination array.</param>
        /// <param name="arrayIndex">The index in the destination array at which storing begins.</param>
        public void CopyTo(KeyValuePair<TKey, TValue>[] array, Int32 arrayIndex) {
            CopyTo((System.Array)array, arrayIndex);
        }
    }
}
