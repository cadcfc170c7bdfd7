// Stand-in for the host's COM raster extended information (Bentley.Interop.MicroStationDGN.Raster.ExtendedInformation):
// the raster's selection, which Rasters.Detach acts on.
namespace Bentley.Interop.MicroStationDGN
{
    public interface RasterExtendedInformation
    {
        bool IsSelected { get; set; }
    }
}
