// Stand-in for the host's namespace Bentley.ECObjects.Instance.Validation, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Instance.Validation
{
    internal static class NamespaceHolder
    {
    }
}
