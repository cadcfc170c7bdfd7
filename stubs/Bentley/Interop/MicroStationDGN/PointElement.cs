// Stand-in for the host's COM interface PointElement (Bentley.Interop.MicroStationDGN.PointElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface PointElement
    {
    }
}
