// Stand-in for Autodesk.AutoCAD.Ribbon.RibbonServices: the host's ribbon palette set, whose control is the one ribbon
// (Autodesk.Windows.ComponentManager.Ribbon).
namespace Autodesk.AutoCAD.Ribbon
{
    public static class RibbonServices
    {
        public static RibbonPaletteSet RibbonPaletteSet { get; } = new RibbonPaletteSet();
    }
}
