// Stand-in for the host's COM interface IntersectableElement (Bentley.Interop.MicroStationDGN.IntersectableElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface IntersectableElement
    {
    }
}
