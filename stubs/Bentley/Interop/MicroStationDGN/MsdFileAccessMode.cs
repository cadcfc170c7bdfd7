// Stand-in for the host's COM raster file access mode enumeration (Bentley.Interop.MicroStationDGN.MsdFileAccessMode).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdFileAccessMode
    {
        msdFileAccessModeReadOnly = 1,
        msdFileAccessModeReadWrite = 2,
    }
}
