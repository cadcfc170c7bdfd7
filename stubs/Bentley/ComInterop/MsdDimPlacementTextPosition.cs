// Stand-in for the host's COM enumeration under the interop's older namespace (MicroStationDGN.MsdDimPlacementTextPosition), with the
// values of Bentley.Interop.MicroStationDGN.MsdDimPlacementTextPosition that 222_SuperSection names.
namespace MicroStationDGN
{
    public enum MsdDimPlacementTextPosition
    {
        msdDimPlacementTextPositionManual = 1,
    }
}
