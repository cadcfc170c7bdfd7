// Stand-in for the host's COM interface ItemTypePropertyHandler under the interop's older namespace (MicroStationDGN.ItemTypePropertyHandler), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface ItemTypePropertyHandler
    {
    }
}
