// Markers for the namespaces the add-in's files import and no file declares (only the namespaces: nothing in the
// files names a type in them).
namespace Aashto
{
    internal static class NamespaceHolder
    {
    }
}

namespace PavementMarkingTool.Forms
{
    internal static class NamespaceHolder
    {
    }
}
