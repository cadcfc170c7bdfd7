// Stand-in for the host's COM complex string (Bentley.Interop.MicroStationDGN.ComplexStringElement): an open chain of
// components.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface ComplexStringElement : Element
    {
    }
}
