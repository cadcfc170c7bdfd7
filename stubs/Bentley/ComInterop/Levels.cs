// Stand-in for the host's COM level collection under the interop's older namespace (MicroStationDGN.Levels): the same
// stand-in objects as Bentley.Interop.MicroStationDGN.Levels, whose members it carries.
namespace MicroStationDGN
{
    public interface Levels : Bentley.Interop.MicroStationDGN.Levels
    {
    }
}
