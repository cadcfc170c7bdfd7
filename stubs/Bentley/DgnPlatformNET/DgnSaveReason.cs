// Stand-in for the host's reasons a design file's changes are written (Bentley.DgnPlatformNET.DgnSaveReason).
namespace Bentley.DgnPlatformNET
{
    public enum DgnSaveReason
    {
        None = 0,
        UserInitiated = 1,
        FileClose = 2,
        FileProcess = 3,
        AutoSave = 4,
        ApplInitiated = 5
    }
}
