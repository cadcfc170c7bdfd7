// Stand-in for the host's lightweight binary property type (Bentley.ECObjects.Lightweight.LightweightBinaryType): values read
// and written by the delegates it is made with (the getter hands the bytes out, the setter takes them by reference, as the
// civil model's binders write them).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightBinaryType : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate void ValueDelegate(out byte[] value, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref byte[] value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out byte[] value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        public LightweightBinaryType(ValueDelegate getter, SetDelegate setter)
            : base("binary")
        {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightBinaryType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : this(getter, setter)
        {
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                byte[] value;
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            }
            byte[] bytes;
            getter(out bytes, instanceData, propertyData, -1, propVal);
            return bytes;
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
            {
                byte[] bytes = (byte[])value;
                setter(instanceData, propertyData, -1, propVal, ref bytes);
            }
        }
    }
}
