// Stand-in for the host's namespace Bentley.DgnPlatformNET.FileIO, which 016_BentleyRalmeNo imports but whose members it does not call:
// only the namespace is stood in for.
namespace Bentley.DgnPlatformNET.FileIO
{
    internal static class NamespaceHolder
    {
    }
}
