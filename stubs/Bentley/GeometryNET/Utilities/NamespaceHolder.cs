// Stand-in for the host's namespace Bentley.GeometryNET.Utilities, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.GeometryNET.Utilities
{
    internal static class NamespaceHolder
    {
    }
}
