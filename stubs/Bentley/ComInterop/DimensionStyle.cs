// Stand-in for the host's COM dimension style under the interop's older namespace (MicroStationDGN.DimensionStyle): the same stand-in
// objects as Bentley.Interop.MicroStationDGN.DimensionStyle, whose members it carries (internal, as that one is).
namespace MicroStationDGN
{
    internal interface DimensionStyle : Bentley.Interop.MicroStationDGN.DimensionStyle
    {
        double AnnotationScale { get; set; }
    }
}
