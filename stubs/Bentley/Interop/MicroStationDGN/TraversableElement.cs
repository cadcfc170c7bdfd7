// Stand-in for the host's COM interface TraversableElement (Bentley.Interop.MicroStationDGN.TraversableElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface TraversableElement
    {
    }
}
