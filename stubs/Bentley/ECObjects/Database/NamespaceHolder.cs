// Stand-in for the host's namespace Bentley.ECObjects.Database, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Database
{
    internal static class NamespaceHolder
    {
    }
}
