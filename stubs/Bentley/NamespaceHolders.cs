// Stand-in markers for the host's namespaces that 019_BentleyRalmeNoObjectsPresentatio imports
// (only the namespaces: the types 019 names in them get files of their own).
namespace Bentley.ECObjects.Expressions
{
    /// <summary>
    /// Each holder is empty and only makes its namespace exist; the host's namespaces hold real
    /// types.
    /// </summary>
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.Internal.ECObjects
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.Internal.ECObjects.PerformanceCounting
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.EC.AbstractUI
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.EC.AbstractUI.ObjectBased
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.EC.Controls.ObjectBased
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.EC.Presentation.Image
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.UI.WpfComponents
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.Windowing.Controls
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.DgnPlatformNET.ECSchemaXML
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.EC.Plugin
{
    internal static class NamespaceHolder
    {
    }
}
