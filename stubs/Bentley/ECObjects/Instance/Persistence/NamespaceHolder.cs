// Stand-in for the host's namespace Bentley.ECObjects.Instance.Persistence, which 212_BRIVABEX's SheetInfo library imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Instance.Persistence
{
    internal static class NamespaceHolder
    {
    }
}
