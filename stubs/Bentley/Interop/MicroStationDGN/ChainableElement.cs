// Stand-in for the host's COM chainable element (Bentley.Interop.MicroStationDGN.ChainableElement): an open element
// (line, line string) that can be a component of a complex string or shape. Internal, as the stand-in's other element
// interfaces.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface ChainableElement : Element
    {
    }
}
