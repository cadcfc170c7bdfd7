// Stand-in for the civil engine's DescriptionAttribute (Bentley.RalmeNo.Objects.Attributes): the description text the
// engine's user interface shows for a method. Only what the geometry model (009) uses.
using System;

namespace Bentley.RalmeNo.Objects.Attributes
{
    [AttributeUsage(AttributeTargets.All, AllowMultiple = false)]
    public sealed class DescriptionAttribute : Attribute
    {
        public DescriptionAttribute(string description)
        {
            Description = description;
        }

        public string Description { get; private set; }
    }
}
