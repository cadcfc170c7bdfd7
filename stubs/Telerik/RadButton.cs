// Stand-in for Telerik's RadButton (Telerik.Windows.Controls.RadButton): a push button, here WPF's own Button.
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadButton : Button
    {
    }
}
