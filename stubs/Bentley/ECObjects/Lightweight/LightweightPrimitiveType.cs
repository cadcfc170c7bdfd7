// Stand-in for the host's lightweight primitive type (Bentley.ECObjects.Lightweight.LightweightPrimitiveType): a value
// type whose derived classes read and write the value on the instance's own data, natively or as text/int/double.
using System;
using System.Globalization;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public abstract class LightweightPrimitiveType : LightweightType, IECLightweightType, IECPrimitiveType
    {
        protected LightweightPrimitiveType(string name)
            : base(name)
        {
        }

        public abstract Type NativeCLRType { get; }

        private string displayLabel;

        public virtual string DisplayLabel
        {
            get { return displayLabel ?? Name; }
            set { displayLabel = value; }
        }

        public virtual bool IsDisplayLabelDefined
        {
            get { return false; }
        }

        /// <summary>A value of the property in that container, read and written through this type.</summary>
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            return new LightweightValue(container as IECLightweightContainer, property as LightweightProperty, -1);
        }

        public virtual IECPropertyValue CreateArrayMember(IECArrayValue owningArray, int arrayIndex)
        {
            throw new NotSupportedException("array members of " + Name);
        }

        public virtual bool CanOverride(IECType overrideType)
        {
            return overrideType != null && overrideType.Name == Name;
        }

        public virtual void Dump(System.IO.TextWriter output, string linePrefix)
        {
            output.WriteLine(linePrefix + Name);
        }

        public abstract object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public abstract void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value);

        public virtual string GetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return Convert.ToString(GetNativeValue(instanceData, propertyData, arrayIndex, propVal), CultureInfo.InvariantCulture);
        }

        public virtual void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            SetNativeValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public virtual int GetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return Convert.ToInt32(GetNativeValue(instanceData, propertyData, arrayIndex, propVal), CultureInfo.InvariantCulture);
        }

        public virtual void SetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            SetNativeValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public virtual double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return Convert.ToDouble(GetNativeValue(instanceData, propertyData, arrayIndex, propVal), CultureInfo.InvariantCulture);
        }

        public virtual void SetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            SetNativeValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public virtual string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return GetStringValue(instanceData, propertyData, arrayIndex, propVal);
        }

        public virtual void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            SetStringValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public virtual bool TryGetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out object nativeValue)
        {
            nativeValue = GetNativeValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        public virtual bool TryGetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string stringValue)
        {
            stringValue = GetStringValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        public virtual bool TryGetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string stringValue)
        {
            stringValue = GetXmlStringValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        public virtual bool TryGetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out int intValue)
        {
            intValue = GetIntValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        public virtual bool TryGetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out double doubleValue)
        {
            doubleValue = GetDoubleValue(instanceData, propertyData, arrayIndex, propVal);
            return true;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            return GetNativeValue(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            SetNativeValue(instanceData, propertyData, -1, propVal, value);
        }
    }
}
