/*
 * Keeps an ordered list of objects in which each element carries its own ModelRelationshipInfo, by
 * storing every object inside a private wrapper held in a keyed collection whose key is the
 * wrapper itself. Wrapper equality and hashing look only at the wrapped object. So the public
 * methods find an element by building a throwaway wrapper around the object, looking it up, and
 * then reading or changing the Info of the stored wrapper. Positional calls go straight to the
 * inner collection, while enumeration unwraps the keys back to plain objects. Elements added
 * without explicit properties get a new, empty ModelRelationshipInfo.
 */
using System;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.RalmeNo.Objects.Data;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// This class is the same as the ArrayList but with an ability to mark the object with a certain property.
    /// </summary>
    public class ArrayListWithProperties
            : IListWithProperties
    {
        #region InfoWrapper class ArrayListWithProperties
        /// <summary>
        /// Pairs a list element with its relationship info. Identity is the wrapped object alone,
        /// so a wrapper built with no info matches the stored one and can serve as a lookup key.
        /// </summary>
        private class InfoWrapper : IEquatable<InfoWrapper>
            {
                public InfoWrapper(object obj, ModelRelationshipInfo info)
                    {
                    Object = obj;
                    Info = info;
                    }

                public InfoWrapper(object obj)
                    {
                    Object = obj;
                    }

                public override bool Equals(object obj)
                    {
                    var other = obj as InfoWrapper;
                    if (other == null)
                        return false;

                    // Both operands are typed object, so == compares references: two separately
                    // boxed copies of the same int or double do not match here, even though
                    // GetHashCode below gives them the same hash.
                    return other.Object == Object;
                    }
                public bool Equals(InfoWrapper other)
                    {
                    return other.Object == Object;
                    }

                public override int GetHashCode()
                {
                return Object.GetHashCode();
                }

                public object Object;
                public ModelRelationshipInfo Info;
            }
        #endregion

        private InnerCollection m_list;


        #region InnerCollection class
        /// <summary>
        /// Keyed by the wrapper itself, so the base collection offers both positional access and
        /// lookup by object through an equal wrapper.
        /// </summary>
        private class InnerCollection : KeyedItemCollection<InfoWrapper, InfoWrapper>
        {
            private ArrayListWithProperties m_list;
            #region Constructor

            public InnerCollection(ArrayListWithProperties list)
            {
            m_list = list;
            }
            #endregion

            protected override InfoWrapper GetKeyForItem(InfoWrapper item)
            {
                return item;
            }

            public void SetItem(int index, object obj)
            {
            // Replacing an element by position always attaches a fresh, empty info, so properties
            // set on the previous element are not carried over.
            base.SetItem (index, new InfoWrapper(obj, new ModelRelationshipInfo()));
            }

            public int AddItem
            (
            object obj,
            ModelRelationshipInfo info
            )
            {
                Add(new InfoWrapper(obj, info));
            // The appended wrapper is the last element, so its index is Count - 1; on an empty
            // list this gives 0.
            return Count - 1;
            }


            public void SetItem
            (
            int index,
            object obj,
            ModelRelationshipInfo info
            )
            {
            base.SetItem (index, new InfoWrapper(obj, info));
            }

            public int AddItem
                (
                object obj
                )
                {
                return AddItem (obj, new ModelRelationshipInfo ());
                }

            #region Insert methods
            public void InsertItem
            (
            int index,
            object obj
            )
            {
                Insert(index, new InfoWrapper(obj, new ModelRelationshipInfo()));
            }

            public void InsertItem
            (
            int index,
            object obj,
            ModelRelationshipInfo info
            )
            {
                Insert(index, new InfoWrapper(obj, info));
            }
            #endregion

            public int IndexOfItem
            (
            object obj
            )
            {
                // Info plays no part in equality, so null is passed; the result is -1 when the
                // object is not stored, which AddAndSetProperties relies on.
                return IndexOf (new InfoWrapper (obj, null));
            }

            public InfoWrapper this [int index]
                {
                get
                    {
                    return base [index];
                    }
            }
        }
        #endregion

        #region object enumerator
        /// <summary>
        /// Adapts the wrapper enumerator to the non-generic interface, handing out the wrapped
        /// objects instead of the wrappers; moving and resetting are passed through unchanged.
        /// </summary>
        private class ObjectEnumerator : System.Collections.IEnumerator
        {
            private IEnumerator<InfoWrapper> m_wrappers;

            #region constructor
            public ObjectEnumerator
            (
            IEnumerator<InfoWrapper> wrappers
            )
            {
            m_wrappers = wrappers;
            }
            #endregion

            #region Implementation of IEnumerator

            Object System.Collections.IEnumerator.Current
            {
            get
                {
                return m_wrappers.Current.Object;
                }
            }

            Boolean System.Collections.IEnumerator.MoveNext()
            {
            return m_wrappers.MoveNext();
            }

            void System.Collections.IEnumerator.Reset()
            {
            m_wrappers.Reset();
            }
            #endregion
        }
        #endregion

        /// <summary>
        /// Yields the info of each stored element in the inner collection's enumeration order. The
        /// body runs lazily, so the list is read while the caller iterates, not when this method is
        /// called.
        /// </summary>
        public IEnumerable<ModelRelationshipInfo> GetModelRelationships()
        {
        var enumerator = m_list.GetEnumerator();

        while (enumerator.MoveNext())
            yield return enumerator.Current.Info;
        }

        #region Navigation methods

        /// <summary>
        /// Pairs each stored object with its info, in the same order and with the same lazy
        /// evaluation as GetModelRelationships.
        /// </summary>
        public IEnumerator<KeyValuePair<object, ModelRelationshipInfo>> GetObjectModelRelationshipEnumerator()
            {
            var modelInfoEnumerator = m_list.GetEnumerator();

                while (modelInfoEnumerator.MoveNext())
                    yield return new KeyValuePair<object, ModelRelationshipInfo>
                                    (modelInfoEnumerator.Current.Object, modelInfoEnumerator.Current.Info);
            }
        #endregion

        /// <summary>
        /// Clears the properties attached to the object if any.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="nameProperty"></param>
        public void RemoveProperty
        (
        object item,
        string nameProperty
        )
        {
            // Builds a lookup wrapper from the item and changes the info of the stored wrapper in
            // place; the property accessors below follow the same pattern.
            m_list [new InfoWrapper(item)].Info.RemoveProperty (nameProperty);
        }

        public object GetProperty
        (
        object item,
        string nameProperty
        )
        {
            return m_list [new InfoWrapper(item)].Info.GetProperty (nameProperty);
        }

        public ModelRelationshipInfo GetModelRelationshipFromObject (object item)
            {
            return m_list [new InfoWrapper(item)].Info;
            }

        public void SetProperties
        (
        object item,
        ModelRelationshipInfo modelRelationshipInfo
        )
        {
        if (null == modelRelationshipInfo)
            throw ThrowingPolicy.Apply (new ArgumentNullException ("modelRelationshipInfo"));

            // Replaces the stored wrapper's info reference with the given instance rather than
            // copying its contents, so later changes to that instance show up through this list.
            m_list [new InfoWrapper (item)].Info = modelRelationshipInfo;
        }

        public int Add
        (
        object value
        )            
        {
            return m_list.AddItem(value);
        }

        public void Insert
        (
        int index,
        object value
        )
        {
            m_list.InsertItem (index, value);
        }

        public int AddAndSetProperties
        (
        object value,
        ModelRelationshipInfo properties
        )
        {
            // Example: with [a, b] stored, passing b finds position 1, replaces that element with
            // a wrapper holding the new properties and returns 1, so the count stays 2; passing c
            // instead appends it and returns 2.
            int pos = m_list.IndexOfItem(value);

            // If its not already in the collection, then 
            if (pos == -1)
                return m_list.AddItem (value, properties);
            
            m_list.SetItem (pos, value, properties);
            return pos;
        }

        public void InsertAndSetProperties
        (
        int index,
        object value,
        ModelRelationshipInfo properties
        )
        {
            m_list.InsertItem (index, value, properties);
        }

        ModelRelationshipInfo IListWithProperties.GetModelRelationshipAt
        (
        int index
        )
        {
            // Explicit interface member, reachable only through IListWithProperties; it reads by
            // position, unlike the lookups by object above.
            return m_list [index].Info;
        }

        public int IndexOf (object value)
            {
            return m_list.IndexOfItem (value);
            }

        public bool IsFixedSize
        {
        get
            {
            return false;
            }
        }

        public void CopyTo
        (
        Array array,
        int index
        )
        {
        throw new System.Exception ("The method or operation is not implemented.");
        }

        public bool IsSynchronized
        {
        get
            {
            return false;
            }
        }

        public object SyncRoot
        {
        get { return this; }
        }      

        public void Remove (object item)
            {
            m_list.Remove (new InfoWrapper (item));
            }

        #region IList<object> Members

        public void Clear()
        {
        m_list.Clear();
        }

        public bool Contains (object item)
            {
            // Membership is decided by the wrapped object's reference identity, as in
            // InfoWrapper.Equals.
            return m_list.Contains (new InfoWrapper (item));
            }

        public Boolean IsReadOnly
        {
        get { return m_list.IsReadOnly; } 

        }

        public void RemoveAt (int index)
            {
            m_list.RemoveAt (index);
            }

        public  object this [int index]
            {
            get
                {
                return m_list [index].Object;
                }
            set
                {
                // Throws through ThrowingPolicy when the index is at or past the end; otherwise
                // the element is replaced and given an empty info, as in InnerCollection.SetItem.
                if (index >= m_list.Count)
                    throw ThrowingPolicy.Apply (new IndexOutOfRangeException());

                m_list.SetItem (index, value);
                }
        }
        #endregion

        public int Count
        {
            get { return m_list.Count; }
        }

        /// <summary>
        /// Main constructor.
        /// </summary>
        public ArrayListWithProperties()
        {
            m_list = new InnerCollection (this);
        }

        #region Enumerable implementation

        public  System.Collections.IEnumerator GetEnumerator()
        {
        // The keys are the wrappers themselves, so enumerating them visits every element;
        // ObjectEnumerator unwraps each one to its object.
        return new ObjectEnumerator (m_list.Keys.GetEnumerator());
        }        
        #endregion

        #region IObjectWithProperties Members

        bool IListWithProperties.SetProperty
        (
        object item,
        String nameProperty,
        int valueProperty
        )
        {
            // These overloads differ only in the value type passed to AddProperty; each returns
            // AddProperty's result unchanged and, being explicit interface members, is reachable
            // only through IListWithProperties.
            return m_list [new InfoWrapper(item)].Info.AddProperty(nameProperty, valueProperty);
        }

        bool IListWithProperties.SetProperty
        (
        object item,
        String nameProperty,
        long valueProperty
        )
        {
            return m_list[new InfoWrapper(item)].Info.AddProperty(nameProperty, valueProperty);
        }

        bool IListWithProperties.SetProperty
        (
        object item,
        String nameProperty,
        string valueProperty
        )
        {
			return m_list [new InfoWrapper(item)].Info.AddProperty(nameProperty, valueProperty);
        }

        bool IListWithProperties.SetProperty
        (
        object item,
        String nameProperty,
        double valueProperty
        )
        {       
            return m_list[new InfoWrapper(item)].Info.AddProperty(nameProperty, valueProperty);
        }
        #endregion
    }
}
