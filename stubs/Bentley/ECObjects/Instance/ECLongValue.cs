// Stand-in for the host's long value kept in the value itself (Bentley.ECObjects.Instance.ECLongValue).
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECLongValue : ECPrimitiveValue
    {
        public ECLongValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return System.Convert.ToInt64(newValue, CultureInfo.InvariantCulture);
        }
    }
}
