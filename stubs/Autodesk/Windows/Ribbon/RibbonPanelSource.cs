// Stand-in for Autodesk.Windows.RibbonPanelSource: a panel's title and items (items after a RibbonPanelBreak go to
// the panel's slide-out).
using System.Collections.ObjectModel;

namespace Autodesk.Windows
{
    public class RibbonPanelSource
    {
        public string Title { get; set; }
        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();
    }
}
