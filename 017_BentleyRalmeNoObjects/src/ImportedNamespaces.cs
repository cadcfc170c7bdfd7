// Engine namespaces this assembly's files import and that no part declares: the files call none of their members,
// so only the namespaces are held here.

namespace Bentley.RalmeNo.Data
{
    /// <summary>
    /// Being empty and static, the class adds no members and cannot be instantiated. Declaring any
    /// type in a namespace is enough for a using directive that names it to compile.
    /// </summary>
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.ModelInterface
{
    /// <summary>
    /// Each holder can share the same class name because every one sits in a different namespace,
    /// so their full names never clash.
    /// </summary>
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.ModelInterface.Enhanceable
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.CustomAttributes
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Extension
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Infrastructure.Agenda
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Infrastructure.Z
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Logs
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.ObjectSpaceImpl
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Rules
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.SubHandler
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Interop
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Geometry
{
    internal static class NamespaceHolder
    {
    }
}

namespace Bentley.RalmeNo.Objects.Reflection
{
    /// <summary>
    /// Being internal, these holders stay out of other assemblies' view, apart from the
    /// presentation assembly that FriendAssemblies.cs grants access.
    /// </summary>
    internal static class NamespaceHolder
    {
    }
}
