// Stand-in for the host's EC object namespace Bentley.ECObjects.IO, which 028 imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.IO
{
    internal static class NamespaceHolder
    {
    }
}
