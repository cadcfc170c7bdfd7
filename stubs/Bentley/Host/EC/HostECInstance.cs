// Stand-in for the host's EC instance implementation behind IECInstance: one value a property of its class, null until
// set.
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostECInstance : IECInstance
    {
        private readonly Dictionary<string, HostECPropertyValue> values = new Dictionary<string, HostECPropertyValue>();

        public HostECInstance(IECClass ecClass)
        {
            ClassDefinition = ecClass;
        }

        public IECClass ClassDefinition { get; }

        public IECPropertyValue this[string propertyName]
        {
            get
            {
                IECPropertyValue value = GetPropertyValue(propertyName);
                if (value == null)
                    throw new ArgumentException("Class " + ClassDefinition.Name + " has no property " + propertyName);
                return value;
            }
        }

        public IECPropertyValue GetPropertyValue(string propertyName)
        {
            HostECPropertyValue value;
            if (!values.TryGetValue(propertyName, out value))
            {
                IECProperty property = ClassDefinition[propertyName];
                if (property == null)
                    return null;
                value = new HostECPropertyValue(this, property);
                values.Add(propertyName, value);
            }
            return value;
        }
    }
}
