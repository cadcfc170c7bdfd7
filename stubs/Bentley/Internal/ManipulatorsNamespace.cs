// Stand-in for the host's namespace Bentley.MicroStation.Manipulators, which parts import without calling anything in it; this type only
// makes the namespace exist.
namespace Bentley.MicroStation.Manipulators
{
    public static class ManipulatorsNamespace
    {
    }
}
