// Stand-in for the host's lightweight point property type (Bentley.ECObjects.Lightweight.LightweightDPoint3dType): values read
// and written by the delegates it is made with.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDPoint3dType : LightweightType, Bentley.ECObjects.Schema.IECPrimitiveType
    {
        public delegate void ValueDelegate(out Bentley.GeometryNET.DPoint3d value, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal);

        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref Bentley.GeometryNET.DPoint3d value);

        public delegate bool TryValueDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, out Bentley.GeometryNET.DPoint3d value);

        private readonly ValueDelegate getter;
        private readonly TryValueDelegate tryGetter;
        private readonly SetDelegate setter;

        public LightweightDPoint3dType(ValueDelegate getter, SetDelegate setter)
            : base("point3d")
        {
            this.getter = getter;
            this.setter = setter;
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightDPoint3dType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : this(getter, setter)
        {
            this.tryGetter = tryGetter;
        }

        internal override object GetValue(object instanceData, object propertyData, IECPropertyValue propVal)
        {
            if (tryGetter != null)
            {
                Bentley.GeometryNET.DPoint3d value;
                return tryGetter(instanceData, propertyData, -1, propVal, out value) ? (object)value : null;
            }
            Bentley.GeometryNET.DPoint3d point;
            getter(out point, instanceData, propertyData, -1, propVal);
            return point;
        }

        internal override void SetValue(object instanceData, object propertyData, IECPropertyValue propVal, object value)
        {
            if (setter != null)
            {
                Bentley.GeometryNET.DPoint3d point = (Bentley.GeometryNET.DPoint3d)value;
                setter(instanceData, propertyData, -1, propVal, ref point);
            }
        }
    }
}
