// Stand-in for the host's EC property value implementation: the value kept in the type of its property (double, int,
// boolean or string; an attribute's list value as it is); the typed accessors convert.
using System;
using System.Globalization;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public sealed class HostECPropertyValue : HostECValue, IECPropertyValue
    {
        private object value;

        public HostECPropertyValue(IECInstance instance, IECProperty property)
            : base(instance, property)
        {
        }

        public bool IsNull
        {
            get { return value == null; }
        }

        public object NativeValue
        {
            get { return value; }
            set { this.value = value == null ? null : Convert(value); }
        }

        public int IntValue
        {
            get { return value == null ? 0 : System.Convert.ToInt32(value, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        public double DoubleValue
        {
            get { return value == null ? 0 : System.Convert.ToDouble(value, CultureInfo.InvariantCulture); }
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

        public IECType Type
        {
            get { return Property.Type; }
        }

        private object Convert(object input)
        {
            switch (Property.Type == null ? "string" : Property.Type.Name)
            {
                case "double": return System.Convert.ToDouble(input, CultureInfo.InvariantCulture);
                case "int": return System.Convert.ToInt32(input, CultureInfo.InvariantCulture);
                case "boolean":
                    if (input is string)
                        return bool.Parse((string)input);
                    return System.Convert.ToBoolean(input, CultureInfo.InvariantCulture);
                case "dateTime": return System.Convert.ToDateTime(input, CultureInfo.InvariantCulture);
                case "object": return input;
                default: return System.Convert.ToString(input, CultureInfo.InvariantCulture);
            }
        }
    }
}
