// Stand-in for the host's lightweight string property type (Bentley.ECObjects.Lightweight.LightweightStringType): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightStringType : LightweightType, IECLightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate string ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out string value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        public LightweightStringType(ValueDelegate getter, SetDelegate setter)
            : base("string")
        {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightStringType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : this(getter, setter)
        {
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                string value;
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            }
            return getter(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, -1, propVal, System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
        }

        // As an array's element type: the value at an index, through the same delegates.
        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                string value;
                return tryGetter(instanceData, propertyData, arrayIndex, propVal, out value) ? (object)value : null;
            }
            return getter(instanceData, propertyData, arrayIndex, propVal);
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
            if (setter != null)
                setter(instanceData, propertyData, arrayIndex, propVal, System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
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
