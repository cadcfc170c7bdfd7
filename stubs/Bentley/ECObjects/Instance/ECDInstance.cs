// Stand-in for the host's EC instance kept in its own memory (Bentley.ECObjects.Instance.ECDInstance): one value per
// property of its class, the base classes' properties included (a primitive null until set, a struct value, an array).
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Schema;
using Bentley.Host.EC;

namespace Bentley.ECObjects.Instance
{
    public abstract class ECDInstance : IECInstance
    {
        /// <summary>Listeners of value changes (the stand-in tells only a lightweight instance's listeners).</summary>
        public event ECPropertyValueChangedHandler ECPropertyValueChanged;

        private readonly Dictionary<string, IECPropertyValue> values = new Dictionary<string, IECPropertyValue>();

        protected ECDInstance(IECClass ecClass)
        {
            ClassDefinition = ecClass;
        }

        public IECClass ClassDefinition { get; }

        /// <summary>A checksum of the class's layout (its name and its properties' names and types, inherited ones included).</summary>
        public int ClassLayoutChecksum
        {
            get
            {
                unchecked
                {
                    int checksum = ClassDefinition.Name.GetHashCode();
                    foreach (IECProperty property in ClassDefinition.Properties(true))
                        checksum = checksum * 31 + (property.Name + ":" + (property.Type == null ? "" : property.Type.Name)).GetHashCode();
                    return checksum;
                }
            }
        }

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
                IECProperty property = ClassDefinition.FindProperty(propertyName);
                if (property == null)
                    return null;
                value = HostECValues.Create(this, property);
                values.Add(propertyName, value);
            }
            return value;
        }
    }
}
