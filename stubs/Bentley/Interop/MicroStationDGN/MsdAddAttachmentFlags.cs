// Stand-in for the host's COM attach options (flags) enumeration (Bentley.Interop.MicroStationDGN.MsdAddAttachmentFlags).
namespace Bentley.Interop.MicroStationDGN
{
    [System.Flags]
    public enum MsdAddAttachmentFlags
    {
        msdAddAttachmentFlagNone = 0,
        msdAddAttachmentElementsVisible = 1,
        msdAddAttachmentFlagCoincidentWorld = 2,
    }
}
