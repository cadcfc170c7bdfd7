// Stand-in for DevComponents.DotNetBar.eBarType (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eBarType
    {
        Toolbar,
        MenuBar,
        StatusBar,
        DockWindow
    }
}
