// Stand-in for the host namespace Bentley.GeometryNET.ProfileExtensions, which 010 (the civil SDK facade) imports but whose members it does
// not call: only the namespace is stood in for.
namespace Bentley.GeometryNET.ProfileExtensions
{
    internal static class NamespaceHolder
    {
    }
}
