// Stand-in for the host's COM area pattern under the interop's older namespace (MicroStationDGN.AreaPattern); the
// stand-in's pattern (Bentley.Interop.MicroStationDGN.Pattern) is one.
namespace MicroStationDGN
{
    public interface AreaPattern
    {
    }
}
