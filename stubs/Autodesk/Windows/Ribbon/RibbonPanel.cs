// Stand-in for Autodesk.Windows.RibbonPanel: a panel of a ribbon tab, showing the items of its source.
namespace Autodesk.Windows
{
    public class RibbonPanel
    {
        public RibbonPanelSource Source { get; set; }
    }
}
