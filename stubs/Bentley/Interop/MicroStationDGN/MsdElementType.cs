// Stand-in for the host's COM element type enumeration (Bentley.Interop.MicroStationDGN.MsdElementType): the kinds the
// parts name, with the host's type numbers.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdElementType
    {
        msdElementTypeTextNode = 7,
        msdElementTypeText = 17,
    }
}
