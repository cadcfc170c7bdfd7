// Stand-in for the host's int value kept in the value itself (Bentley.ECObjects.Instance.ECIntegerValue).
using System.Globalization;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECIntegerValue : ECPrimitiveValue
    {
        public ECIntegerValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return System.Convert.ToInt32(newValue, CultureInfo.InvariantCulture);
        }
    }
}
