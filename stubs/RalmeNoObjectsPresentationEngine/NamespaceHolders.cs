// Stand-in markers for the civil engine's namespaces that 019_BentleyRalmeNoObjectsPresentatio imports and no part declares
// (only the namespaces: the types 019 names in them get files of their own).
namespace Bentley.RalmeNo.CadSystem.ElementHandlers
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.CadSystem.ElementHandlers.Tools
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.CadSystem.ElementHandlers.Graphics
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.CadSystem.Navigation
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Graphics.ElementHandlers
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.ObjectStore
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Application
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Application.MetaData
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Integrity
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Impl
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Encapsulation
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.UI.Extensions
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Data.Impl
{
    internal static class NamespaceHolder
    {
    }
}
