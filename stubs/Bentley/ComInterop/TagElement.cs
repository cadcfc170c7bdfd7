// Stand-in for the host's COM tag element interface under the interop's older namespace (MicroStationDGN.TagElement),
// named by 095_LanbeRio's field oTagEl; no part calls a member of it.
namespace MicroStationDGN
{
    public interface TagElement : _Element
    {
    }
}
