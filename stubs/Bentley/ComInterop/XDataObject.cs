// Stand-in for the host's COM interface XDataObject under the interop's older namespace (MicroStationDGN.XDataObject), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface XDataObject
    {
    }
}
