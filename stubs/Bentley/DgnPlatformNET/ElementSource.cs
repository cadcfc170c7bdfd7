// Stand-in for the host's element sources of an element-set tool (Bentley.DgnPlatformNET.ElementSource).
namespace Bentley.DgnPlatformNET
{
    public enum ElementSource
    {
        Pick = 0,
        Fence = 1,
        SelectionSet = 2,
    }
}
