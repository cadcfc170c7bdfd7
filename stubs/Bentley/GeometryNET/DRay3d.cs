// Stand-in for the host geometry library's ray (Bentley.GeometryNET.DRay3d): an origin and a direction, here from an
// origin towards a target point.
namespace Bentley.GeometryNET
{
    public struct DRay3d
    {
        public DPoint3d Origin;
        public DVector3d Direction;

        public DRay3d(DPoint3d origin, DPoint3d target)
        {
            Origin = origin;
            Direction = target - origin;
        }
    }
}
