// Stand-in for DevComponents.DotNetBar.eDockSide (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eDockSide
    {
        None,
        Left,
        Right,
        Top,
        Bottom,
        Document
    }
}
