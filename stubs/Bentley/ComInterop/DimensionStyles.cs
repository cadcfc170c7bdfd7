// Stand-in for the host's COM dimension style collection under the interop's older namespace (MicroStationDGN.DimensionStyles): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.DimensionStyles, whose members it carries (internal, as that one is).
namespace MicroStationDGN
{
    internal interface DimensionStyles : Bentley.Interop.MicroStationDGN.DimensionStyles
    {
    }
}
