// Stand-in for Autodesk.AutoCAD.Windows.PaletteSetTitleBarLocation: the side of a floating palette set its title bar is on.
namespace Autodesk.AutoCAD.Windows
{
    public enum PaletteSetTitleBarLocation
    {
        Left = 0,
        Right = 1
    }
}
