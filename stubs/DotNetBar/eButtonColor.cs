// Stand-in for DevComponents.DotNetBar.eButtonColor (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eButtonColor
    {
        Office2007WithBackground
    }
}
