// Stand-in for the host's System.DateTime value kept in the value itself (Bentley.ECObjects.Instance.ECDateTimeValue).
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECDateTimeValue : ECPrimitiveValue
    {
        public ECDateTimeValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return System.Convert.ToDateTime(newValue, CultureInfo.InvariantCulture);
        }
    }
}
