// Stand-in for Autodesk.AutoCAD.Runtime.CommandClassAttribute: when an assembly names its command classes with
// it, the host looks for commands in those classes only.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class CommandClassAttribute : Attribute
    {
        public CommandClassAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }
}
