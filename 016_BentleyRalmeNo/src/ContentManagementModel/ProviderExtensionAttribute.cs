using System;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>Marks a class that extends the content-management providers (a geometry aspect of another part).</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class ProviderExtensionAttribute : Attribute
    {
    }
}
