// Stand-in for the host's COM drawing mode enumeration (Bentley.Interop.MicroStationDGN.MsdDrawingMode), with the
// host's names and values.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdDrawingMode
    {
        msdDrawingModeNormal = 0,
    }
}
