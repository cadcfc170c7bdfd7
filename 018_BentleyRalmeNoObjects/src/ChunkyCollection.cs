using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// A general implementation of a collection that is stored as a list of "chunks": no fixed-size
    /// contiguous block of memory is allocated, unlike the <see cref="List{T}"/> and consequently
    /// the <see cref="Collection{T}"/>.
    /// <para>
    /// This class wraps an <see cref="IList{T}"/> that by default is a <see cref="ChunkyList{T}"/>, which
    /// stores its items in a number of chunks of equal size.
    /// the inner collection is a <see cref="Collection{T}"/> object.
    /// </para>
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("Count = {Count}")]
    public class ChunkyCollection<T> : ICollection<T>, IList<T>
        {
        #region private member variables
        //  this is an instance of an InnerCollection helper class that allows us to wrap the empty functions that 
        //  the <see cref="Collection<T>"/> uses to implement its insertion and removal semantics
        private InnerCollection m_innerCollection = null;

        //  the List<T> that will be provided to the inner collection when it is being instantiated.
        private IList<T> m_innerList = new ChunkyList<T>();
        #endregion

        /// <summary>
        /// Constructor for the ChunkyCollection.
        /// </summary>
        public ChunkyCollection()
            {
            // m_innerList is set by its field initializer, which runs before this body, so the
            // wrapped list is never null here.
            m_innerCollection = new InnerCollection(m_innerList);
            }

        /// <summary>
        /// Return the number of items in the inner collection
        /// </summary>
        public int Count
            {
            get
                {
                return m_innerCollection.Count;
                }
            }

        /// <summary>
        /// Access to the underlying List structure (this will be a ChunkyList).
        /// </summary>
        protected IList<T> Items
            {
            get
                {
                // This is the wrapped list itself. Adding, removing or replacing through it skips
                // InsertItem, RemoveItem, SetItem and ClearItems, so overrides in derived classes
                // see none of those changes.
                return m_innerCollection.ItemList;
                }
            }

        /// <summary>
        /// Collection indexer.
        /// </summary>
        /// <param name="index"></param>
        public T this[int index]
            {
            get
                {
                return m_innerCollection[index];
                }
            set
                {
                // Index assignment is routed through the virtual SetItem so a derived class sees
                // replacements too.
                SetItem(index, value);
                }
            }
        
        /// <summary>
        /// Add an item to the collection
        /// </summary>
        /// <param name="item">The item to add.</param>
        public void Add (T item)
            {
            // Appending is an insert at Count, so a derived class only needs to override
            // InsertItem to observe adds.
            InsertItem(Count, item);
            }

        /// <summary>
        /// Remove all items from the collection
        /// </summary>
        public void Clear()
            {
            // Clear goes through the virtual ClearItems so a derived class can drop its own state
            // along with the items.
            ClearItems();
            }

        /// <summary>
        /// Remove all items from the collection by calling Clear
        /// </summary>
        protected virtual void ClearItems()
            {
            m_innerCollection.ClearList();
            }

        /// <summary>
        /// Determines whether the collection contains a specified value.
        /// </summary>
        /// <param name="item">The item to check.</param>
        /// <returns>True if the item is in the collection.</returns>
        public bool Contains (T item)
            {
            // Equality is decided by the wrapped list, which Collection<T> forwards to, not by any
            // key a derived class defines.
            return m_innerCollection.Contains(item);
            }

        /// <summary>
        /// Copies the elements of the collection to an Array, starting at a particular Array index.
        /// </summary>
        /// <param name="array">The output array.</param>
        /// <param name="index">The index at which the copy will start.</param>
        public void CopyTo (T[] array, int index)
            {
            m_innerCollection.CopyTo(array, index);
            }

        /// <summary>
        /// Get an enumerator to the collection.
        /// </summary>
        /// <returns>An enumerator to the collection.</returns>
        public IEnumerator<T> GetEnumerator()
            {
            return m_innerCollection.GetEnumerator();
            }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the first occurrence 
        /// within the entire collection.
        /// </summary>
        /// <param name="item">The object to locate in the collection.</param>
        /// <returns>The zero-based index of item within the entire collection, if found; otherwise, -1.</returns>
        public int IndexOf (T item)
            {
            return m_innerCollection.IndexOf(item);
            }

        /// <summary>
        /// Inserts an item into the collection at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which item should be inserted.</param>
        /// <param name="item">The object to insert.</param>
        public void Insert (int index, T item)
            {
            InsertItem(index, item);
            }

        /// <summary>
        /// Inserts an item into the collection by calling the inner collection's InsertItem method.
        /// </summary>
        /// <param name="index">The zero-based index at which item should be inserted.</param>
        /// <param name="item">The object to insert.</param>
        protected virtual void InsertItem(int index, T item)
            {
            m_innerCollection.InsertItemIntoList(index, item);
            }

        /// <summary>
        /// Removes the first occurrence of a specific object from the collection.
        /// </summary>
        /// <param name="item">The object to remove.</param>
        /// <returns>True if the item was removed. If not, the item was not in the collection.</returns>
        public bool Remove (T item)
            {
            // Removal by value is first resolved to an index so that the virtual RemoveItem sees
            // every removal, whichever public method started it.
            int index = IndexOf(item);
            if (index < 0)
                return false;

            this.RemoveItem(index);
            return true;
            }

        /// <summary>
        /// Removes the item at the specified index by calling the inner collection's Remove function.
        /// </summary>
        /// <param name="index">The zero-based index of the item to remove.</param>
        public void RemoveAt (int index)
            {
            RemoveItem(index);
            }

        /// <summary>
        /// Removes the item at the specified index by calling Collection<T>::RemoveItem using the inner collection.
        /// </summary>
        /// <param name="index">The zero-based index of the item to remove.</param>
        protected virtual void RemoveItem (int index)
            {
            m_innerCollection.RemoveItemFromList(index);
            }

        /// <summary>
        /// Replace the element at the specified index by calling Collection<T>::SeItem.
        /// </summary>
        /// <param name="index">The zero-based index of the item to replace.</param>
        /// <param name="item">The new value for the item.</param>
        protected virtual void SetItem (int index, T item)
            {
            m_innerCollection.SetItemOfList(index, item);
            }

        /// <summary>
        /// Indicates if the collection is read-only.
        /// </summary>
         public bool IsReadOnly
            {
            // Collection<T> reports the wrapped list's read-only state.
            get { return ((ICollection<T>)m_innerCollection).IsReadOnly; }
            }

        #region IEnumerable members

        /// <summary>
        /// Non-generic enumeration shares the generic enumerator.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
            return GetEnumerator();
            }
        #endregion IEnumerable members

        #region private members
        /// <summary>
        /// This is an inner class that allows us to wrap up the empty virtual 
        /// protected functions "InsertItem" and "RemoveItem" of base
        /// Collection<T> class so that we can simply call them
        /// from within ChunkyCollection without using inheritance.
        /// </summary>
        private class InnerCollection : Collection<T>
            {
            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="wrapedList">The IList<T> that needs to be wrapped.</param>
            public InnerCollection (IList<T> wrapedList) :
                    base (wrapedList)
                {
                }

            /// <summary>
            /// Return the inner list.
            /// </summary>
            public IList<T> ItemList
                {
                get
                    {
                    return Items;
                    }
                }

            /// <summary>
            /// Clear the inner collection.
            /// </summary>
            public void ClearList()
                {
                ClearItems();
                }

            /// <summary>
            /// This function will cause the item to be inserted into the inner list if 
            /// it is a List<T>.  This allows us to call Insert for our custom collection
            /// even if it enherits from <see cref="Collection{T}"/> having us to call
            /// the "InsertItem" virtual function directly.
            /// </summary>
            /// <param name="index">The index at which to insert the item.</param>
            /// <param name="item">The item to insert.</param>
            public void InsertItemIntoList(int index, T item)
                {
                // This exposes the protected Collection<T>.InsertItem. InnerCollection overrides
                // nothing, so this is the plain insert into the wrapped list and never calls back
                // into ChunkyCollection's virtual hooks.
                InsertItem(index, item);
                }

            /// <summary>
            /// This function will cause the item to be removed from the inner list if 
            /// it is a List<T>.  This allows us to call RemveAt for our custom collection
            /// even if it enherits from <see cref="Collection{T}"/> having us to call
            /// the "RemoveItem" virtual function directly.
            /// </summary>
            /// <param name="index">The zero-based index of the item to remove.</param>
            public void RemoveItemFromList(int index)
                {
                // This is the plain Collection<T>.RemoveItem. Any key bookkeeping belongs in
                // ChunkyCollection.RemoveItem overrides, which run before this call.
                RemoveItem(index);
                }

            /// <summary>
            /// Call Collection<T>::SetItem to change the item.
            /// </summary>
            /// <param name="index">The zero-based index of the item to remove.</param>
            /// <param name="item">The new value for the item.</param>
            public void SetItemOfList(int index, T item)
                {
                // This is the plain Collection<T>.SetItem on the wrapped list.
                SetItem(index, item);
                }
            }
        #endregion
        }
    }
