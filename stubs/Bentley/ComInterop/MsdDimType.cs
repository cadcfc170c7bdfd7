// Stand-in for the host's COM enumeration under the interop's older namespace (MicroStationDGN.MsdDimType), with the
// values of Bentley.Interop.MicroStationDGN.MsdDimType that 222_SuperSection names.
namespace MicroStationDGN
{
    public enum MsdDimType
    {
        msdDimTypeSizeArrow = 1,
    }
}
