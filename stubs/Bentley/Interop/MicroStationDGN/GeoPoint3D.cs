// Stand-in for the host's COM geographic point (Bentley.Interop.MicroStationDGN.GeoPoint3D): longitude, latitude and
// elevation.
namespace Bentley.Interop.MicroStationDGN
{
    public struct GeoPoint3D
    {
        public double Longitude;
        public double Latitude;
        public double Elevation;
    }
}
