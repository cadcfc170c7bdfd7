using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Collection of <see cref="Bentley.RalmeNo.Objects.ObjectKey"/> and associated instance.
    /// </summary>
    public abstract class ObjectSet : IEnumerable<object>
    {
        /// <summary>
        /// Gets the count.
        /// </summary>
        public abstract int Count { get; }

        /// <summary>
        /// Returns the enumerator.
        /// </summary>
        /// <returns></returns>
        protected abstract IEnumerator<object> GetEnumeratorInternal ();

        /// <summary>
        /// Gets the enumerator.
        /// </summary>
        /// <returns></returns>
        public IEnumerator<object> GetEnumerator ()
        {
            // Both enumerator entry points delegate to GetEnumeratorInternal so generic and
            // non-generic enumeration yield the same items.
            return GetEnumeratorInternal ();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumeratorInternal();
        }

        /// <summary>
        /// Returns a collection of <see cref="System.Collections.Generic.KeyValuePair{T1,T2}"/>.
        /// </summary>
        /// <returns></returns>
        protected virtual IEnumerable<KeyValuePair<ObjectKey, object>> GetObjectKeyObjectInstancePairsInternal()
        {
            // Default yields an empty sequence; subclasses that hold keys must override to expose
            // key and instance pairs.
            yield break;
        }

        /// <summary>
        /// Returns a collection of <see cref="System.Collections.Generic.KeyValuePair{T1,T2}"/>.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<KeyValuePair<ObjectKey, object>> GetObjectKeyObjectInstancePairs()
        {
            return GetObjectKeyObjectInstancePairsInternal ();
        }

        /// <summary>
        /// Gets a value indicating whether this instance is empty.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is empty; otherwise, <c>false</c>.
        /// </value>
        public bool IsEmpty
        {
            get
            {
                // Relies on the subclass Count; an implementation with a costly Count makes this
                // equally costly.
                return Count == 0;
            }
        }
    }
}
