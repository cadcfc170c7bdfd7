// Stand-in for Autodesk.Windows.ComponentManager: the host's user-interface components; Ribbon is the host's one
// ribbon (the same control as Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet.RibbonControl).
namespace Autodesk.Windows
{
    public static class ComponentManager
    {
        public static RibbonControl Ribbon { get; } = new RibbonControl();
    }
}
