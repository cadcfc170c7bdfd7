// Stand-in for the host's namespace Bentley.ECObjects.XmlSerialization, which the parts import but whose members they do not call:
// only the namespace is stood in for.
namespace Bentley.ECObjects.XmlSerialization
{
    internal static class NamespaceHolder
    {
    }
}
