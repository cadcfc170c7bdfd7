// Stand-in for the host's EC instance implementation behind IECInstance: one value a property of its class (a primitive
// value null until set, a struct value, an array value).
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostECInstance : IECInstance
    {
        /// <summary>Listeners of value changes (the stand-in tells only a lightweight instance's listeners).</summary>
        public event ECPropertyValueChangedHandler ECPropertyValueChanged;

        private readonly Dictionary<string, IECPropertyValue> values = new Dictionary<string, IECPropertyValue>();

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
            IECPropertyValue value;
            if (!values.TryGetValue(propertyName, out value))
            {
                IECProperty property = ClassDefinition[propertyName];
                if (property == null)
                    return null;
                value = HostECValues.Create(this, property);
                values.Add(propertyName, value);
            }
            return value;
        }
    }
}
