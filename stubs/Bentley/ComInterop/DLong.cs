// Stand-in for the host's COM 64-bit id record under the interop's older namespace (MicroStationDGN.DLong), named by
// 121_MicroStationDGN's declarations; no part reads its fields.
namespace MicroStationDGN
{
    public struct DLong
    {
    }
}
