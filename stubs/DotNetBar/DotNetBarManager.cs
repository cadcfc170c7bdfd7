// Stand-in for DevComponents.DotNetBar.DotNetBarManager: the bars manager of a form (its popup event's delegate).
using System.ComponentModel;

namespace DevComponents.DotNetBar
{
    public class DotNetBarManager : Component
    {
        public delegate void PopupOpenEventHandler(object sender, PopupOpenEventArgs e);
    }
}
