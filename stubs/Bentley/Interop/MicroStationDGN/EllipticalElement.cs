// Stand-in for the host's COM interface EllipticalElement (Bentley.Interop.MicroStationDGN.EllipticalElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface EllipticalElement
    {
    }
}
