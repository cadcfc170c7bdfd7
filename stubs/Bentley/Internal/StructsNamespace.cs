// Stand-in for the host's namespace Bentley.GeometryNET.Structs, which parts import without calling anything in it; this type only
// makes the namespace exist.
namespace Bentley.GeometryNET.Structs
{
    public static class StructsNamespace
    {
    }
}
