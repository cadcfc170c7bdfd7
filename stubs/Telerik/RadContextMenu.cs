// Stand-in for Telerik's RadContextMenu (Telerik.Windows.Controls.RadContextMenu): a context menu, here WPF's own ContextMenu.
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadContextMenu : ContextMenu
    {
    }
}
