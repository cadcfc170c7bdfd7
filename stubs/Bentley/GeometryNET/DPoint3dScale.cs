// Stand-in for the host's DPoint3d.Multiply(point, scale) (216_Signals halves a sum of points so): the point scaled
// about the origin.
namespace Bentley.GeometryNET
{
    public static class DPoint3dScale
    {
        extension(DPoint3d)
        {
            public static DPoint3d Multiply(DPoint3d point, double scale)
            {
                return new DPoint3d(point.X * scale, point.Y * scale, point.Z * scale);
            }
        }
    }
}
