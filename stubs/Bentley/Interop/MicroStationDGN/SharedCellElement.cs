// Stand-in for the host's COM shared cell element (Bentley.Interop.MicroStationDGN.SharedCellElement); internal, and
// seen by the parts that use it (as LineElement).
namespace Bentley.Interop.MicroStationDGN
{
    internal interface SharedCellElement : Element
    {
    }
}
