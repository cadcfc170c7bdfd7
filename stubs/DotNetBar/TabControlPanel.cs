// Stand-in for DevComponents.DotNetBar.TabControlPanel: the panel a TabControl's tab shows.
namespace DevComponents.DotNetBar
{
    public class TabControlPanel : PanelEx
    {
        public TabItem TabItem { get; set; }
    }
}
