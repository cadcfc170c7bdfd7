// Stand-in for the host's namespace Bentley.Civil.Utilities, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.Civil.Utilities
{
    internal static class NamespaceHolder
    {
    }
}
