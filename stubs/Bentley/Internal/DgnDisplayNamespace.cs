// Stand-in for the host's namespace Bentley.DgnDisplayNET, which parts import without calling anything in it; this type only
// makes the namespace exist.
namespace Bentley.DgnDisplayNET
{
    public static class DgnDisplayNamespace
    {
    }
}
