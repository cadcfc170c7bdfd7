// Stand-in for the host's COM raster geo-reference information (Bentley.Interop.MicroStationDGN.Raster.GeoReferenceInformation):
// the raster's lower-left origin and its extent (width X, height Y) in master units.
namespace Bentley.Interop.MicroStationDGN
{
    public interface RasterGeoReferenceInformation
    {
        Point3d Origin { get; }
        Point3d Extent { get; }
    }
}
