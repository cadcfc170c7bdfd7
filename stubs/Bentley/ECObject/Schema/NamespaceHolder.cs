// Stand-in for the host's namespace Bentley.ECObject.Schema, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObject.Schema
{
    internal static class NamespaceHolder
    {
    }
}
