// Stand-in for Autodesk.Windows.RibbonControl: the host's ribbon, a list of tabs (tests read it as data).
using System.Collections.ObjectModel;

namespace Autodesk.Windows
{
    public class RibbonControl
    {
        public Collection<RibbonTab> Tabs { get; } = new Collection<RibbonTab>();
    }
}
