// Stand-in for the host's lightweight property value (Bentley.ECObjects.Lightweight.LightweightValue): the value of a
// lightweight property in a container, read and written through the property's primitive type on the container's data.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightValue : IECPropertyValue
    {
        private readonly IECLightweightContainer container;
        private readonly LightweightProperty property;
        private readonly int arrayIndex;

        public LightweightValue(IECLightweightContainer container, LightweightProperty property, int arrayIndex)
        {
            this.container = container;
            this.property = property;
            this.arrayIndex = arrayIndex;
        }

        private LightweightPrimitiveType PrimitiveType
        {
            get { return (LightweightPrimitiveType)property.Type; }
        }

        private object InstanceData
        {
            get { return container == null ? null : container.InstanceData; }
        }

        public IECProperty Property
        {
            get { return property; }
        }

        public IECInstance Instance
        {
            get { return container as IECInstance; }
        }

        public string AccessString
        {
            get { return property.Name; }
        }

        public int ArrayIndex
        {
            get { return arrayIndex; }
        }

        public bool IsNull
        {
            get
            {
                IsNullDelegate isNull = PrimitiveType.IsNullDelegate;
                return isNull != null && isNull(InstanceData, property.PropertyData, arrayIndex, this) == LWIsNullReturnValue.yes;
            }
        }

        public object NativeValue
        {
            get { return IsNull ? null : PrimitiveType.GetNativeValue(InstanceData, property.PropertyData, arrayIndex, this); }
            set { PrimitiveType.SetNativeValue(InstanceData, property.PropertyData, arrayIndex, this, value); }
        }

        public int IntValue
        {
            get { return PrimitiveType.GetIntValue(InstanceData, property.PropertyData, arrayIndex, this); }
            set { PrimitiveType.SetIntValue(InstanceData, property.PropertyData, arrayIndex, this, value); }
        }

        public double DoubleValue
        {
            get { return PrimitiveType.GetDoubleValue(InstanceData, property.PropertyData, arrayIndex, this); }
            set { PrimitiveType.SetDoubleValue(InstanceData, property.PropertyData, arrayIndex, this, value); }
        }

        public string StringValue
        {
            get { return IsNull ? null : PrimitiveType.GetStringValue(InstanceData, property.PropertyData, arrayIndex, this); }
            set { PrimitiveType.SetStringValue(InstanceData, property.PropertyData, arrayIndex, this, value); }
        }

        public string XmlStringValue
        {
            get { return IsNull ? null : PrimitiveType.GetXmlStringValue(InstanceData, property.PropertyData, arrayIndex, this); }
        }

        public IECType Type
        {
            get { return property.Type; }
        }
    }
}
