// Stand-in for the host's namespace Bentley.DgnPlatformNET.ElementHandler, which 089_DalvoLor imports under an alias and
// uses no type of: this empty marker only lets the namespace exist.
namespace Bentley.DgnPlatformNET.ElementHandler
{
    public static class NamespaceMarker
    {
    }
}
