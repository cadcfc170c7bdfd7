// Stand-in for the host's value of a lightweight property: read and written through the property type's delegates on
// the instance's data; null when the type's null check says so.
using System;
using System.Globalization;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostLightweightPropertyValue : IECPropertyValue
    {
        private readonly HostLightweightInstance instance;
        private readonly LightweightProperty property;

        public HostLightweightPropertyValue(HostLightweightInstance instance, LightweightProperty property)
        {
            this.instance = instance;
            this.property = property;
        }

        private LightweightType Type
        {
            get { return (LightweightType)property.Type; }
        }

        public IECProperty Property
        {
            get { return property; }
        }

        public IECInstance Instance
        {
            get { return instance; }
        }

        public IECValueContainer Container
        {
            get { return instance; }
        }

        public int ArrayIndex
        {
            get { return -1; }
        }

        public ECValueList ContainedValues
        {
            get { return ECValueList.Of(this); }
        }

        public string AccessString
        {
            get { return property.Name; }
        }

        public bool IsNull
        {
            get
            {
                IsNullDelegate isNull = Type.IsNullDelegate;
                return isNull != null && isNull(instance.InstanceData, property.PropertyData, -1, this) == LWIsNullReturnValue.yes;
            }
        }

        public object NativeValue
        {
            get { return IsNull ? null : Type.GetValue(instance.InstanceData, property.PropertyData, this); }
            set { Type.SetValue(instance.InstanceData, property.PropertyData, this, value); }
        }

        public int IntValue
        {
            get { object v = NativeValue; return v == null ? 0 : Convert.ToInt32(v, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public double DoubleValue
        {
            get { object v = NativeValue; return v == null ? 0 : Convert.ToDouble(v, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public string StringValue
        {
            get { object v = NativeValue; return v == null ? null : Convert.ToString(v, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public string XmlStringValue
        {
            get { return StringValue; }
        }

        IECType IECPropertyValue.Type
        {
            get { return property.Type; }
        }
    }
}
