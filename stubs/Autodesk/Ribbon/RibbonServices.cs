// Stand-in for Autodesk.AutoCAD.Ribbon.RibbonServices: the host's ribbon palette set, whose control is the one ribbon
// (Autodesk.Windows.ComponentManager.Ribbon).
namespace Autodesk.AutoCAD.Ribbon
{
    public static class RibbonServices
    {
        public static RibbonPaletteSet RibbonPaletteSet { get; } = new RibbonPaletteSet();

        /// <summary>Raised when the host creates its ribbon palette set; the stand-in host creates it before any add-in loads.</summary>
        public static event System.EventHandler RibbonPaletteSetCreated;
    }
}
