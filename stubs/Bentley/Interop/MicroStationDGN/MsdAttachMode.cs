// Stand-in for the host's COM raster attach mode (flags) enumeration (Bentley.Interop.MicroStationDGN.MsdAttachMode).
namespace Bentley.Interop.MicroStationDGN
{
    [System.Flags]
    public enum MsdAttachMode
    {
        msdAttachModeNone = 0,
        msdAttachModeFit = 1,
        msdAttachModeMaintainScale = 2,
    }
}
