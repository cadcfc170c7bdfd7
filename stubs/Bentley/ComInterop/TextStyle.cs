// Stand-in for the host's COM text style under the interop's older namespace (MicroStationDGN.TextStyle): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.TextStyle, whose members it carries (public, as that one is).
namespace MicroStationDGN
{
    public interface TextStyle : Bentley.Interop.MicroStationDGN.TextStyle
    {
    }
}
