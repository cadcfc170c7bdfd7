// Stand-in for the host's array value (Bentley.ECObjects.Instance.ECArrayValue): the value of an array property in a
// container; its member wrappers are kept in a list a derived class may keep shorter than the array's count.
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public abstract class ECArrayValue : IECArrayValue, IEnumerable<IECPropertyValue>
    {
        protected List<IECPropertyValue> m_entriesArray = new List<IECPropertyValue>();

        protected ECArrayValue(IECProperty property, IECValueContainer container)
        {
            Property = property;
            Container = container;
        }

        public IECProperty Property { get; }

        public IECValueContainer Container { get; }

        public IECInstance Instance
        {
            get { return Container as IECInstance; }
        }

        public string AccessString
        {
            get { return Property.Name; }
        }

        public IECType Type
        {
            get { return Property.Type; }
        }

        public int ArrayIndex
        {
            get { return -1; }
        }
        public ECValueList ContainedValues
        {
            get { return ECValueList.Of(this); }
        }


        public virtual bool IsFixedSize
        {
            get { return false; }
        }

        /// <summary>The number of member wrappers kept.</summary>
        public virtual int Count
        {
            get { return m_entriesArray.Count; }
        }

        public virtual IECPropertyValue this[int index]
        {
            get { return index < m_entriesArray.Count ? m_entriesArray[index] : null; }
        }

        public virtual IECPropertyValue Add()
        {
            throw new ECObjectsException.UnsupportedOperation("Add to " + Property.Name);
        }

        public virtual void Clear()
        {
            m_entriesArray.Clear();
        }

        public virtual void RemoveAt(int index)
        {
            m_entriesArray.RemoveAt(index);
        }

        public virtual IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return m_entriesArray.GetEnumerator();
        }

        public virtual IEnumerator<IECPropertyValue> GetEnumerator(bool includeAll)
        {
            return GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public bool IsNull
        {
            get { return Count == 0; }
        }

        public object NativeValue
        {
            get { return this; }
            set { throw new ECObjectsException.CantConvert("object", "Array"); }
        }

        public int IntValue
        {
            get { throw new ECObjectsException.CantConvert("Array", "int"); }
            set { throw new ECObjectsException.CantConvert("int", "Array"); }
        }

        public double DoubleValue
        {
            get { throw new ECObjectsException.CantConvert("Array", "double"); }
            set { throw new ECObjectsException.CantConvert("double", "Array"); }
        }

        public string StringValue
        {
            get { return Property.Name + "[" + Count + "]"; }
            set { throw new ECObjectsException.CantConvert("string", "Array"); }
        }

        public string XmlStringValue
        {
            get { throw new ECObjectsException.CantConvert("Array", "XmlString"); }
        }
    }
}
