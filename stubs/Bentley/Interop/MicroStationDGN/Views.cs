// Stand-in for the host's COM view collection of a design file (Bentley.Interop.MicroStationDGN.Views): its eight
// views, numbered from 1.
using System.Collections;

namespace Bentley.Interop.MicroStationDGN
{
    public interface Views : IEnumerable
    {
        int Count { get; }
        View this[int Index] { get; }
    }
}
