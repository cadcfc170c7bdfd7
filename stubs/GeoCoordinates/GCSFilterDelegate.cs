// Stand-in for the host's coordinate system filter (Bentley.GeoCoordinatesNET.GCSFilterDelegate): false keeps a
// coordinate system out of the pickers' lists.
namespace Bentley.GeoCoordinatesNET
{
    public delegate bool GCSFilterDelegate(BaseGCS gcs);
}
