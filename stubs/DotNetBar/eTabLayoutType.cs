// Stand-in for DevComponents.DotNetBar.eTabLayoutType (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eTabLayoutType
    {
        FitContainer,
        FixedWithNavigationBox
    }
}
