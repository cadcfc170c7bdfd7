// Stand-in for the host's drawing modes (Bentley.DgnPlatformNET.DgnDrawMode) that tools draw previews with.
namespace Bentley.DgnPlatformNET
{
    public enum DgnDrawMode
    {
        Normal = 0,
        Erase = 1,
        Hilite = 2,
        TempDraw = 3,
    }
}
