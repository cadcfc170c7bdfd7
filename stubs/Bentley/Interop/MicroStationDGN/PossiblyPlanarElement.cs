// Stand-in for the host's COM interface PossiblyPlanarElement (Bentley.Interop.MicroStationDGN.PossiblyPlanarElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface PossiblyPlanarElement
    {
    }
}
