// Stand-in for the host's COM XData value (Bentley.Interop.MicroStationDGN.XDatum): one typed value of an element's
// XData record.
namespace Bentley.Interop.MicroStationDGN
{
    public struct XDatum
    {
        public MsdXDatumType Type;
        public object Value;
    }
}
