// Stand-in for the host's lightweight double property type (Bentley.ECObjects.Lightweight.LightweightDoubleType): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDoubleType : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate double ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value);

        private readonly ValueDelegate getter;
        private readonly SetDelegate setter;

        public LightweightDoubleType(ValueDelegate getter, SetDelegate setter)
            : base("double")
        {
            this.getter = getter;
            this.setter = setter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            return getter(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, -1, propVal, System.Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture));
        }
    }
}
