// Stand-in for the host's XData tree owner (Bentley.DgnPlatformNET.XDataTree.ECIXDataTreeOwner); declared, not used.
namespace Bentley.DgnPlatformNET.XDataTree
{
    public class ECIXDataTreeOwner
    {
    }
}
