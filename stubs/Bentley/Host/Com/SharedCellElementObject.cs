// Stand-in for the host's COM shared cell element object: a placed cell (Cells) marked shared.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class SharedCellElementObject : ElementObject, SharedCellElement
    {
        internal SharedCellElementObject(ElementData data) : base(data) { }
    }
}
