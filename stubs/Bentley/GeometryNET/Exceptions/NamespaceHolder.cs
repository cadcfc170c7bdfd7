// Stand-in for the host's namespace Bentley.GeometryNET.Exceptions, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.GeometryNET.Exceptions
{
    internal static class NamespaceHolder
    {
    }
}
