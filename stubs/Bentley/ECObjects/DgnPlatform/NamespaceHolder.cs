// Stand-in for the host's namespace Bentley.ECObjects.DgnPlatform, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.DgnPlatform
{
    internal static class NamespaceHolder
    {
    }
}
