// Stand-in for the host's lightweight bool property type (Bentley.ECObjects.Lightweight.LightweightBooleanType): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightBooleanType : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate bool ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out bool value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        public LightweightBooleanType(ValueDelegate getter, SetDelegate setter)
            : base("boolean")
        {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightBooleanType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : this(getter, setter)
        {
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                bool value;
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            }
            return getter(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, -1, propVal, value is string ? bool.Parse((string)value) : System.Convert.ToBoolean(value, System.Globalization.CultureInfo.InvariantCulture));
        }
    }
}
