// Stand-in for the host's lightweight double property type (Bentley.ECObjects.Lightweight.LightweightDoubleType): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDoubleType : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate double ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out double value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        public LightweightDoubleType(ValueDelegate getter, SetDelegate setter)
            : base("double")
        {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightDoubleType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : this(getter, setter)
        {
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                double value;
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            }
            return getter(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, -1, propVal, System.Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture));
        }
    }
}
