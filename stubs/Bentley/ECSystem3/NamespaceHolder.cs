// Stand-in for the host's namespace Bentley.ECSystem3, which 016_BentleyRalmeNo imports but whose members it does not call:
// only the namespace is stood in for.
namespace Bentley.ECSystem3
{
    internal static class NamespaceHolder
    {
    }
}
