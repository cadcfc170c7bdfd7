// Stand-in for Autodesk.Internal.Windows.ToolTip: the host's tooltip, whose content a plug-in may replace when it
// opens (Autodesk.Windows.ComponentManager.ToolTipOpened).
namespace Autodesk.Internal.Windows
{
    public class ToolTip
    {
        public object Content { get; set; }
    }
}
