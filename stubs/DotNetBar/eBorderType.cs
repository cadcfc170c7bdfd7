// Stand-in for DevComponents.DotNetBar.eBorderType (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eBorderType
    {
        None,
        SingleLine,
        Etched,
        Raised,
        Sunken
    }
}
