// Stand-in for the host's double value kept in the value itself (Bentley.ECObjects.Instance.ECDoubleValue).
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECDoubleValue : ECPrimitiveValue
    {
        public ECDoubleValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return System.Convert.ToDouble(newValue, CultureInfo.InvariantCulture);
        }
    }
}
