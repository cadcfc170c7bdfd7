// Stand-in for the host's namespace Bentley.ECObjects.ECXml, which the parts import but whose members they do not call:
// only the namespace is stood in for.
namespace Bentley.ECObjects.ECXml
{
    internal static class NamespaceHolder
    {
    }
}
