// Stand-in for the host's lightweight array type (Bentley.ECObjects.Lightweight.LightweightArrayType): an array of an
// element type whose count, fixed size, removal and clearing are the caller's delegates on the instance's data (declared
// in the type, each given the instance data, the property data, an index and the array value, as the binders write them).
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightArrayType : LightweightType, IECLightweightType, IECArrayType
    {
        public delegate int CountDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate bool IsFixedSizeDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void RemoveAtDelegate(object instanceData, object propertyData, int index, IECPropertyValue propVal);

        public delegate void ClearDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        private readonly CountDelegate countDelegate;
        private readonly IsFixedSizeDelegate isFixedSizeDelegate;
        private readonly RemoveAtDelegate removeAtDelegate;
        private readonly ClearDelegate clearDelegate;

        public LightweightArrayType(IECLightweightType elementType, CountDelegate countDelegate, IsFixedSizeDelegate isFixedSizeDelegate, RemoveAtDelegate removeAtDelegate, ClearDelegate clearDelegate)
            : base(elementType == null ? "array" : elementType.Name + "[]")
        {
            ElementType = elementType;
            this.countDelegate = countDelegate;
            this.isFixedSizeDelegate = isFixedSizeDelegate;
            this.removeAtDelegate = removeAtDelegate;
            this.clearDelegate = clearDelegate;
        }

        public IECLightweightType ElementType { get; }

        IECType IECArrayType.ElementType
        {
            get { return ElementType; }
        }

        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            throw new ECObjectsException.UnsupportedOperation("CreateValue of " + Name);
        }

        /// <summary>A fixed-size array is one without a remove delegate, unless its own delegate says otherwise.</summary>
        public bool IsFixedSize(object instanceData, object propertyData, IECArrayValue arrayValue)
        {
            if (isFixedSizeDelegate != null)
                return isFixedSizeDelegate(instanceData, propertyData, -1, arrayValue);
            return removeAtDelegate == null;
        }

        public int GetCount(object instanceData, object propertyData, IECArrayValue arrayValue)
        {
            return countDelegate == null ? 0 : countDelegate(instanceData, propertyData, -1, arrayValue);
        }

        public void RemoveAt(object instanceData, object propertyData, int index, IECArrayValue arrayValue)
        {
            if (removeAtDelegate == null)
                throw new ECObjectsException.ArrayFixedSize(Name);
            removeAtDelegate(instanceData, propertyData, index, arrayValue);
        }

        public void Clear(object instanceData, object propertyData, IECArrayValue arrayValue)
        {
            if (clearDelegate != null)
            {
                clearDelegate(instanceData, propertyData, -1, arrayValue);
                return;
            }
            for (int i = GetCount(instanceData, propertyData, arrayValue) - 1; i >= 0; i--)
                RemoveAt(instanceData, propertyData, i, arrayValue);
        }

        /// <summary>The element at the index, through the element type.</summary>
        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return ElementType.GetNativeValue(instanceData, propertyData, arrayIndex, propVal);
        }

        public void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            ElementType.SetNativeValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return ElementType.GetDoubleValue(instanceData, propertyData, arrayIndex, propVal);
        }

        public string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return ElementType.GetXmlStringValue(instanceData, propertyData, arrayIndex, propVal);
        }

        public void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            ElementType.SetStringValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            ElementType.SetXmlStringValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            throw new ECObjectsException.CantConvert("Array", "object");
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            throw new ECObjectsException.CantConvert("object", "Array");
        }
    }
}
