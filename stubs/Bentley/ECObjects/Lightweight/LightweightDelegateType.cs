// Stand-in for what the host's lightweight primitive property types (Bentley.ECObjects.Lightweight.LightweightInt32Type,
// LightweightStringType, LightweightInt64Type, LightweightDoubleType, LightweightBooleanType, LightweightDateTimeType) have in
// common: values of type T read and written by the delegates the type is made with.
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public abstract class LightweightDelegateType<T> : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate T ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, T value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out T value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;
        private readonly Func<object, T> convert;

        /// <summary>With a try-getter the value is read without throwing: a false answer reads as null.</summary>
        private protected LightweightDelegateType(string name, ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter, Func<object, T> convert)
            : base(name)
        {
            this.getter = getter;
            this.setter = setter;
            this.tryGetter = tryGetter;
            this.convert = convert;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            return ReadValue(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            WriteValue(instanceData, propertyData, -1, propVal, value);
        }

        private protected object ReadValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                T value;
                return tryGetter(instanceData, propertyData, arrayIndex, propVal, out value) ? (object)value : null;
            }
            return getter(instanceData, propertyData, arrayIndex, propVal);
        }

        private protected void WriteValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, arrayIndex, propVal, convert(value));
        }
    }
}
