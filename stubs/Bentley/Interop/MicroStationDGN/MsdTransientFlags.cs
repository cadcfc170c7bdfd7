// Stand-in for the host's COM transient flags (Bentley.Interop.MicroStationDGN.MsdTransientFlags), kept with a
// transient container.
namespace Bentley.Interop.MicroStationDGN
{
    [System.Flags]
    public enum MsdTransientFlags
    {
        msdTransientFlagsNone = 0,
        msdTransientFlagsSnappable = 1,
        msdTransientFlagsIncludeInPlot = 2,
        msdTransientFlagsOverlay = 4,
        msdTransientFlagsDisplayFirst = 8,
        msdTransientFlagsDisplayLast = 16,
        msdTransientFlagsDisplayOnlyForCurrentModel = 32,
        msdTransientFlagsFullRangeDisplay = 64,
    }
}
