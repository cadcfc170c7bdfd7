// Stand-in for the host's COM coordinate system of a raster clip boundary enumeration (Bentley.Interop.MicroStationDGN.MsdReferenceSystem).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdReferenceSystem
    {
        msdReferenceSystemWorld = 0,
        msdRasterCoordinates = 1,
    }
}
