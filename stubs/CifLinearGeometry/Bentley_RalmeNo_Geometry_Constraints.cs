// Stand-in for the civil engine namespace Bentley.RalmeNo.Geometry.Constraints, which the complex constructions import
// but whose members they do not call: only the namespace is stood in for.
namespace Bentley.RalmeNo.Geometry.Constraints
{
    internal static class NamespaceHolder
    {
    }
}
