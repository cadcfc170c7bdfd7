// Stand-in for DevComponents.DotNetBar.eBorderSide (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eBorderSide
    {
        None,
        Left,
        Right,
        Top,
        Bottom
    }
}
