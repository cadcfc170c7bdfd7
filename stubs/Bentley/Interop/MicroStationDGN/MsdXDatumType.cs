// Stand-in for the host's COM XData value type enumeration (Bentley.Interop.MicroStationDGN.MsdXDatumType): the kinds
// the parts name, with the host's numbers.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdXDatumType
    {
        msdXDatumTypeString = 1000
    }
}
