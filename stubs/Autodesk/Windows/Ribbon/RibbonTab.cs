// Stand-in for Autodesk.Windows.RibbonTab: one tab of the ribbon and its panels.
using System.Collections.ObjectModel;

namespace Autodesk.Windows
{
    public class RibbonTab
    {
        public string Title { get; set; }
        public string Id { get; set; }
        public bool AllowTearOffContextualPanels { get; set; }
        public Collection<RibbonPanel> Panels { get; } = new Collection<RibbonPanel>();
    }
}
