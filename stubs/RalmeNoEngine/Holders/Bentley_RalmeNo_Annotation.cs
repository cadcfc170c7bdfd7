// Stand-in for the namespace Bentley.RalmeNo.Annotation, which the SDK facade (010) imports but whose members it does not call,
// until the part that declares it is built: only the namespace is stood in for.
namespace Bentley.RalmeNo.Annotation
{
    internal static class NamespaceHolder
    {
    }
}
