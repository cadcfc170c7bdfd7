// Stand-in for the host's COM enumeration Bentley.Interop.MicroStationDGN.MsdDimPlacementTextPosition: where a
// dimension's text is placed.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdDimPlacementTextPosition
    {
        msdDimPlacementTextPositionManual = 1,
    }
}
