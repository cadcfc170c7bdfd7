// Stand-in for the host's COM drawing mode enumeration (Bentley.Interop.MicroStationDGN.MsdDrawingMode): the host's
// msdDrawingMode names, and the short names of 042_Bentley's embedded copy (which leaves its build), same values.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdDrawingMode
    {
        msdDrawingModeNormal = 0,
        Normal = 0,
        Erase = 1,
        Hilite = 2,
        msdDrawingModeHilite = 2,
        Temporary = 3,
        TemporaryErase = 4,
        Xor = 6,
        msdDrawingModeOverlay = 8,
        /// <summary>The long name 216's add-in uses.</summary>
        msdDrawingModeErase = 1,
    }
}
