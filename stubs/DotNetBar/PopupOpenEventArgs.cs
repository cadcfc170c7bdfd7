// Stand-in for DevComponents.DotNetBar.PopupOpenEventArgs: a popup about to open; Cancel keeps it closed.
namespace DevComponents.DotNetBar
{
    public class PopupOpenEventArgs : System.EventArgs
    {
        public bool Cancel { get; set; }
    }
}
