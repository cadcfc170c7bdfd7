// Stand-in for the host's COM interface ElementEnumerator under the interop's older namespace (MicroStationDGN.ElementEnumerator), named by
// 121_MicroStationDGN's declarations; no part calls a member of it.
namespace MicroStationDGN
{
    public interface ElementEnumerator
    {
        // What 222_SuperSection walks a cell with.
        Element Current { get; }
        bool MoveNext();
    }
}
