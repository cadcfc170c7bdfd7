// Stand-in for DevComponents.DotNetBar.TabStripTabChangedEventArgs: the tab selected before and now.
namespace DevComponents.DotNetBar
{
    public class TabStripTabChangedEventArgs : System.EventArgs
    {
        public TabStripTabChangedEventArgs(TabItem oldTab, TabItem newTab)
        {
            OldTab = oldTab;
            NewTab = newTab;
        }

        public TabItem OldTab { get; private set; }
        public TabItem NewTab { get; private set; }
    }
}
