// Stand-in for the host's lightweight point property type (Bentley.ECObjects.Lightweight.LightweightDPoint3dType): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDPoint3dType : LightweightRefDelegateType<Bentley.GeometryNET.DPoint3d>
    {
        public LightweightDPoint3dType(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightDPoint3dType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("point3d", getter, setter, tryGetter)
        {
        }
    }
}
