// Stand-in for the host's namespace Bentley.Windowing.WindowsForms, which 202_Common's PlaceCellsUtility imports under an
// alias and uses no type of: this empty marker only lets the namespace exist.
namespace Bentley.Windowing.WindowsForms
{
    public static class NamespaceMarker
    {
    }
}
