// Stand-in for the host's namespace Bentley.Logging.Context, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.Logging.Context
{
    internal static class NamespaceHolder
    {
    }
}
