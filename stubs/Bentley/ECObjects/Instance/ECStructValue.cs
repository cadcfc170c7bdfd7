// Stand-in for the host's struct value kept in the value itself (Bentley.ECObjects.Instance.ECStructValue): a value of
// each member of the struct class, made on first request.
using System.Collections.Generic;
using Bentley.ECObjects.Schema;
using Bentley.Host.EC;

namespace Bentley.ECObjects.Instance
{
    public class ECStructValue : IECStructValue
    {
        private readonly Dictionary<string, IECPropertyValue> members = new Dictionary<string, IECPropertyValue>();

        public ECStructValue(IECProperty property, IECValueContainer container, int arrayIndex)
        {
            Property = property;
            Container = container;
            ArrayIndex = arrayIndex;
        }

        public IECProperty Property { get; }
        public IECValueContainer Container { get; }
        public int ArrayIndex { get; }

        public IECInstance Instance
        {
            get { return Container as IECInstance ?? (Container as IECPropertyValue)?.Instance; }
        }

        public string AccessString
        {
            get { return Property.Name; }
        }

        public IECType Type
        {
            get { return Property.Type; }
        }

        public IECPropertyValue this[string propertyName]
        {
            get
            {
                IECPropertyValue value;
                if (!members.TryGetValue(propertyName, out value))
                {
                    IECClass structClass = Property.Type as IECClass;
                    IECProperty member = structClass == null ? null : structClass.FindProperty(propertyName);
                    if (member == null)
                        return null;
                    value = HostECValues.Create(Instance, member);
                    members.Add(propertyName, value);
                }
                return value;
            }
        }

        public bool IsNull
        {
            get { return members.Count == 0; }
        }

        public object NativeValue
        {
            get { return this; }
            set { throw new ECObjectsException.CantConvert("object", "Struct"); }
        }

        public int IntValue
        {
            get { throw new ECObjectsException.CantConvert("Struct", "Int"); }
            set { throw new ECObjectsException.CantConvert("Int", "Struct"); }
        }

        public double DoubleValue
        {
            get { throw new ECObjectsException.CantConvert("Struct", "double"); }
            set { throw new ECObjectsException.CantConvert("double", "Struct"); }
        }

        public string StringValue
        {
            get { return Property.Name; }
            set { throw new ECObjectsException.CantConvert("string", "Struct"); }
        }

        public string XmlStringValue
        {
            get { throw new ECObjectsException.CantConvert("Struct", "XmlString"); }
        }

        public ECValueList ContainedValues
        {
            get { return ECValueList.Of(this); }
        }
    }
}
