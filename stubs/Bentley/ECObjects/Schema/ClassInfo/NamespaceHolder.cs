// Stand-in for the host's namespace Bentley.ECObjects.Schema.ClassInfo, which 212_BRIVABEX's SheetInfo library imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Schema.ClassInfo
{
    internal static class NamespaceHolder
    {
    }
}
