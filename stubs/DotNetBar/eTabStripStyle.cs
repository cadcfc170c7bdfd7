// Stand-in for DevComponents.DotNetBar.eTabStripStyle (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eTabStripStyle
    {
        Flat,
        VS2005
    }
}
