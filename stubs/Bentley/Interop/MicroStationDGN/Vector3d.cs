// Stand-in for the host's COM vector (Bentley.Interop.MicroStationDGN.Vector3d), for 197_PavementMarkingTool's label
// placement: a direction with its three components.
namespace Bentley.Interop.MicroStationDGN
{
    public struct Vector3d
    {
        public double X;
        public double Y;
        public double Z;
    }
}
