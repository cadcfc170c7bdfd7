// Stand-in for the host's COM level under the interop's older namespace (MicroStationDGN.Level): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.Level, whose members it carries (public, as that one is).
namespace MicroStationDGN
{
    public interface Level : Bentley.Interop.MicroStationDGN.Level
    {
    }
}
