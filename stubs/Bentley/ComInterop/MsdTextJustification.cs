// Stand-in for the host's COM enumeration under the interop's older namespace (MicroStationDGN.MsdTextJustification), with the
// values of Bentley.Interop.MicroStationDGN.MsdTextJustification that 222_SuperSection names.
namespace MicroStationDGN
{
    public enum MsdTextJustification
    {
        msdTextJustificationLeftCenter = 1,
        msdTextJustificationRightCenter = 13,
    }
}
