// Stand-in for the host's EC object namespace Bentley.ECObjects.Property, which 028 imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Property
{
    internal static class NamespaceHolder
    {
    }
}
