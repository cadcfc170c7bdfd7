// Stand-in for the host's namespace Bentley.EC.Schema.Interop, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.EC.Schema.Interop
{
    internal static class NamespaceHolder
    {
    }
}
