// Stand-in for the civil engine's namespace Bentley.RalmeNo.Objects.Collections, which the SDK facade (010) imports but whose members it
// does not call: only the namespace is stood in for.
namespace Bentley.RalmeNo.Objects.Collections
{
    internal static class NamespaceHolder
    {
    }
}
