// Stand-in for the host's namespace Bentley.MicroStation.Elements, which parts import without calling anything in it; this type only
// makes the namespace exist.
namespace Bentley.MicroStation.Elements
{
    public static class MicroStationElementsNamespace
    {
    }
}
