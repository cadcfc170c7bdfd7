// Stand-in for the host's COM line element object: a two-point line of the stand-in.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LineElementObject : ElementObject, LineElement
    {
        internal LineElementObject(ElementData data) : base(data) { }
    }
}
