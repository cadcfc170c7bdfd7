// Stand-in for the host's namespace Bentley.ECObjects.Metadata, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Metadata
{
    internal static class NamespaceHolder
    {
    }
}
