using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Bentley.RalmeNo.Objects {
    /// <summary>
    /// Represents a collection of keys and values split into small dictionaries to better utilise CLR memory chunks.
    /// </summary>
    /// <typeparam name="TKey"></typeparam>
    /// <typeparam name="TValue"></typeparam>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(ChunkyDictionaryProxy<,>))]
    public partial class ChunkyDictionary<TKey, TValue> : IDictionary<TKey, TValue>, System.Collections.IDictionary {
        /// <summary>
        /// The LargeDefaultCapacity constant defines a large initial total capacity that can be given in the constructor.
        /// </summary>
        public static readonly Int32 LargeDefaultCapacity = 500000;

        /// <summary>
        /// Bucket array. A key's bucket is its hash modulo this length, and each non-null bucket
        /// holds one or more sub-dictionaries of up to LargeObjectHeapItemsThreshold entries. A
        /// non-null bucket always holds at least one sub-dictionary. Remove nulls a bucket when its
        /// last one empties, and both enumerators open l[0] relying on this.
        /// </summary>
        private List<IDictionary<TKey, TValue>>[] dictionaries;
        /// <summary>
        /// Total entries across all buckets. AddDirect never changes it, so rehashing during a
        /// resize leaves it intact.
        /// </summary>
        private Int32 count;
        /// <summary>
        /// This is a resize trigger, not a storage limit. CheckAndResize doubles or halves it, and
        /// CreateHashtable derives the bucket array length from it.
        /// </summary>
        private Int32 capacity;
        /// <summary>
        /// Clear restores capacity to this value, and shrinking never takes capacity below twice
        /// this value.
        /// </summary>
        private Int32 initialCapacity;
        /// <summary>
        /// True only while an enumerator over this dictionary or its Keys or Values is positioned
        /// on an item. Add, Remove and the indexer setter throw InvalidOperationException while it
        /// is set. It stays set until that enumerator's next MoveNext, Reset or Dispose.
        /// </summary>
        private Boolean readOnly;
        /// <summary>
        /// Handed to every sub-dictionary. Null gives each Dictionary its default comparer.
        /// </summary>
        private IEqualityComparer<TKey> comparer;

        #region Constructors

        /// <summary>
        /// Creates a new instance of the ChunkyDictionary.
        /// </summary>
        /// <param name="expectedSize">The number of items to be added to the dictionary without resizing.</param>
        public ChunkyDictionary(Int32 expectedSize) {
            InitializeCapacity(expectedSize);
            CreateHashtable();
        }

        /// <summary>
        /// Creates a new instance of the ChunkyDictionary.
        /// </summary>
        /// <param name="expectedSize">The number of items to be added to the dictionary without resizing.</param>
        /// <param name="comparer">The equality comparer used to compare keys for equality.</param>
        public ChunkyDictionary(Int32 expectedSize, IEqualityComparer<TKey> comparer) {
            this.comparer = comparer;
            InitializeCapacity(expectedSize);
            CreateHashtable();
        }

        /// <summary>
        /// Creates a new instance of the ChunkyDictionary.
        /// </summary>
        public ChunkyDictionary() {
            // MinimumCapacity of 8 gives a single bucket. Capacity then doubles as items arrive,
            // and the bucket array first grows to 2 on the 1025th Add, when capacity reaches 2048.
            InitializeCapacity(MinimumCapacity);
            CreateHashtable();
        }

        /// <summary>
        /// Creates a new instance of the ChunkyDictionary.
        /// </summary>
        /// <param name="comparer">The equality comparer used to compare keys for equality.</param>
        public ChunkyDictionary(IEqualityComparer<TKey> comparer) {
            InitializeCapacity(MinimumCapacity);
            this.comparer = comparer;
            CreateHashtable();
        }

        /// <summary>
        /// CreateHashtable must run after this, because it sizes the bucket array from capacity.
        /// </summary>
        private void InitializeCapacity(Int32 initialCapacity) {
            this.initialCapacity = initialCapacity;
            this.capacity = this.initialCapacity;
        }

        #endregion

        /// <summary>
        /// The equality comparer used to compare keys for equality.
        /// </summary>
        public IEqualityComparer<TKey> Comparer {
            get { return this.comparer; }
        }

        /// <summary>
        /// Gets some used statistics regarding the list of dictionaries.
        /// </summary>
        public void GetStatistics(out Int32 totalDics, out Int32 listCountWithMoreThanOneDic, out Int32 largestListCount) {
            // count items
            totalDics = 0;
            // count lists with more than one dictionary
            listCountWithMoreThanOneDic = 0;
            // get largest list size
            largestListCount = 0;

            // totalDics counts sub-dictionaries, not entries. A list with more than one
            // sub-dictionary is a bucket that outgrew LargeObjectHeapItemsThreshold entries.
            for (Int32 i = 0; i < this.dictionaries.Length; i++) {
                List<IDictionary<TKey, TValue>> l = this.dictionaries[i];
                if (l != null) {
                    totalDics += l.Count;
                    if (l.Count > 1) {
                        listCountWithMoreThanOneDic++;
                    }
                    largestListCount = Math.Max(largestListCount, l.Count);
                }
            }
        }

        /// <summary>
        /// Inserts without touching count or capacity, so CheckAndResize can reuse it to rehash
        /// into a freshly built bucket array.
        /// </summary>
        private void AddDirect(TKey key, TValue value) {
            Int32 index = GetDictionaryIndex(key);
            if (this.dictionaries[index] == null) {
                InitializeBucket(index);
            }
            List<IDictionary<TKey, TValue>> list = this.dictionaries[index];
            // check whether list already contains dictionaries
            if (list.Count > 1 && ContainsKey(key)) {
                // A key already held by another sub-dictionary of this bucket is rejected here,
                // because the sub-dictionary chosen below only sees its own keys.
                throw new ArgumentException();
            }
            IDictionary<TKey, TValue> dic = null;
            // loop over list backwards
            for (Int32 i = list.Count - 1; i >= 0; i--) {
                // Searching from the end finds the newest sub-dictionary first. New ones are
                // appended, so earlier ones are usually full. A gap that Remove leaves in an
                // earlier one is reused only when no later one has room.
                if (list[i].Count < LargeObjectHeapItemsThreshold) {
                    dic = list[i];
                    break;
                }
            }
            // generate new dictionary, if none has been found
            if (dic == null) {
                // Pre-sized to the threshold so it does not reallocate while being filled up to
                // it.
                dic = new Dictionary<TKey, TValue>(LargeObjectHeapItemsThreshold, this.comparer);
                list.Add(dic);
            }

            // check whether key is already in dictionary
            if (!dic.ContainsKey(key)) {
                // add item
                dic.Add(key, value);
            } else {
                throw new ArgumentException();
            }
        }

        #region IDictionary implementation

        /// <summary>
        /// Adds a new item to the dictionary.
        /// </summary>
        /// <param name="key">The key of the new item.</param>
        /// <param name="value">The value of the new item.</param>
        public void Add(TKey key, TValue value) {
            // check whether new items are allowed at this point (i.e. are we iterating over this collection atm?)
            if (IsReadOnly) {
                throw new InvalidOperationException();
            }
            // check array capacity and resize, if necessary
            CheckAndResize();

            // add item
            AddDirect(key, value);

            // increment number of total items
            this.count++;
        }

        /// <summary>
        /// Determines whether the dictionary contains an item with the specified key.
        /// </summary>
        /// <param name="key">The key to locate.</param>
        public Boolean ContainsKey(TKey key) {
            Int32 index = GetDictionaryIndex(key);
            List<IDictionary<TKey, TValue>> list = this.dictionaries[index];
            if (list == null) {
                return false;
            }
            // Every sub-dictionary of the bucket has to be checked, because a key can sit in any
            // of them.
            for (Int32 i = 0; i < list.Count; i++) {
                if (list[i].ContainsKey(key)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Gets a collection containing the keys in the dictionary.
        /// </summary>
        public ICollection<TKey> Keys {
            // Each call returns a new view with its own cursor. The view reads the live
            // dictionary, not a snapshot.
            get { return new ChunkyDictionaryCollection<TKey>(this, ((val) => val.Key)); }
        }

        /// <summary>
        /// Removes an item from the dictionary.
        /// </summary>
        /// <param name="key">The key of the item to be removed.</param>
        public Boolean Remove(TKey key) {
            // check whether new items are allowed at this point (i.e. are we iterating over this collection atm?)
            if (IsReadOnly) {
                throw new InvalidOperationException();
            }

            // Removing never resizes the bucket array. Shrinking happens only in CheckAndResize,
            // on a later Add.
            Int32 index = GetDictionaryIndex(key);
            List<IDictionary<TKey, TValue>> list = this.dictionaries[index];
            if (list == null) {
                return false;
            }
            for (Int32 i = 0; i < list.Count; i++) {
                if (list[i].Remove(key)) {
                    // check whether dictionary is still needed
                    if (list[i].Count == 0) {
                        // remove empty dictionary
                        list.RemoveAt(i);
                        // check whether list still contains dictionaries
                        if (list.Count == 0) {
                            // Nulling an empty bucket keeps the rule that a non-null bucket holds
                            // at least one sub-dictionary. It also lets lookups take the null fast
                            // path.
                            this.dictionaries[index] = null;
                        }
                    }
                    this.count--;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Gets the value associated with the specified key.
        /// </summary>
        /// <param name="key">The key to locate in the dictionary.</param>
        /// <param name="value">When this method returns, contains the value associated with the specified key (or the default value of the value type if the key was not found).</param>
        public Boolean TryGetValue(TKey key, out TValue value) {
            Int32 index = GetDictionaryIndex(key);
            List<IDictionary<TKey, TValue>> list = this.dictionaries[index];
            if (list == null) {
                value = default(TValue);
                return false;
            }
            for (Int32 i = 0; i < list.Count; i++) {
                if (list[i].TryGetValue(key, out value)) {
                    return true;
                }
            }
            value = default(TValue);
            return false;
        }

        /// <summary>
        /// Gets a collection containing the values in the dictionary.
        /// </summary>
        public ICollection<TValue> Values {
            get { return new ChunkyDictionaryCollection<TValue>(this, ((val) => val.Value)); }
        }

        /// <summary>
        /// Gets or sets the value associated with the specified key.
        /// </summary>
        /// <param name="key">The key to locate in the dictionary.</param>
        /// <returns>The value with the specified key.</returns>
        public TValue this[TKey key] {
            get {
                Int32 index = GetDictionaryIndex(key);
                List<IDictionary<TKey, TValue>> list = this.dictionaries[index];
                // Fast path. With a single sub-dictionary, its own indexer throws
                // KeyNotFoundException for a missing key.
                if (list != null && list.Count == 1) {
                    return list[0][key];
                }
                TValue retVal;
                if (!TryGetValue(key, out retVal)) {
                    throw new KeyNotFoundException();
                }
                return retVal;
            }
            set {
                // check whether new items are allowed at this point (i.e. are we iterating over this collection atm?)
                if (IsReadOnly) {
                    throw new InvalidOperationException();
                }
                Int32 index = GetDictionaryIndex(key);
                if (this.dictionaries[index] == null) {
                    InitializeBucket(index);
                }
                List<IDictionary<TKey, TValue>> list = this.dictionaries[index];
                // Single sub-dictionary: insert or overwrite in place, counting only new keys.
                // This path runs neither CheckAndResize nor the threshold check.
                if (list.Count == 1) {
                    if (!list[0].ContainsKey(key)) {
                        this.count++;
                    }
                    list[0][key] = value;
                    return;
                }
                // Overwrite the key wherever it already lives, so it is never stored twice in one
                // bucket.
                for (Int32 i = 0; i < list.Count; i++) {
                    if (list[i].ContainsKey(key)) {
                        list[i][key] = value;
                        return;
                    }
                }
                // For a new key, the newest sub-dictionary with room is preferred. Count goes up,
                // but capacity is not rechecked here.
                for (Int32 i = list.Count - 1; i >= 0; i--) {
                    if (list[i].Count < LargeObjectHeapItemsThreshold) {
                        list[i][key] = value;
                        this.count++;
                        return;
                    }
                }
                // Every sub-dictionary is full. Add resizes if needed, appends a new
                // sub-dictionary and increments count itself.
                Add(key, value);
            }
        }

        #endregion

        #region ICollection implementation

        /// <summary>
        /// Adds a new item to the dictionary.
        /// </summary>
        /// <param name="item">The item to add to the dictionary.</param>
        public void Add(KeyValuePair<TKey, TValue> item) {
            Add(item.Key, item.Value);
        }

        /// <summary>
        /// Removes all items from the dictionary.
        /// </summary>
        public void Clear() {
            for (Int32 i = 0; i < this.dictionaries.Length; i++) {
                if (this.dictionaries[i] != null) {
                    this.dictionaries[i] = null;
                }
            }
            this.count = 0;
            // Capacity returns to its initial value, so the bucket array shrinks back to the size
            // chosen in the constructor.
            this.capacity = this.initialCapacity;

            CreateHashtable();
        }

        /// <summary>
        /// Gets the number of items in the dictionary.
        /// </summary>
        public Int32 Count {
            get { return this.count; }
        }

        /// <summary>
        /// Gets a value indicating whether the dictionary is read-only.
        /// </summary>
        public Boolean IsReadOnly {
            get { return this.readOnly; }
        }

        /// <summary>
        /// Removes an item from the dictionary.
        /// </summary>
        /// <param name="item">The item to remove from the dictionary.</param>
        public Boolean Remove(KeyValuePair<TKey, TValue> item) {
            return Remove(item.Key);
        }
        #endregion

        #region IEnumerable implementation
        /// <summary>
        /// Walks buckets in array order, and within a bucket its sub-dictionaries in list order. It
        /// takes no snapshot; the readOnly flag is what blocks writes between steps.
        /// </summary>
        private class ChunkyDictionaryEnumerator : IEnumerator<KeyValuePair<TKey, TValue>>, System.Collections.IDictionaryEnumerator {
            /// <summary>
            /// Starts at 0 because the first bucket is opened at l[0] directly. Later buckets start
            /// at -1 and are preincremented.
            /// </summary>
            private Int32 currentIndexInBucket;
            private Int32 currentDictionaryIndex = 0;
            private IEnumerator<KeyValuePair<TKey, TValue>> currentEnumerator;

            private ChunkyDictionary<TKey, TValue> dictionary;

            internal ChunkyDictionaryEnumerator(ChunkyDictionary<TKey, TValue> dictionary) {
                this.dictionary = dictionary;
            }

            #region IEnumerator implementation

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            public KeyValuePair<TKey, TValue> Current {
                get { return this.currentEnumerator.Current; }
            }

            /// <summary>
            /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
            /// </summary>
            public void Dispose() { this.dictionary.readOnly = false; }

            /// <summary>
            /// Non-generic consumers get a DictionaryEntry rather than a boxed KeyValuePair.
            /// </summary>
            Object System.Collections.IEnumerator.Current {
                get { return Entry; }
            }

            /// <summary>
            /// Advances the enumerator to the next element of the collection.
            /// </summary>
            public Boolean MoveNext() {
                // while enumerator is still valid, we cannot allow to insert new items
                this.dictionary.readOnly = false;

                // On the first call, the first non-null bucket is opened at its first
                // sub-dictionary. A dictionary with no entries returns false here.
                if (this.currentEnumerator == null) {
                    this.currentDictionaryIndex = 0;
                    while (this.currentDictionaryIndex < this.dictionary.dictionaries.Length) {
                        List<IDictionary<TKey, TValue>> l = this.dictionary.dictionaries[this.currentDictionaryIndex];
                        if (l != null) {
                            this.currentEnumerator = l[0].GetEnumerator();
                            break;
                        }
                        this.currentDictionaryIndex++;
                    }
                    if (this.currentEnumerator == null) {
                        return false;
                    }
                }

                // When the current sub-dictionary is exhausted, the next one in the same bucket is
                // tried, then later buckets in order.
                if (!this.currentEnumerator.MoveNext()) {
                    do {
                        List<IDictionary<TKey, TValue>> l = this.dictionary.dictionaries[this.currentDictionaryIndex];
                        if (l != null) {
                            if (++this.currentIndexInBucket < l.Count) {
                                this.currentEnumerator = l[this.currentIndexInBucket].GetEnumerator();
                                if (this.currentEnumerator.MoveNext()) {
                                    // Writes are blocked only once the enumerator is positioned on
                                    // an item. Returning false leaves them allowed.
                                    this.dictionary.readOnly = true;
                                    return true;
                                }
                            }
                        }
                        this.currentDictionaryIndex++;
                        this.currentIndexInBucket = -1;
                        this.currentEnumerator = null;
                    } while (this.currentDictionaryIndex < this.dictionary.dictionaries.Length);
                    return false;
                }
                this.dictionary.readOnly = true;
                return true;
            }

            /// <summary>
            /// Sets the enumerator to its initial position, which is before the first element in the collection.
            /// </summary>
            public void Reset() {
                this.currentIndexInBucket = -1;
                this.currentDictionaryIndex = 0;
                this.currentEnumerator = null;
                this.dictionary.readOnly = false;
            }
            #endregion

            #region IDictionaryEnumerator implementation
            /// <summary>
            /// Gets both the key and the value of the current dictionary entry.
            /// </summary>
            public System.Collections.DictionaryEntry Entry {
                get { return new System.Collections.DictionaryEntry(this.currentEnumerator.Current.Key, this.currentEnumerator.Current.Value); }
            }

            /// <summary>
            /// Gets the key of the current dictionary entry.
            /// </summary>
            public Object Key {
                get { return this.currentEnumerator.Current.Key; }
            }

            /// <summary>
            /// Gets the value of the current dictionary entry.
            /// </summary>
            public Object Value {
                get { return this.currentEnumerator.Current.Value; }
            }
            #endregion
        }

        /// <summary>
        /// Returns an enumerator for an array containing all KeyValuePairs of this dictionary.
        /// </summary>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() {
            // return new enumerator
            return new ChunkyDictionaryEnumerator(this);
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }
        #endregion

        #region IDictionary Members
        /// <summary>
        /// Adds an element with the provided key and value to the dictionary.
        /// </summary>
        /// <param name="key">The object to use as the key of the element to add.</param>
        /// <param name="value">The object to use as the value of the element to add.</param>
        public void Add(Object key, Object value) {
            // A key or value of the wrong type throws InvalidCastException. A null value for a
            // value-type TValue throws NullReferenceException on unboxing.
            Add((TKey)key, (TValue)value);
        }

        /// <summary>
        /// Determines whether the dictionary contains an item with the specified key.
        /// </summary>
        /// <param name="key">The key to locate.</param>
        public Boolean Contains(Object key) {
            return ContainsKey((TKey)key);
        }

        /// <summary>
        /// Gets an object that can be used to iterate through the dictionary.
        /// </summary>
        System.Collections.IDictionaryEnumerator System.Collections.IDictionary.GetEnumerator() {
            // The cast holds because ChunkyDictionaryEnumerator also implements
            // IDictionaryEnumerator.
            return (System.Collections.IDictionaryEnumerator)GetEnumerator();
        }

        /// <summary>
        /// Gets a value indicating whether the dictionary has a fixed size.
        /// </summary>
        public Boolean IsFixedSize {
            // Reports a fixed size only while an enumeration is positioned, which is exactly when
            // Add throws.
            get { return IsReadOnly; }
        }

        /// <summary>
        /// Gets an ICollection object containing the keys of the dictionary.
        /// </summary>
        System.Collections.ICollection System.Collections.IDictionary.Keys {
            // The cast holds because ChunkyDictionaryCollection also implements the non-generic
            // ICollection.
            get { return (System.Collections.ICollection)Keys; }
        }

        /// <summary>
        /// Removes the element with the specified key from the dictionary.
        /// </summary>
        /// <param name="key">The key of the element to remove.</param>
        public void Remove(Object key) {
            Remove((TKey)key);
        }

        /// <summary>
        /// Gets an ICollection object containing the values of the dictionary.
        /// </summary>
        System.Collections.ICollection System.Collections.IDictionary.Values {
            get { return (System.Collections.ICollection)Values; }
        }

        /// <summary>
        /// Gets or sets the element with the specified key.
        /// </summary>
        /// <param name="key">The key of the element to locate or set.</param>
        /// <returns>The element with the specified key.</returns>
        public Object this[Object key] {
            get { return this[(TKey)key]; }
            set { this[(TKey)key] = (TValue)value; }
        }
        #endregion

        #region ICollection Members
        /// <summary>
        /// Copies the elements of this dictionary to an array.
        /// </summary>
        /// <param name="array">The destination array.</param>
        /// <param name="index">The index in the destination array at which storing begins.</param>
        public void CopyTo(System.Array array, Int32 index) {
            if (array == null) {
                throw new ArgumentNullException();
            }
            if (index < 0) {
                throw new ArgumentOutOfRangeException();
            }
            if (array.Rank > 1) {
                throw new ArgumentException();
            }
            if (index >= array.Length) {
                return;
            }
            Int32 maxNumber = index + Math.Min(array.Length - index, Count);
            Int32 arrayIndex = index;
            // foreach binds to the public generic GetEnumerator, so the array receives boxed
            // KeyValuePair values, not DictionaryEntry.
            foreach (Object item in this) {
                if (arrayIndex == maxNumber) {
                    return;
                }
                array.SetValue(item, arrayIndex++);
            }
        }

        /// <summary>
        /// Gets a value indicating whether access to the dictionary is synchronized (thread-safe).
        /// </summary>
        public Boolean IsSynchronized {
            get { return true; }
        }

        /// <summary>
        /// Gets an object that can be used to synchronize access to the dictionary.
        /// </summary>
        public Object SyncRoot {
            get { return this; }
        }
        #endregion

        private void CreateHashtable() {
            Int32 theoCapacity = this.capacity / LargeObjectHeapItemsThreshold;

            // One bucket per LargeObjectHeapItemsThreshold of capacity, with at least one:
            // capacity 500000 gives 500 buckets, 2048 gives 2 and 8 gives 1. All existing buckets
            // are dropped, so the caller must restore or re-add their contents.
            this.dictionaries = new List<IDictionary<TKey, TValue>>[Math.Max(theoCapacity, 1)];
        }

        /// <summary>
        /// Called before each Add. With an initial capacity of 1000, capacity doubles to 2000 on
        /// the 1001st item. After growing to 8000, it halves to 4000 once an Add sees fewer than
        /// 2666 items. It never halves below twice the initial value.
        /// </summary>
        private void CheckAndResize() {
            // check whether resizing is necessary
            if (this.count >= this.capacity) {
                // grow array size by factor of 2
                this.capacity *= 2;
            } else if (this.count < (this.capacity / 3) && capacity > this.initialCapacity * 2) {
                // array is less than a third full, decrease array size by factor of 2
                this.capacity = this.capacity / 2;
            } else {
                // Past this point the bucket array is rebuilt. If the new length equals the old
                // one, as happens while capacity stays under 2000, the old buckets are put back
                // unchanged. Otherwise every entry is rehashed through AddDirect, which leaves
                // count untouched.
                return;
            }
            // make a local copy of the bucket array (temporary array for copying)
            List<IDictionary<TKey, TValue>>[] localDictionaries = this.dictionaries;

            // create new hash table
            CreateHashtable();

            // copy old data to new table
            if (localDictionaries.Length == this.dictionaries.Length) {
                // no need to resize anyway, just copy back old arrays
                this.dictionaries = localDictionaries;
            } else {
                // loop over all items in the bucket array
                foreach (List<IDictionary<TKey, TValue>> l in localDictionaries) {
                    // check whether a dictionary has been found at this bucket array position
                    if (l != null) {
                        // loop over all dictionaries in this list
                        foreach (IDictionary<TKey, TValue> dic in l) {
                            // loop over each bucket list
                            foreach (KeyValuePair<TKey, TValue> val in dic) {
                                // store value into new table, avoid ArrayFull calc
                                AddDirect(val.Key, val.Value);
                            }
                        }
                    }
                }
            }
        }

        private Int32 GetDictionaryIndex(TKey key) {
            // The remainder lies strictly between minus and plus the array length, so Math.Abs
            // never receives Int32.MinValue. For example, hash -7 with 4 buckets gives -3, then 3.
            // Without a comparer, a null key of reference type throws NullReferenceException here.
            return Math.Abs((this.comparer != null ? this.comparer.GetHashCode(key) : key.GetHashCode()) % this.dictionaries.Length);
        }

        /// <summary>
        /// Creates the bucket with one pre-sized sub-dictionary, so every non-null bucket starts
        /// non-empty.
        /// </summary>
        private void InitializeBucket(Int32 index) {
            // create inital list
            this.dictionaries[index] = new List<IDictionary<TKey, TValue>>(1);
            // fill in initial dictionary
            this.dictionaries[index].Add(new Dictionary<TKey, TValue>(LargeObjectHeapItemsThreshold, this.comparer));
        }

        /// <summary>
        /// Entries per sub-dictionary. It also fixes how much capacity one bucket stands for, so
        /// changing it changes both the chunk size and the bucket count.
        /// </summary>
        private static readonly Int32 LargeObjectHeapItemsThreshold = 1000;
        private static readonly Int32 MinimumCapacity = 8;

        /// <summary>
        /// The ChunkyDictionaryCollection class is a helper class to provide a correct implementation for <see cref="ChunkyDictionary{TKey, TValue}.Keys" /> and <see cref="ChunkyDictionary{TKey, TValue}.Values" />.
        /// </summary>
        /// <remarks>The type parameter is either TKey or TValue.</remarks>
        private class ChunkyDictionaryCollection<T> : ICollection<T>, IEnumerator<T>, System.Collections.ICollection {
            /// <summary>
            /// -1 means before the first bucket or sub-dictionary. MoveNext preincrements both.
            /// </summary>
            private Int32 currentIndexInBucket = -1;
            private Int32 currentDictionaryIndex = -1;
            private IEnumerator<KeyValuePair<TKey, TValue>> currentEnumerator;
            private GetCollectionItemDelegate valueDelegate;

            private ChunkyDictionary<TKey, TValue> dictionary;

            internal ChunkyDictionaryCollection(ChunkyDictionary<TKey, TValue> dictionary, GetCollectionItemDelegate valueDelegate) {
                this.dictionary = dictionary;
                this.valueDelegate = valueDelegate;
                Reset();
            }
            #region ICollection<T> implementation
            /// <summary>
            /// Gets the number of items in the dictionary.
            /// </summary>
            public Int32 Count {
                get { return this.dictionary.Count; }
            }

            /// <summary>
            /// Returns this collection as its own enumerator.
            /// </summary>
            public System.Collections.IEnumerator GetEnumerator() {
                // Returns this instance, so CopyTo and Contains, whose foreach binds here, advance
                // this object's own cursor.
                return this;
            }

            /// <summary>
            /// Gets a value indicating whether access to the dictionary is synchronized (thread-safe).
            /// </summary>
            public Boolean IsSynchronized {
                get { return true; }
            }

            /// <summary>
            /// Gets an object that can be used to synchronize access to the dictionary.
            /// </summary>
            public Object SyncRoot {
                get { return this; }
            }

            /// <summary>
            /// Copies the elements of this dictionary to an array.
            /// </summary>
            /// <param name="array">The destination array.</param>
            /// <param name="index">The index in the destination array at which storing begins.</param>
            public void CopyTo(System.Array array, Int32 index) {
                if (array == null) {
                    throw new ArgumentNullException();
                }
                if (index < 0) {
                    throw new ArgumentOutOfRangeException();
                }
                if (array.Rank > 1) {
                    throw new ArgumentException();
                }
                if (index >= array.Length) {
                    return;
                }
                Int32 maxNumber = index + Math.Min(array.Length - index, Count);
                Int32 arrayIndex = index;
                foreach (Object item in this) {
                    if (arrayIndex == maxNumber) {
                        return;
                    }
                    array.SetValue(item, arrayIndex++);
                }
            }

            /// <summary>
            /// Gets a value indicating whether the collection is read-only.
            /// </summary>
            public Boolean IsReadOnly {
                get { return this.dictionary.IsReadOnly; }
            }

            /// <summary>
            /// Adds a new item to the dictionary.
            /// </summary>
            /// <param name="item">The item to add to the dictionary.</param>
            public void Add(T item) { throw new NotSupportedException(); }

            /// <summary>
            /// Removes an item from the dictionary.
            /// </summary>
            /// <param name="item">The item to remove from the dictionary.</param>
            public Boolean Remove(T item) { throw new NotSupportedException(); }

            /// <summary>
            /// Removes all items from the dictionary.
            /// </summary>
            public void Clear() { throw new NotSupportedException(); }

            System.Collections.Generic.IEnumerator<T> System.Collections.Generic.IEnumerable<T>.GetEnumerator() {
                // The generic path returns a fresh instance, so LINQ and generic foreach start
                // from the beginning each time.
                return new ChunkyDictionaryCollection<T>(this.dictionary, this.valueDelegate);
            }

            /// <summary>
            /// Copies the elements of the dictionary to an array, starting at a particular array index.
            /// </summary>
            /// <param name="array">The array that is the destination of the elements copied from dictionary.</param>
            /// <param name="index">The zero-based index in array at which copying begins.</param>
            public void CopyTo(T[] array, Int32 index) {
                if (array == null) {
                    throw new ArgumentNullException();
                }
                if (index < 0) {
                    throw new ArgumentOutOfRangeException();
                }
                if (index >= array.Length) {
                    return;
                }
                Int32 maxNumber = index + Math.Min(array.Length - index, Count);
                Int32 arrayIndex = index;
                foreach (T item in this) {
                    if (arrayIndex == maxNumber) {
                        return;
                    }
                    array[arrayIndex++] = item;
                }
            }

            /// <summary>
            /// Determines whether the dictionary contains an item.
            /// </summary>
            /// <param name="item">The item to locate in the dictionary.</param>
            public Boolean Contains(T item) {
                foreach (T listItem in this) {
                    // A linear scan using T.Equals rather than the dictionary's comparer. Null
                    // matches only null.
                    if ((listItem == null && item == null) || (listItem != null && listItem.Equals(item))) {
                        return true;
                    }
                }
                return false;
            }
            #endregion

            #region IEnumerator<T> implementation
            /// <summary>
            /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
            /// </summary>
            public void Dispose() { Reset(); }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            Object System.Collections.IEnumerator.Current {
                get { return this.valueDelegate(currentEnumerator.Current); }
            }

            /// <summary>
            /// Advances the enumerator to the next element of the collection.
            /// </summary>
            public Boolean MoveNext() {
                Boolean retVal = false;
                // Writes are unblocked while searching and blocked again only if an item is found,
                // so reaching the end leaves the dictionary writable.
                this.dictionary.readOnly = false;
                if (this.currentEnumerator != null) {
                    retVal = this.currentEnumerator.MoveNext();
                }

                // Starting from index -1, the first pass only advances to bucket 0. Null buckets
                // and exhausted sub-dictionaries are skipped.
                while (!retVal && this.currentDictionaryIndex < this.dictionary.dictionaries.Length) {
                    if (this.currentDictionaryIndex >= 0) {
                        List<IDictionary<TKey, TValue>> l = this.dictionary.dictionaries[this.currentDictionaryIndex];
                        if (l != null) {
                            while (!retVal && ++this.currentIndexInBucket < l.Count) {
                                IDictionary<TKey, TValue> dic = l[this.currentIndexInBucket];
                                if (dic != null) {
                                    this.currentEnumerator = dic.GetEnumerator();
                                    if (this.currentEnumerator.MoveNext()) {
                                        retVal = true;
                                    }
                                }
                            }
                        }
                    }
                    if (!retVal) {
                        this.currentDictionaryIndex++;
                        this.currentIndexInBucket = -1;
                    }
                }

                if (retVal) {
                    this.dictionary.readOnly = true;
                }
                return retVal;
            }

            /// <summary>
            /// Sets the enumerator to its initial position, which is before the first element in the collection.
            /// </summary>
            public void Reset() {
                this.currentIndexInBucket = -1;
                this.currentDictionaryIndex = -1;
                this.currentEnumerator = null;
                this.dictionary.readOnly = false;
            }

            /// <summary>
            /// Gets the current element in the collection.
            /// </summary>
            public T Current {
                get { return this.valueDelegate(currentEnumerator.Current); }
            }
            #endregion

            internal delegate T GetCollectionItemDelegate(KeyValuePair<TKey, TValue> val);
        }
    }
}
