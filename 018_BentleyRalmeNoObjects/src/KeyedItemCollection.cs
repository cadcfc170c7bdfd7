using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// A dictionary that contains both values and keys is basically a list made up of
    /// KeyValuePair objects.  The KeyedItemCollection is equivalent to the C++ KeyedCollection
    /// object.
    /// The basic difference between this class and a dictionary is that once the key
    /// is contained in the "item" to be inserted into the collection the key need not
    /// be provided as a separate argument.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay ("Count = {Count}")]
    public abstract class KeyedItemCollection<TKey, TItem> : 
        ChunkyCollection <TItem>
        {
        #region member variables
        private IDictionary<TKey, TItem> m_innerDictionary;
        private IEqualityComparer<TKey> m_comparer;
        private UInt16 m_threshold;
        #endregion

        /// <summary>
        /// Determine the key for the specified item.
        /// This function needs to be overloaded in concrete implementations of 
        /// KeyedItemCollection.
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        protected abstract TKey GetKeyForItem (TItem item);

        /// <summary>
        /// Protected constructor for a KeyedItemCollection allows the construction
        /// of a KeyedItemCollection with a user-specified Comparer.
        /// <para>
        /// This constructor is the same as the last constructor but with no threshold and an assumed an expected collection size of 8.
        /// This implies that a dictionary of all items will be created from the start.
        /// </para>
        /// </summary>
        /// <param name="comparer">
        /// The comparer to use when comparing keys for equality 
        /// or null to use the default comparer EqualityComparer<T>.Default.
        /// </param>
        protected KeyedItemCollection (IEqualityComparer<TKey> comparer) :
                this (comparer, 0, 8)
            {
            }

        /// <summary>
        /// Protected constructor for a KeyedItemCollection allows the construction
        /// of a KeyedItemCollection with the default comparer.
        /// <para>
        /// This constructor is the same as the next constructor but with no threshold and an assumed an expected collection size of 8.
        /// This implies that a dictionary of all items will be created from the start.
        /// </para>
        /// </summary>
        protected KeyedItemCollection () :
            this (null, 0, 8)
            {
            }

        /// <summary>
        /// Protected constructor for a KeyedItemCollection allows the construction
        /// of a KeyedItemCollection with the default comparer and a specified threshold to retain a Dictionary.
        /// <para>
        /// This constructor is the same as the next constructor but with an assumed an expected collection size of 8.
        /// </para>
        /// </summary>
        /// <param name="dictionaryCreationThreshold">
        /// The threshold over which a Dictionary will be created and the 
        /// collection of items will be internally stored using the dictionary.
        /// </param>
        protected KeyedItemCollection (int dictionaryCreationThreshold) :
            this (null, dictionaryCreationThreshold, 8)
            {
            }

        /// <summary>
        /// Protected constructor for a KeyedItemCollection allows the construction
        /// of a KeyedItemCollection with a user-specified Comparer, a specified threshold to retain a Dictionary,
        /// and a specified expected size of the collection.
        /// <para>
        /// The default comparer will be used if Comparer is null.  If the threshold is greater than 0 a dictionary will 
        /// not be created until the collection size grows to that size.  This implies that a keyed dictionary must not be maintained for a
        /// collection that only grows to "threshold" size and that simply holds a collection of items.  When the number of elements grows beyond
        /// the threshold, e.g. size + 1, then the dictionary will be created. 
        /// </para>
        /// </summary>
        /// <param name="comparer">
        /// The comparer to use when comparing keys for equality 
        /// or null to use the default comparer EqualityComparer<T>.Default.
        /// </param>
        /// <param name="dictionaryCreationThreshold">
        /// The threshold over which a Dictionary will be created and the 
        /// collection of items will be internally stored using the dictionary.
        /// </param>
        /// <param name="expectedSize">
        /// The expected size of the collection.  This optimizes the creation of the dictionary if it 
        /// has already been created from the start.
        /// </param>
        protected KeyedItemCollection (IEqualityComparer<TKey> comparer, int dictionaryCreationThreshold, int expectedSize)
            {
            // A null comparer is kept as null. SameKey then falls back to the key's own Equals.
            m_comparer = comparer;
            m_threshold = (UInt16)dictionaryCreationThreshold;
            
            // With a threshold of zero or less, the dictionary exists from the start, sized by
            // expectedSize. With a positive threshold, the collection is list-only until it grows
            // past that threshold.
            if (dictionaryCreationThreshold > 0)
                {
                m_innerDictionary = null;
                }
            else
                {
                m_innerDictionary = new ChunkyDictionary<TKey, TItem>(expectedSize, m_comparer);
                }
            }

        /// <summary>
        /// Get the comparer that is being used by the collection.
        /// </summary>
        public IEqualityComparer<TKey> Comparer
            {
            get
                {
                return m_comparer;
                }
            }

        /// <summary>
        /// This retrieves the inner dictionary that is currently being used. This could be null
        /// if a dictionary has not yet been created (if, for example, a threshold was specified and the
        /// threshold has not yet been exceeded).
        /// </summary>
        protected IDictionary<TKey, TItem> Dictionary
            {
            get
                {
                return m_innerDictionary;
                }
            }

        /// <summary>
        /// gets the item with the specified key
        /// </summary>
        /// <param name="key">the key of the item to get</param>
        /// <returns>the item with the specified key, or default(TItem) if no item with the specified key is found</returns>
        public TItem this [TKey key]
            {
            get
                {
                // With a dictionary, lookup goes through it. Without one, it is a linear scan that
                // yields default(TItem) for a missing key.
                if (m_innerDictionary != null)
                    {
                    TItem found;
                    m_innerDictionary.TryGetValue(key, out found);
                    return found;
                    }

                foreach (TItem item in this)
                    {
                    if (SameKey(key, GetKeyForItem (item)))
                        return item;
                    }
                return default(TItem);
                }
            }

        /// <summary>
        /// Replace the key of a stored item with a new key value.
        /// </summary>
        /// <param name="item">The item to have its key value changed.</param>
        /// <param name="newKey">The new key value for the item.</param>
        protected void ChangeItemKey (TItem item, TKey newKey)
            {
            if (m_innerDictionary == null)
                return;

            // Call this before the item's own key changes, because the old key is read from the
            // item to find its entry. Without a dictionary nothing is stored by key, so there is
            // nothing to update.
            m_innerDictionary.Remove (GetKeyForItem (item));
            m_innerDictionary.Add (newKey, item);
            }

        /// <summary>
        /// Clears all elements from the collection.
        /// </summary>
        protected override void ClearItems()
            {
            // The dictionary is cleared, not discarded, so a collection that once passed the
            // threshold keeps keying through the dictionary.
            base.ClearItems();
            if (m_innerDictionary != null)
                m_innerDictionary.Clear();
            }

        /// <summary>
        /// Determine if the collection contains the specified key.
        /// </summary>
        /// <param name="key">The key for which to search.</param>
        /// <returns>True if the key is in the collection.</returns>
        public bool Contains (TKey key)
            {
            if (m_innerDictionary != null)
                return m_innerDictionary.ContainsKey(key);
            else
                {
                foreach (TItem item in this)
                    {
                    if (SameKey(key, GetKeyForItem (item)))
                        return true;
                    }
                return false;
                }
            }

        /// <summary>
        /// Inserts an item into the collection at the given index
        /// </summary>
        /// <param name="index">The index at which to insert the item.</param>
        /// <param name="item">The item to insert.</param>
        protected override void InsertItem(int index, TItem item)
            {
            // The dictionary is built just before the item that takes the count past the
            // threshold. For example, with threshold 3 the first three adds stay list-only; the
            // fourth sees Count == 3, indexes the three existing items, and is then added below.
            // Once created, the dictionary is never dropped.
            if (Count == m_threshold && m_innerDictionary == null)
                {
                m_innerDictionary = new ChunkyDictionary<TKey, TItem>(m_comparer);
                foreach (TItem kvp in this)
                    m_innerDictionary.Add(GetKeyForItem(kvp), kvp);
                }

            base.InsertItem(index, item);
            if (m_innerDictionary != null)
                m_innerDictionary.Add(GetKeyForItem(item), item);
            }

        /// <summary>
        /// Determines if two keys are actually the same.
        /// </summary>
        /// <param name="key1">The first key to compare.</param>
        /// <param name="key2">The second key to compare.</param>
        /// <returns>True if the keys are considered to be equal.</returns>
        private bool SameKey (TKey key1, TKey key2)
            {
            // Keys are compared with the comparer when one was given, otherwise with the first
            // key's Equals.
            if (m_comparer != null)
                {
                return m_comparer.Equals(key1, key2);
                }
            return key1.Equals(key2);
            }

        /// <summary>
        /// Deletes the element with the specified key.
        /// </summary>
        /// <param name="key">The key of the item to remove.</param>
        /// <returns>True if the item was removed.</returns>
        public bool Remove(TKey key)
            {
            if (m_innerDictionary != null)
                {
                TItem item;
                if (m_innerDictionary.TryGetValue(key, out item))
                    {
                    // Removing by item goes through IndexOf and RemoveItem, which also removes the
                    // key from the dictionary.
                    return Remove(item);
                    }
                }
            else
                {
                foreach (TItem item in this)
                    {
                    if (SameKey(GetKeyForItem(item), key))
                        {
                        // Returns at once, so the enumeration does not continue over the list it
                        // just changed.
                        return Remove(item);
                        }
                    }
                }
            return false;
            }

        /// <summary>
        /// Removes the element at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the item to be removed.</param>
        protected override void RemoveItem(int index)
            {
            // The key is read from the item still at index, so this must happen before
            // base.RemoveItem shifts the list.
            if (m_innerDictionary != null)
                m_innerDictionary.Remove(GetKeyForItem(this[index]));
            base.RemoveItem(index);
            }

        /// <summary>
        /// Replaces the element at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the item to replace.</param>
        /// <param name="item">The object that will replace the indicated item.</param>
        protected override void SetItem(int index, TItem item)
            {
            // Follows the same order as RemoveItem: drop the old item's key while it is still at
            // index, replace the item, then index the new one.
            if (m_innerDictionary != null)
                m_innerDictionary.Remove(GetKeyForItem(this[index]));
            base.SetItem(index, item);
            if (m_innerDictionary != null)
                m_innerDictionary.Add(GetKeyForItem(item), item);
            }

        /// <summary>
        /// Returns a collection containing the keys of the collection.
        /// </summary>
        public IEnumerable<TKey> Keys
            {
            get
                {
                // Evaluated lazily. Keys are read from the items during enumeration, not when the
                // property is read, and they follow list order.
                using (IEnumerator<TItem> iter = this.GetEnumerator())
                    {
                    while (iter.MoveNext())
                        {
                        TItem item = iter.Current;
                        yield return GetKeyForItem(item);
                        }
                    }
                }
            }    
        }
    }
