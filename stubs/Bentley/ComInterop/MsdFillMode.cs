// Stand-in for the host's COM enumeration under the interop's older namespace (MicroStationDGN.MsdFillMode), with the
// values of Bentley.Interop.MicroStationDGN.MsdFillMode that 222_SuperSection names.
namespace MicroStationDGN
{
    public enum MsdFillMode
    {
        msdFillModeUseActive = -1,
    }
}
