// Stand-in for the host's namespace Bentley.Diagnostics, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.Diagnostics
{
    internal static class NamespaceHolder
    {
    }
}
