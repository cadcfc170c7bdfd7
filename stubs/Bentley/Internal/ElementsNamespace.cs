// Stand-in for the host's internal element namespace (Bentley.Internal.MicroStation.Elements), which parts import without
// calling anything in it; this type only makes the namespace exist.
namespace Bentley.Internal.MicroStation.Elements
{
    public static class ElementsNamespace
    {
    }
}
