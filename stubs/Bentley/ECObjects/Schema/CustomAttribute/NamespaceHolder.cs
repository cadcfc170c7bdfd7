// Stand-in for the host's namespace Bentley.ECObjects.Schema.CustomAttribute, which 016_BentleyRalmeNo imports but whose members it does not call:
// only the namespace is stood in for.
namespace Bentley.ECObjects.Schema.CustomAttribute
{
    internal static class NamespaceHolder
    {
    }
}
