// Stand-in for the host's COM interface _Element under the interop's older namespace (MicroStationDGN._Element), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface _Element
    {
    }
}
