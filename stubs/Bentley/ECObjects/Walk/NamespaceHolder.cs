// Stand-in for the host's namespace Bentley.ECObjects.Walk, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Walk
{
    internal static class NamespaceHolder
    {
    }
}
