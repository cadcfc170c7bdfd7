// Stand-in for the host's COM interface LineStyle under the interop's older namespace (MicroStationDGN.LineStyle), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface LineStyle
    {
    }
}
