// Stand-in for the host's bool value kept in the value itself (Bentley.ECObjects.Instance.ECBooleanValue).
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECBooleanValue : ECPrimitiveValue
    {
        public ECBooleanValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return System.Convert.ToBoolean(newValue, CultureInfo.InvariantCulture);
        }
    }
}
