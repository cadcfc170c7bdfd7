// Stand-in for the host's namespace Bentley.ECObjects.UI.MultiPropertyGrid, which 025_BentleyRalmeNoUIControls imports but
// whose members it does not call: only the namespace is stood in for.
namespace Bentley.ECObjects.UI.MultiPropertyGrid
{
    internal static class NamespaceHolder
    {
    }
}
