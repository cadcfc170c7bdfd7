// Stand-in for the host's namespace Bentley.Internal.RalmeNoCommon, which 017_BentleyRalmeNoObjects imports but whose
// members it does not call: only the namespace is stood in for.
namespace Bentley.Internal.RalmeNoCommon
{
    internal static class NamespaceHolder
    {
    }
}
