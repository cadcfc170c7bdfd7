// Stand-in for the legacy civil SDK's native point record DPoint2d (namespace Bentley.InRoads.Sdk): x, y.
namespace Bentley.InRoads.Sdk
{
    public struct DPoint2d
    {
        public double x;
        public double y;
    }
}
