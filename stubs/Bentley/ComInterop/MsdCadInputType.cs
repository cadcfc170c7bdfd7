// Stand-in for the host's COM input kinds under the interop's older namespace (MicroStationDGN.MsdCadInputType).
namespace MicroStationDGN
{
    public enum MsdCadInputType
    {
        msdCadInputTypeAny,
        msdCadInputTypeDataPoint,
        msdCadInputTypeReset,
        msdCadInputTypeKeyin,
    }
}
