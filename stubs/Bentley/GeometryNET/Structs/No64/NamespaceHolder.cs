// Stand-in for the host's namespace Bentley.GeometryNET.Structs.No64, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.GeometryNET.Structs.No64
{
    internal static class NamespaceHolder
    {
    }
}
