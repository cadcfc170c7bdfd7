// Stand-in for the host's namespace Bentley.Windowing.WindowsPresentationFoundation, which 089_DalvoLor imports under an
// alias and uses no type of: this empty marker only lets the namespace exist.
namespace Bentley.Windowing.WindowsPresentationFoundation
{
    public static class NamespaceMarker
    {
    }
}
