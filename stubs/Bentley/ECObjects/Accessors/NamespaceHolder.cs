// Stand-in for the host's namespace Bentley.ECObjects.Accessors, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Accessors
{
    internal static class NamespaceHolder
    {
    }
}
