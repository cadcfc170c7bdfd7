// Stand-in for the host's COM text node element under the interop's older namespace (MicroStationDGN.TextNodeElement): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.TextNodeElement, whose members it carries (public, as that one is).
namespace MicroStationDGN
{
    public interface TextNodeElement : Bentley.Interop.MicroStationDGN.TextNodeElement
    {
    }
}
