// Stand-in for the host geometry namespace Bentley.GeometryNET.Unsafe, which 013 imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.GeometryNET.Unsafe
{
    internal static class NamespaceHolder
    {
    }
}
