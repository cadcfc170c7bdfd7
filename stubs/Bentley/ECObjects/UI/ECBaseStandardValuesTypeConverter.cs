// Stand-in for the host's base of converters with a list of standard values (Bentley.ECObjects.UI.ECBaseStandardValuesTypeConverter):
// a type converter that offers standard values.
using System.ComponentModel;

namespace Bentley.ECObjects.UI
{
    public class ECBaseStandardValuesTypeConverter : TypeConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }
    }
}
