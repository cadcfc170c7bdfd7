// Stand-in for the host's value of a primitive property kept in the value itself (the base of Bentley.ECObjects.Instance's
// ECDoubleValue, ECIntegerValue, ...): null until set; a set value is converted to the value's own type.
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public abstract class ECPrimitiveValue : IECPropertyValue
    {
        private object value;

        protected ECPrimitiveValue(IECProperty property, IECValueContainer container, int arrayIndex)
        {
            Property = property;
            Container = container;
            ArrayIndex = arrayIndex;
        }

        public IECProperty Property { get; }
        public IECValueContainer Container { get; }
        public int ArrayIndex { get; }

        public IECInstance Instance
        {
            get { return Container as IECInstance ?? (Container as IECPropertyValue)?.Instance; }
        }

        public string AccessString
        {
            get { return Property == null ? null : Property.Name; }
        }

        public IECType Type
        {
            get { return Property == null ? null : Property.Type; }
        }

        public bool IsNull
        {
            get { return value == null; }
        }

        /// <summary>The value converted to the value's type (null stays null).</summary>
        protected abstract object ToOwnType(object newValue);

        public object NativeValue
        {
            get { return value; }
            set { this.value = value == null ? null : ToOwnType(value); }
        }

        public int IntValue
        {
            get { return System.Convert.ToInt32(value, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public double DoubleValue
        {
            get { return System.Convert.ToDouble(value, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public string StringValue
        {
            get { return value == null ? null : System.Convert.ToString(value, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public string XmlStringValue
        {
            get { return StringValue; }
        }

        public ECValueList ContainedValues
        {
            get { return ECValueList.Of(this); }
        }
    }
}
