// Stand-in for DevComponents.DotNetBar.TabStripTabChangingEventArgs: the tab about to be selected; Cancel keeps the old.
namespace DevComponents.DotNetBar
{
    public class TabStripTabChangingEventArgs : System.EventArgs
    {
        public TabStripTabChangingEventArgs(TabItem oldTab, TabItem newTab)
        {
            OldTab = oldTab;
            NewTab = newTab;
        }

        public TabItem OldTab { get; private set; }
        public TabItem NewTab { get; private set; }
        public bool Cancel { get; set; }
    }
}
