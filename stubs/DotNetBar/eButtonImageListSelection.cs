// Stand-in for DevComponents.DotNetBar.eButtonImageListSelection (the DotNetBar control suite's enum; the members 040_APP names).
namespace DevComponents.DotNetBar
{
    public enum eButtonImageListSelection
    {
        NotSet,
        Default,
        Hot,
        Pressed,
        Disabled
    }
}
