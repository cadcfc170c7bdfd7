// Stand-in for the civil engine's BrowsableForTypeAttribute (Bentley.RalmeNo.Objects.Attributes): names the container type
// under which the engine's user interface lists a method. Only what the geometry model (009) uses.
using System;

namespace Bentley.RalmeNo.Objects.Attributes
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class BrowsableForTypeAttribute : Attribute
    {
        public BrowsableForTypeAttribute(Type browsableType)
        {
            BrowsableType = browsableType;
        }

        public Type BrowsableType { get; private set; }
    }
}
