// Stand-in for the host's COM interface LineStyleParameters under the interop's older namespace (MicroStationDGN.LineStyleParameters), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface LineStyleParameters
    {
    }
}
