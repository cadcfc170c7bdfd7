// Stand-in for the host's drawing modes (Bentley.DgnPlatformNET.DgnDrawMode) that tools draw previews with.
namespace Bentley.DgnPlatformNET
{
    public enum DgnDrawMode
    {
        Normal = 0,
        Erase = 1,
        Hilite = 2,
        TempDraw = 3,
        /// <summary>The name 216's add-in draws its dynamics with: a temporary drawing.</summary>
        TEMPORARY_DYNAMICS = TempDraw,
    }
}
