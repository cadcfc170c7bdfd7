// Stand-in for the host's array value implementation: the values of an array property in order; null until its first
// value is added.
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed partial class HostECArrayValue : HostECValue, IECArrayValue, System.Collections.ICollection
    {
        private readonly List<IECPropertyValue> items = new List<IECPropertyValue>();

        public HostECArrayValue(IECInstance instance, ECArrayProperty property)
            : base(instance, property)
        {
        }

        public int Count
        {
            get { return items.Count; }
        }

        public IECPropertyValue this[int index]
        {
            get { return items[index]; }
        }

        public IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return items.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public IECPropertyValue Add()
        {
            IECClass structClass = Property.Type as IECClass;
            IECPropertyValue item = structClass != null
                ? (IECPropertyValue)new HostECStructValue(Instance, null, structClass)
                : new HostECPropertyValue(Instance, new ECProperty(Property.Name, Property.Type));
            items.Add(item);
            return item;
        }

        public bool IsNull
        {
            get { return items.Count == 0; }
        }

        public object NativeValue
        {
            get { return items; }
            set { throw new InvalidOperationException("An array value is set item by item."); }
        }

        public int IntValue { get { throw new InvalidOperationException("An array has no int value."); } set { throw new InvalidOperationException("An array has no int value."); } }
        public double DoubleValue { get { throw new InvalidOperationException("An array has no double value."); } set { throw new InvalidOperationException("An array has no double value."); } }
        public string StringValue { get { throw new InvalidOperationException("An array has no string value."); } set { throw new InvalidOperationException("An array has no string value."); } }
        public string XmlStringValue { get { throw new InvalidOperationException("An array has no string value."); } }

        public IECType Type
        {
            get { return Property.Type; }
        }
    }
}
