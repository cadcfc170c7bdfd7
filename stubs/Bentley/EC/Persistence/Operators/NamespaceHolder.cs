// Stand-in for the host's EC persistence namespace Bentley.EC.Persistence.Operators, which 119 imports but whose members
// it does not call: only the namespace is stood in for.
namespace Bentley.EC.Persistence.Operators
{
    internal static class NamespaceHolder
    {
    }
}
