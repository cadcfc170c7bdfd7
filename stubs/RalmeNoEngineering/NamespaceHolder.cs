// Stand-in for the civil engine's namespace Bentley.RalmeNo.Engineering, which 007 imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.RalmeNo.Engineering
{
    internal static class NamespaceHolder
    {
    }
}
