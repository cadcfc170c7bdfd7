// Stand-in for the host's COM interface ComplexElement (Bentley.Interop.MicroStationDGN.ComplexElement), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface ComplexElement
    {
    }
}
