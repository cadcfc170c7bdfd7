// The part's own sub-namespaces that its files import and that hold nothing they name (written here).
namespace Bentley.RalmeNo.Objects.Presentation.CMD
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Presentation.SymbolDocumentationHelpers
{
    internal static class NamespaceHolder
    {
    }
}
