// Stand-in for the civil engine's namespace Bentley.RalmeNo.Cdl, which 018 imports but whose members it does not call:
// only the namespace is stood in for.
namespace Bentley.RalmeNo.Cdl
{
    internal static class NamespaceHolder
    {
    }
}
