// Stand-in for the host's struct value implementation: a value per property of the struct's class (primitive, struct
// or array values alike, as HostECValues makes them); never null.
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostECStructValue : HostECValue, IECStructValue
    {
        private readonly Dictionary<string, IECPropertyValue> values = new Dictionary<string, IECPropertyValue>();
        private readonly IECClass structClass;

        public HostECStructValue(IECInstance instance, IECProperty property, IECClass structClass)
            : base(instance, property)
        {
            this.structClass = structClass;
        }

        public override string AccessString
        {
            get { return Property == null ? structClass.Name : Property.Name; }
        }

        public IECPropertyValue this[string propertyName]
        {
            get
            {
                IECPropertyValue value;
                if (!values.TryGetValue(propertyName, out value))
                {
                    IECProperty member = structClass[propertyName];
                    if (member == null)
                        throw new ArgumentException("Struct " + structClass.Name + " has no property " + propertyName);
                    value = HostECValues.Create(Instance, member);
                    values.Add(propertyName, value);
                }
                return value;
            }
        }

        /// <summary>The struct's class, whose properties the struct holds.</summary>
        public IECClass StructClass
        {
            get { return structClass; }
        }

        public bool IsNull
        {
            get { return false; }
        }

        public object NativeValue
        {
            get { return this; }
            set { throw new InvalidOperationException("A struct value is set member by member."); }
        }

        public int IntValue { get { throw new InvalidOperationException("A struct has no int value."); } set { throw new InvalidOperationException("A struct has no int value."); } }
        public double DoubleValue { get { throw new InvalidOperationException("A struct has no double value."); } set { throw new InvalidOperationException("A struct has no double value."); } }
        public string StringValue { get { throw new InvalidOperationException("A struct has no string value."); } set { throw new InvalidOperationException("A struct has no string value."); } }
        public string XmlStringValue { get { throw new InvalidOperationException("A struct has no string value."); } }

        public IECType Type
        {
            get { return structClass; }
        }
    }
}
