// Stand-in for DevComponents.DotNetBar.eDotNetBarStyle (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eDotNetBarStyle
    {
        OfficeXP,
        Office2003,
        Office2007
    }
}
