// Stand-in for the host's COM interface ClosedElement (Bentley.Interop.MicroStationDGN.ClosedElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface ClosedElement
    {
    }
}
