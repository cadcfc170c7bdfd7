// Stand-in for the namespace Bentley.Civil.RoadwayDesigner.Interface, which the SDK facade (010) imports but whose members it does not call,
// until the part that declares it is built: only the namespace is stood in for.
namespace Bentley.Civil.RoadwayDesigner.Interface
{
    internal static class NamespaceHolder
    {
    }
}
