// Stand-in for a copy of an EC value (IECPropertyValue.Clone in Bentley.ECObjects.Instance): the property, type and value
// of the original at the time of copying, belonging to no instance; it can be changed without touching the original.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public sealed class DetachedValue : IECPropertyValue
    {
        public DetachedValue(IECPropertyValue original)
        {
            Property = original.Property;
            Type = original.Type;
            AccessString = original.AccessString;
            ArrayIndex = original.ArrayIndex;
            NativeValue = original.IsNull ? null : original.NativeValue;
        }

        public IECProperty Property { get; }
        public IECInstance Instance { get { return null; } }
        public IECValueContainer Container { get { return null; } }
        public string AccessString { get; }
        public int ArrayIndex { get; }
        public IECType Type { get; }
        public object NativeValue { get; set; }

        public bool IsNull
        {
            get { return NativeValue == null; }
        }

        public int IntValue
        {
            get { return System.Convert.ToInt32(NativeValue, System.Globalization.CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public double DoubleValue
        {
            get { return System.Convert.ToDouble(NativeValue, System.Globalization.CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public string StringValue
        {
            get { return NativeValue == null ? null : System.Convert.ToString(NativeValue, System.Globalization.CultureInfo.InvariantCulture); }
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
