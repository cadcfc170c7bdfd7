// Stand-in for the geometry engine's generated interop layer (namespace Bentley.Geometry.SwigWrapper), which the
// terrain format wrappers import but whose members they do not call: only the namespace is stood in for.
namespace Bentley.Geometry.SwigWrapper
{
    internal static class NamespaceHolder
    {
    }
}
