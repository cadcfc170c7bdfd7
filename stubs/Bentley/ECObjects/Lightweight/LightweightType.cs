// Stand-in for the host's lightweight property type (Bentley.ECObjects.Lightweight.LightweightType): a value type whose
// values are read and written by delegates on the instance's own data (LightweightClass.CreateInstance).
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public abstract class LightweightType : IECType
    {
        protected LightweightType(string name)
        {
            Name = name;
        }

        public string Name { get; }

        /// <summary>Asked before a value is read; null means never null.</summary>
        public IsNullDelegate IsNullDelegate { get; set; }

        /// <summary>Asked whether a value may be written; null means always writable.</summary>
        public ReadOnlyDelegate IsReadOnlyDelegate { get; set; }

        /// <summary>True when the null check says the value is null (never without a null check).</summary>
        protected bool IsNull(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            return IsNullDelegate != null && IsNullDelegate(instanceData, propertyData, arrayIndex, propVal) == LWIsNullReturnValue.yes;
        }

        /// <summary>A value of the property in that container, read and written through this type.</summary>
        public virtual IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            return new LightweightValue(container, property as LightweightProperty, -1);
        }

        internal abstract object GetValue(object instanceData, object propertyData, IECPropertyValue propVal);

        internal abstract void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value);
    }
}
