// Stand-in for DevComponents.DotNetBar.ePredefinedColorScheme (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum ePredefinedColorScheme
    {
        Blue2003,
        OliveGreen2003,
        Silver2003
    }
}
