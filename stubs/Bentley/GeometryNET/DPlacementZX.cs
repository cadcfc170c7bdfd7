// Stand-in for the host geometry library's placement (Bentley.GeometryNET.DPlacementZX): an origin with the plan axes
// (the parts build it from an origin only).
namespace Bentley.GeometryNET
{
    public struct DPlacementZX
    {
        public DPoint3d Origin;

        public DPlacementZX(DPoint3d origin)
        {
            Origin = origin;
        }
    }
}
