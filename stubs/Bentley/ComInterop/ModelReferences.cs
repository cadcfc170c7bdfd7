// Stand-in for the host's COM model-collection interface under the interop's older namespace
// (MicroStationDGN.ModelReferences); Bentley.Interop.MicroStationDGN.ModelReferences implements it.
using System.Collections;

namespace MicroStationDGN
{
    public interface ModelReferences : IEnumerable
    {
        int Count { get; }
    }
}
