// Stand-in for the host namespace Bentley.ECObjects.Schema.X3, which 010 (the civil SDK facade) imports but whose members it does
// not call: only the namespace is stood in for.
namespace Bentley.ECObjects.Schema.X3
{
    internal static class NamespaceHolder
    {
    }
}
