// The graphics engine namespace (Bentley.RalmeNo.Graphics.Engine), which the objects engine imports and nothing
// declares: only the namespace is held here, in the graphics assembly's own namespace tree.
namespace Bentley.RalmeNo.Graphics.Engine
{
    internal static class NamespaceHolder
    {
    }
}
