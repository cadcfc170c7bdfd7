// Stand-in for the host's lightweight int property type (Bentley.ECObjects.Lightweight.LightweightInt32Type): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightInt32Type : LightweightType, IECLightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate int ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out int value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        public LightweightInt32Type(ValueDelegate getter, SetDelegate setter)
            : base("int")
        {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightInt32Type(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : this(getter, setter)
        {
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                int value;
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            }
            return getter(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, -1, propVal, System.Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture));
        }

        // As an array's element type: the value at an index, through the same delegates.
        public object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                int value;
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
                setter(instanceData, propertyData, arrayIndex, propVal, System.Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture));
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
