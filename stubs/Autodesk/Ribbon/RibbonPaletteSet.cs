// Stand-in for Autodesk.AutoCAD.Ribbon.RibbonPaletteSet: the palette set holding the ribbon control.
namespace Autodesk.AutoCAD.Ribbon
{
    public class RibbonPaletteSet
    {
        internal RibbonPaletteSet() { }
        public Autodesk.Windows.RibbonControl RibbonControl => Autodesk.Windows.ComponentManager.Ribbon;
    }
}
