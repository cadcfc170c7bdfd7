// Stand-in for the host geometry library's CurveLocationDetail (Bentley.GeometryNET): a point found on a curve.
namespace Bentley.GeometryNET
{
    public class CurveLocationDetail
    {
        public CurveLocationDetail(DPoint3d point)
        {
            Point = point;
        }

        public DPoint3d Point { get; }
    }
}
