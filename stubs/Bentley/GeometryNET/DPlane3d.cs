// Stand-in for the host's plane (Bentley.GeometryNET.DPlane3d): an origin and a normal.
namespace Bentley.GeometryNET
{
    public struct DPlane3d
    {
        public DPoint3d Origin;
        public DVector3d Normal;

        public DPlane3d(DPoint3d origin, DVector3d normal)
        {
            Origin = origin;
            Normal = normal;
        }
    }
}
