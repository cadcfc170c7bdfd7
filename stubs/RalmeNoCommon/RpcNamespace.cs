// Stand-in for the civil engine's remote-call namespace (Bentley.RalmeNo.Common.RPC), which 008 imports but whose
// members it does not call: only the namespace is stood in for.
namespace Bentley.RalmeNo.Common.RPC
{
    internal static class NamespaceHolder
    {
    }
}
