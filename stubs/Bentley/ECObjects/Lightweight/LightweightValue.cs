// Stand-in for the host's lightweight property value (Bentley.ECObjects.Lightweight.LightweightValue): the value of a
// lightweight property in a container, read and written through the property's primitive type on the container's data.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightValue : IECPropertyValue
    {
        private readonly IECValueContainer container;
        private readonly LightweightProperty property;
        private int arrayIndex;

        public LightweightValue(IECValueContainer container, LightweightProperty property, int arrayIndex)
        {
            this.container = container;
            this.property = property;
            this.arrayIndex = arrayIndex;
        }

        private LightweightPrimitiveType PrimitiveType
        {
            get { return property.Type as LightweightPrimitiveType; }
        }

        private LightweightType PlainType
        {
            get { return (LightweightType)property.Type; }
        }

        /// <summary>The caller's object the container reads its values from.</summary>
        protected object InstanceData
        {
            get { return LightweightContainers.InstanceDataOf(container); }
        }

        public IECValueContainer Container
        {
            get { return container; }
        }

        public IECProperty Property
        {
            get { return property; }
        }

        public IECInstance Instance
        {
            get { return LightweightContainers.InstanceOf(container); }
        }

        public string AccessString
        {
            get { return property.Name; }
        }

        public int ArrayIndex
        {
            get { return arrayIndex; }
        }
        public ECValueList ContainedValues
        {
            get { return ECValueList.Of(this); }
        }


        /// <summary>Points this value at another member of its array.</summary>
        public void SetArrayIndex(int index)
        {
            arrayIndex = index;
        }

        public virtual bool IsNull
        {
            get
            {
                IsNullDelegate isNull = PlainType.IsNullDelegate;
                return isNull != null && isNull(InstanceData, property.PropertyData, arrayIndex, this) == LWIsNullReturnValue.yes;
            }
        }

        public virtual object NativeValue
        {
            get
            {
                if (IsNull)
                    return null;
                return PrimitiveType != null ? PrimitiveType.GetNativeValue(InstanceData, property.PropertyData, arrayIndex, this) : PlainType.GetValue(InstanceData, property.PropertyData, this);
            }
            set
            {
                if (PrimitiveType != null)
                    PrimitiveType.SetNativeValue(InstanceData, property.PropertyData, arrayIndex, this, value);
                else
                    PlainType.SetValue(InstanceData, property.PropertyData, this, value);
            }
        }

        public virtual int IntValue
        {
            get { return PrimitiveType != null ? PrimitiveType.GetIntValue(InstanceData, property.PropertyData, arrayIndex, this) : System.Convert.ToInt32(NativeValue, System.Globalization.CultureInfo.InvariantCulture); }
            set { if (PrimitiveType != null) PrimitiveType.SetIntValue(InstanceData, property.PropertyData, arrayIndex, this, value); else NativeValue = value; }
        }

        public virtual double DoubleValue
        {
            get { return PrimitiveType != null ? PrimitiveType.GetDoubleValue(InstanceData, property.PropertyData, arrayIndex, this) : System.Convert.ToDouble(NativeValue, System.Globalization.CultureInfo.InvariantCulture); }
            set { if (PrimitiveType != null) PrimitiveType.SetDoubleValue(InstanceData, property.PropertyData, arrayIndex, this, value); else NativeValue = value; }
        }

        public virtual string StringValue
        {
            get
            {
                if (IsNull)
                    return null;
                return PrimitiveType != null ? PrimitiveType.GetStringValue(InstanceData, property.PropertyData, arrayIndex, this) : System.Convert.ToString(NativeValue, System.Globalization.CultureInfo.InvariantCulture);
            }
            set { if (PrimitiveType != null) PrimitiveType.SetStringValue(InstanceData, property.PropertyData, arrayIndex, this, value); else NativeValue = value; }
        }

        public virtual string XmlStringValue
        {
            get { return IsNull ? null : PrimitiveType != null ? PrimitiveType.GetXmlStringValue(InstanceData, property.PropertyData, arrayIndex, this) : StringValue; }
            set { if (PrimitiveType != null) PrimitiveType.SetXmlStringValue(InstanceData, property.PropertyData, arrayIndex, this, value); else StringValue = value; }
        }

        /// <summary>Read-only when the property is, or when the type's read-only check says so.</summary>
        public virtual bool IsReadOnly
        {
            get
            {
                if (property.IsReadOnly)
                    return true;
                ReadOnlyDelegate isReadOnly = PlainType.IsReadOnlyDelegate;
                return isReadOnly != null && isReadOnly(InstanceData, property.PropertyData, arrayIndex, this);
            }
        }

        public virtual bool TryGetNativeValue(out object nativeValue)
        {
            nativeValue = NativeValue;
            return true;
        }

        public IECType Type
        {
            get { return property.Type; }
        }
    }
}
