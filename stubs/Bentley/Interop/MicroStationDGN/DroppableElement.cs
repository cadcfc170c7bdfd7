// Stand-in for the host's COM interface DroppableElement (Bentley.Interop.MicroStationDGN.DroppableElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface DroppableElement
    {
    }
}
