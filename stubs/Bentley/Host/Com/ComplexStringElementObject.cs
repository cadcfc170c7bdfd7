// Stand-in for the host's COM complex string (Bentley.Interop.MicroStationDGN.ComplexStringElement): an open chain of
// components, kept as its points in order and its components' kinds.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ComplexStringElementObject : ElementObject, ComplexStringElement
    {
        internal ComplexStringElementObject(ElementData data) : base(data) { }
    }
}
