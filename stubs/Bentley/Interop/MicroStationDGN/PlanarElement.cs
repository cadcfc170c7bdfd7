// Stand-in for the host's COM interface PlanarElement (Bentley.Interop.MicroStationDGN.PlanarElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface PlanarElement
    {
    }
}
