// Stand-in for Autodesk.Windows.RibbonFlowPanel: items laid out in a flow within a panel.
using System.Collections.ObjectModel;

namespace Autodesk.Windows
{
    public class RibbonFlowPanel : RibbonItem
    {
        public Collection<RibbonItem> Items { get; } = new Collection<RibbonItem>();
    }
}
