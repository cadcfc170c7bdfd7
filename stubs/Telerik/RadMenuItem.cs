// Stand-in for Telerik's RadMenuItem (Telerik.Windows.Controls.RadMenuItem): a menu item, here WPF's own MenuItem.
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadMenuItem : MenuItem
    {
    }
}
