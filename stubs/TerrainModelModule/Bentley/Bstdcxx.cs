// Stand-in for the native container namespace Bentley.Bstdcxx, which the terrain module class imports but whose members
// it does not use: only the namespace is stood in for.
namespace Bentley.Bstdcxx
{
    internal static class NamespaceHolder
    {
    }
}
