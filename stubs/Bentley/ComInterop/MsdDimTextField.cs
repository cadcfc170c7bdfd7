// Stand-in for the host's COM enumeration under the interop's older namespace (MicroStationDGN.MsdDimTextField), with the
// values of Bentley.Interop.MicroStationDGN.MsdDimTextField that 222_SuperSection names.
namespace MicroStationDGN
{
    public enum MsdDimTextField
    {
        msdDimTextFieldMain = 3,
    }
}
