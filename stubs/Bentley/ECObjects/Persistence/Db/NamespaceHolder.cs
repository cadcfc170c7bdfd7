// Stand-in for the host's namespace Bentley.ECObjects.Persistence.Db, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Persistence.Db
{
    internal static class NamespaceHolder
    {
    }
}
