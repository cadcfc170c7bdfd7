// Stand-in for the civil engine's namespace Bentley.RalmeNo.Model.DataAccess, which the SDK facade (010) imports but whose members it
// does not call: only the namespace is stood in for.
namespace Bentley.RalmeNo.Model.DataAccess
{
    internal static class NamespaceHolder
    {
    }
}
