// Stand-in for the civil engine's CifObjectControllerAttribute (Bentley.RalmeNo.Objects): marks a rule controller with
// the rule type it edits. Only what the geometry model (009) uses.
using System;

namespace Bentley.RalmeNo.Objects
{
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class CifObjectControllerAttribute : Attribute
    {
        public CifObjectControllerAttribute(Type controlledType)
        {
            ControlledType = controlledType;
        }

        public Type ControlledType { get; private set; }
    }
}
