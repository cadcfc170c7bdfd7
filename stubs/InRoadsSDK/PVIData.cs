// Stand-in for the legacy civil SDK's native vertical intersection record PVIData (namespace Bentley.InRoads.Sdk): the fields the
// SDK fills for a vertical curve.
namespace Bentley.InRoads.Sdk
{
    public struct PVIData
    {
        public double station;
        public double elevation;
        public double radius;
        public double fwdTangent;
        public double bkTangent;
        public int type;
    }
}
