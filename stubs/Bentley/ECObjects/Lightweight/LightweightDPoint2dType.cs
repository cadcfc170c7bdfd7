// Stand-in for the host's lightweight 2D point type (Bentley.ECObjects.Lightweight.LightweightDPoint2dType), for 019's
// published schemas: a point2d property whose value is read and written through the caller's delegates.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDPoint2dType : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate Bentley.GeometryNET.DPoint2d ValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, Bentley.GeometryNET.DPoint2d value);

        private readonly ValueDelegate getter;
        private readonly SetDelegate setter;

        public LightweightDPoint2dType(ValueDelegate getter, SetDelegate setter)
            : base("point2d")
        {
            this.getter = getter;
            this.setter = setter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            return getter(instanceData, propertyData, -1, propVal);
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
                setter(instanceData, propertyData, -1, propVal, (Bentley.GeometryNET.DPoint2d)value);
        }
    }
}
