// Stand-in for the host namespace Bentley.ECObjects.Schema.X1, which 010 (the civil SDK facade) imports but whose members it does
// not call: only the namespace is stood in for.
namespace Bentley.ECObjects.Schema.X1
{
    internal static class NamespaceHolder
    {
    }
}
