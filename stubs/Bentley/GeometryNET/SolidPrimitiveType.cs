// Stand-in for the host geometry library's solid primitive kinds (Bentley.GeometryNET.SolidPrimitiveType).
namespace Bentley.GeometryNET
{
    public enum SolidPrimitiveType
    {
        None = 0,
        DgnTorusPipe = 1,
        DgnCone = 2,
        DgnBox = 3,
        DgnSphere = 4,
        DgnExtrusion = 5,
        DgnRotationalSweep = 6,
        DgnRuledSweep = 7,
    }
}
