// Stand-in for the civil engine namespace CifDotNet.Interop, which the geometry files import but whose members they do not call:
// only the namespace is stood in for.
namespace CifDotNet.Interop
{
    internal static class NamespaceHolder
    {
    }
}
