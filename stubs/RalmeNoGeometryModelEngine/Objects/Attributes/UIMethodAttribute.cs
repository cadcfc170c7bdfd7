// Stand-in for the civil engine's UIMethodAttribute (Bentley.RalmeNo.Objects.Attributes): marks a method the engine's
// user interface offers, with the name and category it shows. Only the members the geometry model (009) sets.
using System;

namespace Bentley.RalmeNo.Objects.Attributes
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
    public sealed class UIMethodAttribute : Attribute
    {
        public string DisplayName { get; set; }

        public string Category { get; set; }
    }
}
