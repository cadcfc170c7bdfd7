// Stand-in for DevComponents.DotNetBar.TabStripActionEventArgs: a user's action on a tab (closing it); Cancel stops it.
namespace DevComponents.DotNetBar
{
    public class TabStripActionEventArgs : System.EventArgs
    {
        public bool Cancel { get; set; }
    }
}
