// Stand-in for the host's namespace Bentley.EC.Persistence.Cache.Sync, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.EC.Persistence.Cache.Sync
{
    internal static class NamespaceHolder
    {
    }
}
