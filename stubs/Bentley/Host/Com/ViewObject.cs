// Stand-in for the host's COM view object: a view window by its number (the stand-in has no windows; view 1 is the
// last one used).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ViewObject : View
    {
        internal ViewObject(int index)
        {
            Index = index;
        }

        public int Index { get; }
    }
}
