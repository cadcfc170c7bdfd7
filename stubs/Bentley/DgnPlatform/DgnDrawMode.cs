// Stand-in for the host's native Bentley::DgnPlatform::DgnDrawMode: how transient graphics are drawn (the civil SDK
// facade's exaggerated views pass it on to the engine).
namespace Bentley.DgnPlatform
{
    public enum DgnDrawMode
    {
        DRAW_MODE_Normal = 0,
        DRAW_MODE_Erase = 1,
        DRAW_MODE_Hilite = 2,
    }
}
