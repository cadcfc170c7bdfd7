// Stand-in for the host's lightweight struct value (Bentley.ECObjects.Lightweight.LightweightStructValue): the value of a
// struct-typed lightweight property, read and written as one native object through the property's type; its members
// are the struct class's properties over the same container.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightStructValue : IECStructValue
    {
        private readonly IECLightweightContainer container;
        private readonly LightweightProperty property;
        private readonly int arrayIndex;
        private object storedValue;

        public LightweightStructValue(IECLightweightContainer container, LightweightProperty property, int arrayIndex)
        {
            this.container = container;
            this.property = property;
            this.arrayIndex = arrayIndex;
        }

        public IECProperty Property
        {
            get { return property; }
        }

        public IECInstance Instance
        {
            get { return container as IECInstance; }
        }

        public IECValueContainer Container
        {
            get { return container; }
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


        public IECType Type
        {
            get { return property.Type; }
        }

        /// <summary>The value kept in the value object itself when the property's type is no lightweight type.</summary>
        public virtual object NativeValue
        {
            get { return storedValue; }
            set { storedValue = value; }
        }

        public virtual bool IsNull
        {
            get
            {
                LightweightType type = property.Type as LightweightType;
                IsNullDelegate isNull = type == null ? null : type.IsNullDelegate;
                if (isNull != null)
                    return isNull(container == null ? null : container.InstanceData, property.PropertyData, arrayIndex, this) == LWIsNullReturnValue.yes;
                return NativeValue == null;
            }
        }

        public virtual bool IsReadOnly
        {
            get { return property.IsReadOnly; }
        }

        public virtual bool TryGetNativeValue(out object nativeValue)
        {
            nativeValue = NativeValue;
            return true;
        }

        public virtual int IntValue
        {
            get { throw new ECObjectsException.CantConvert("Struct", "Int"); }
            set { throw new ECObjectsException.CantConvert("Int", "Struct"); }
        }

        public virtual double DoubleValue
        {
            get { throw new ECObjectsException.CantConvert("Struct", "double"); }
            set { throw new ECObjectsException.CantConvert("double", "Struct"); }
        }

        public virtual string StringValue
        {
            get { object value = NativeValue; return value == null ? null : value.ToString(); }
            set { throw new ECObjectsException.CantConvert("string", "Struct"); }
        }

        public virtual string XmlStringValue
        {
            get { throw new ECObjectsException.CantConvert("Struct", "XmlString"); }
            set { throw new ECObjectsException.CantConvert("XmlString", "Struct"); }
        }

        /// <summary>The member of the struct of that name, over the same container.</summary>
        public IECPropertyValue this[string propertyName]
        {
            get
            {
                IECClass structClass = property.Type as IECClass;
                LightweightProperty member = structClass == null ? null : structClass[propertyName] as LightweightProperty;
                if (member == null)
                    return null;
                LightweightPrimitiveType memberType = member.Type as LightweightPrimitiveType;
                return memberType != null ? memberType.CreateValue(member, container) : new LightweightValue(container, member, arrayIndex);
            }
        }
    }
}
