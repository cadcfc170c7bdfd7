// Stand-in for the host's namespace Bentley.ECPersistence, which 009_BentleyRalmeNoGeometryModel imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECPersistence
{
    internal static class NamespaceHolder
    {
    }
}
