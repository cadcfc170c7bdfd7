// Stand-in for the host's docking positions (Bentley.Windowing.DockLocation).
namespace Bentley.Windowing
{
    public enum DockLocation
    {
        Floating = 0,
        Left = 1,
        Right = 2,
        Top = 3,
        Bottom = 4,
    }
}
