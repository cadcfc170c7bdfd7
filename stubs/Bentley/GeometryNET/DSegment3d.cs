// Stand-in for the host geometry library's line segment (Bentley.GeometryNET.DSegment3d): its two end points.
namespace Bentley.GeometryNET
{
    public struct DSegment3d
    {
        public DPoint3d StartPoint;
        public DPoint3d EndPoint;

        public DSegment3d(DPoint3d start, DPoint3d end)
        {
            StartPoint = start;
            EndPoint = end;
        }
    }
}
