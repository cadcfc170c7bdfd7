// Stand-in for the host's lightweight instance behind LightweightClass.CreateInstance: each value of a lightweight
// property is read and written through its type's delegates on the instance's data; other properties keep a value.
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostLightweightInstance : LightweightInstance
    {
        private readonly Dictionary<string, IECPropertyValue> values = new Dictionary<string, IECPropertyValue>();

        public HostLightweightInstance(IECClass ecClass, object instanceData)
        {
            ClassDefinition = ecClass;
            InstanceData = instanceData;
        }

        public override IECClass ClassDefinition { get; }

        public override object InstanceData { get; set; }

        public override IECPropertyValue this[string propertyName]
        {
            get
            {
                IECPropertyValue value = GetPropertyValue(propertyName);
                if (value == null)
                    throw new ArgumentException("Class " + ClassDefinition.Name + " has no property " + propertyName);
                return value;
            }
        }

        public override IECPropertyValue GetPropertyValue(string propertyName)
        {
            IECPropertyValue value;
            if (!values.TryGetValue(propertyName, out value))
            {
                IECProperty property = ClassDefinition[propertyName];
                if (property == null)
                    return null;
                LightweightProperty lightweight = property as LightweightProperty;
                value = lightweight != null ? (IECPropertyValue)new HostLightweightPropertyValue(this, lightweight) : new HostECPropertyValue(this, property);
                values.Add(propertyName, value);
            }
            return value;
        }
    }
}
