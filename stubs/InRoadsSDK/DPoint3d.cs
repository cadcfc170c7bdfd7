// Stand-in for the legacy civil SDK's native point record DPoint3d (namespace Bentley.InRoads.Sdk): x, y, z.
namespace Bentley.InRoads.Sdk
{
    public struct DPoint3d
    {
        public double x;
        public double y;
        public double z;
    }
}
