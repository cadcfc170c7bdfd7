// Stand-in for the host geometry library's point negation (Bentley.GeometryNET.DPoint3d unary minus), for
// 197_PavementMarkingTool's end cap rotation about a pivot.
namespace Bentley.GeometryNET
{
    public partial struct DPoint3d
    {
        public static DPoint3d operator -(DPoint3d point)
        {
            return new DPoint3d(-point.X, -point.Y, -point.Z);
        }
    }
}
