// Stand-in for the host's COM text element under the interop's older namespace (MicroStationDGN.TextElement): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.TextElement, whose members it carries (public, as that one is).
namespace MicroStationDGN
{
    public interface TextElement : Bentley.Interop.MicroStationDGN.TextElement
    {
    }
}
