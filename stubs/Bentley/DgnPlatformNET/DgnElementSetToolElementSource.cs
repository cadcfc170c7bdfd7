// Stand-in for the host's element sources as the element-set tool names them (Bentley.DgnPlatformNET.DgnElementSetTool.ElementSource;
// 216_Signals and 099_BraviLia name it so; a derived tool's plain ElementSource is this one).
namespace Bentley.DgnPlatformNET
{
    public abstract partial class DgnElementSetTool
    {
        public enum ElementSource
        {
            Pick = 0,
            Fence = 1,
            SelectionSet = 2,
        }
    }
}
