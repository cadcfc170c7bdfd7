// Stand-in for the host's EC object namespace Bentley.ECObjects.Utils, which 013 imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Utils
{
    internal static class NamespaceHolder
    {
    }
}
