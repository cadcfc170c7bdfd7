// Stand-in for the civil engine namespace Bentley.RalmeNo.Common, which the geometry files import but whose members they do not call:
// only the namespace is stood in for.
namespace Bentley.RalmeNo.Common
{
    internal static class NamespaceHolder
    {
    }
}
