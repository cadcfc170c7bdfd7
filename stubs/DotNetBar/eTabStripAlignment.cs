// Stand-in for DevComponents.DotNetBar.eTabStripAlignment (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eTabStripAlignment
    {
        Top,
        Bottom,
        Left,
        Right
    }
}
