// Stand-in for the host's COM 64-bit id record under the interop's older namespace (MicroStationDGN.DLong), named by
// 121_MicroStationDGN's declarations; 046_uStnQCInspector keys its error lists by it (the two 32-bit halves).
namespace MicroStationDGN
{
    public struct DLong
    {
        public int Low;
        public int High;
    }
}
