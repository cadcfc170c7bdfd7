// Stand-in for the host's COM point record under the interop's older namespace (MicroStationDGN.Point3d).
namespace MicroStationDGN
{
    public struct Point3d
    {
        public double X;
        public double Y;
        public double Z;
    }
}
