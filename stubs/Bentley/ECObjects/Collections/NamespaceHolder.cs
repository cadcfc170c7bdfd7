// Stand-in for the host's namespace Bentley.ECObjects.Collections, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Collections
{
    internal static class NamespaceHolder
    {
    }
}
