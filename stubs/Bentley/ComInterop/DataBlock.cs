// Stand-in for the host's COM interface DataBlock under the interop's older namespace (MicroStationDGN.DataBlock), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface DataBlock
    {
    }
}
