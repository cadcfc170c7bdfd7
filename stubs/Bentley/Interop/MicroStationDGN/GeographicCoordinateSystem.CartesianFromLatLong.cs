// Stand-in for the host's COM GeographicCoordinateSystem.CartesianFromLatLong, for 194_ORDGeotechnicalTools: the
// geographic engine's projection, not stood in for here (as LatLongFromCartesian).
namespace Bentley.Interop.MicroStationDGN
{
    public partial class GeographicCoordinateSystem
    {
        public Point3d CartesianFromLatLong(ref GeoPoint3D LatLong)
        {
            throw new System.NotSupportedException("The geographic engine (latitude/longitude to " + KeyName + ") is not stood in for");
        }
    }
}
