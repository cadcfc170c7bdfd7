// Stand-in for members of the host's EC property value (IECPropertyValue.IsArray, ContainedValues, TryGetStringValue,
// TryGetDoubleValue), given to every value through its interface: an array's members or a struct's values in order
// (none for a primitive value); the value as text or a number, false when it is null or has none (a struct, an array,
// text that is no number).
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public static class ECPropertyValueMembers
    {
        extension(IECPropertyValue value)
        {
            public bool IsArray
            {
                get { return value is IECArrayValue; }
            }

            public IEnumerable<IECPropertyValue> ContainedValues
            {
                get
                {
                    IECArrayValue array = value as IECArrayValue;
                    if (array != null)
                        return Enumerable.Range(0, array.Count).Select(i => array[i]).ToList();
                    IECStructValue structValue = value as IECStructValue;
                    IECClass structClass = value.Type as IECClass;
                    if (structValue != null && structClass != null)
                        return structClass.Select(p => structValue[p.Name]).ToList();
                    return new IECPropertyValue[0];
                }
            }

            public bool TryGetStringValue(out string stringValue)
            {
                stringValue = null;
                if (value.IsNull || value.IsArray || value is IECStructValue)
                    return false;
                stringValue = value.StringValue;
                return stringValue != null;
            }

            public bool TryGetDoubleValue(out double doubleValue)
            {
                doubleValue = 0;
                string text;
                return value.TryGetStringValue(out text)
                    && double.TryParse(text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out doubleValue);
            }
        }
    }
}
