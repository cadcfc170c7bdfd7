// Stand-in for the host's property pane converter with EC-aware text conversion
// (Bentley.ECObjects.UI.ECCustomFormatTypeConverter): the pane converts a value to and from text through the
// value-aware members; by default those use the plain conversion of the value.
using System.ComponentModel;
using System.Globalization;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public abstract class ECCustomFormatTypeConverter : TypeConverter
    {
        public virtual string ConvertToString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, object value)
        {
            return value == null ? "" : System.Convert.ToString(value, culture ?? CultureInfo.CurrentCulture);
        }

        public virtual bool CanConvertFromString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex)
        {
            return true;
        }

        public virtual object ConvertFromString(IECPropertyValue propVal, ECEnumerablePropertyDescriptor propertyDescriptor, int coordinateIndex, CultureInfo culture, string value)
        {
            return value;
        }
    }
}
