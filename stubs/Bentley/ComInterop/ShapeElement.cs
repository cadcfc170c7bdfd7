// Stand-in for the host's COM shape element under the interop's older namespace (MicroStationDGN.ShapeElement): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.ShapeElement, whose members it carries (internal, as that one is).
namespace MicroStationDGN
{
    internal interface ShapeElement : Bentley.Interop.MicroStationDGN.ShapeElement
    {
    }
}
