// Stand-in for Autodesk.AutoCAD.Windows.DockSides: where a palette set is docked.
namespace Autodesk.AutoCAD.Windows
{
    [System.Flags]
    public enum DockSides
    {
        None = 0,
        Left = 0x1000,
        Right = 0x2000,
        Top = 0x4000,
        Bottom = 0x8000,
    }
}
