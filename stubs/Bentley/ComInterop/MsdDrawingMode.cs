// Stand-in for the host's COM enumeration MsdDrawingMode under the interop's older namespace, named by
// 121_MicroStationDGN's event interfaces; no part names one of its values.
namespace MicroStationDGN
{
    public enum MsdDrawingMode
    {
    }
}
