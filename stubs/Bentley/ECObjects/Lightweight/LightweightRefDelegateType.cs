// Stand-in for what the host's lightweight binary and point property types (Bentley.ECObjects.Lightweight.LightweightBinaryType,
// LightweightDPoint3dType) have in common: values of type T read and written by the delegates the type is made with (the
// getter hands the value out, the setter takes it by reference).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public abstract class LightweightRefDelegateType<T> : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate void ValueDelegate(out T value, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref T value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out T value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        /// <summary>With a try-getter the value is read without throwing: a false answer reads as null.</summary>
        private protected LightweightRefDelegateType(string name, ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base(name)
        {
            this.getter = getter;
            this.setter = setter;
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            T value;
            if (tryGetter != null)
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            getter(out value, instanceData, propertyData, -1, propVal);
            return value;
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
            {
                T typed = (T)value;
                setter(instanceData, propertyData, -1, propVal, ref typed);
            }
        }
    }
}
