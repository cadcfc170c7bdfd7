// Stand-in for the host's COM geographic coordinate system (Bentley.Interop.MicroStationDGN.GeographicCoordinateSystem):
// a coordinate system known by its key name.
namespace Bentley.Interop.MicroStationDGN
{
    public partial class GeographicCoordinateSystem
    {
        internal GeographicCoordinateSystem(string keyName)
        {
            KeyName = keyName ?? string.Empty;
        }

        public string KeyName { get; }

        /// <summary>The system's name (its key name).</summary>
        public string Name
        {
            get { return KeyName; }
        }

        /// <summary>Latitude and longitude of a point in master units: the geographic engine's projection, not stood in
        /// for here.</summary>
        public GeoPoint3D LatLongFromMasterUnits(Point3d MasterUnits)
        {
            throw new System.NotSupportedException("The geographic engine (" + KeyName + " to latitude/longitude) is not stood in for");
        }

        public GeoPoint3D LatLongFromMasterUnits(ref Point3d MasterUnits)
        {
            return LatLongFromMasterUnits(MasterUnits);
        }

        /// <summary>Latitude and longitude of a point in the system's cartesian units: the geographic engine's, not stood in
        /// for here.</summary>
        public GeoPoint3D LatLongFromCartesian(ref Point3d Cartesian)
        {
            throw new System.NotSupportedException("The geographic engine (" + KeyName + " to latitude/longitude) is not stood in for");
        }

        /// <summary>The grid scale factor at a point: the geographic engine's, not stood in for here.</summary>
        public double GetGridScale(ref GeoPoint3D Point)
        {
            throw new System.NotSupportedException("The geographic engine (" + KeyName + " grid scale) is not stood in for");
        }
    }
}
