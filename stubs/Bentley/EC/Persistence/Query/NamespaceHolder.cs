// Stand-in for the host's EC persistence namespace Bentley.EC.Persistence.Query, which 013 imports but whose members it
// does not call: only the namespace is stood in for.
namespace Bentley.EC.Persistence.Query
{
    internal static class NamespaceHolder
    {
    }
}
