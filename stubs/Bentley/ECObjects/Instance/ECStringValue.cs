// Stand-in for the host's string value kept in the value itself (Bentley.ECObjects.Instance.ECStringValue).
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECStringValue : ECPrimitiveValue
    {
        public ECStringValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return System.Convert.ToString(newValue, CultureInfo.InvariantCulture);
        }
    }
}
