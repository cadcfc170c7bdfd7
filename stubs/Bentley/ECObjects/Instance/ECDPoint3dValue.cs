// Stand-in for the host's point value kept in the value itself (Bentley.ECObjects.Instance.ECDPoint3dValue).
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECDPoint3dValue : ECPrimitiveValue
    {
        public ECDPoint3dValue(IECProperty property, IECValueContainer container, int arrayIndex)
            : base(property, container, arrayIndex)
        {
        }

        protected override object ToOwnType(object newValue)
        {
            return (Bentley.GeometryNET.DPoint3d)newValue;
        }
    }
}
