// Stand-in for the host's namespace Bentley.DgnPlatformNET.Commands, which 007_BentleyRalmeNoFormatting imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.DgnPlatformNET.Commands
{
    internal static class NamespaceHolder
    {
    }
}
