// Stand-in for DevComponents.DotNetBar.eCornerType (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eCornerType
    {
        Inherit,
        Square,
        Rounded,
        Diagonal
    }
}
