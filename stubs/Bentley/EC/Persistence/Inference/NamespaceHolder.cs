// Stand-in for the host's namespace Bentley.EC.Persistence.Inference, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.EC.Persistence.Inference
{
    internal static class NamespaceHolder
    {
    }
}
