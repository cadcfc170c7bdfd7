// Stand-in for what the host's lightweight int and string property types (Bentley.ECObjects.Lightweight.LightweightInt32Type,
// LightweightStringType) add as an array's element type: the value at an index, through the same delegates.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public abstract class LightweightArrayElementDelegateType<T> : LightweightDelegateType<T>, IECLightweightType
    {
        private protected LightweightArrayElementDelegateType(string name, ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter, System.Func<object, T> convert)
            : base(name, getter, setter, tryGetter, convert)
        {
        }

        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return ReadValue(instanceData, propertyData, arrayIndex, propVal);
        }

        public double GetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return System.Convert.ToDouble(GetNativeValue(instanceData, propertyData, arrayIndex, propVal), System.Globalization.CultureInfo.InvariantCulture);
        }

        public string GetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return System.Convert.ToString(GetNativeValue(instanceData, propertyData, arrayIndex, propVal), System.Globalization.CultureInfo.InvariantCulture);
        }

        public void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            WriteValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            SetNativeValue(instanceData, propertyData, arrayIndex, propVal, value);
        }

        public void SetXmlStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            SetNativeValue(instanceData, propertyData, arrayIndex, propVal, value);
        }
    }
}
