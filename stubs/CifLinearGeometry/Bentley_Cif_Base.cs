// Stand-in for the civil engine namespace Bentley.Cif.Base, which the geometry files import but whose members they do not call:
// only the namespace is stood in for.
namespace Bentley.Cif.Base
{
    internal static class NamespaceHolder
    {
    }
}
