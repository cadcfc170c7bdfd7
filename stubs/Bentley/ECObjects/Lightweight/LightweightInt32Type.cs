// Stand-in for the host's lightweight int property type (Bentley.ECObjects.Lightweight.LightweightInt32Type): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightInt32Type : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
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
    }
}
