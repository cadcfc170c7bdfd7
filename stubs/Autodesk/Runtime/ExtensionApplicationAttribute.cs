// Stand-in for Autodesk.AutoCAD.Runtime.ExtensionApplicationAttribute: names the assembly's
// IExtensionApplication class, so the host creates that one instead of searching the types.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class ExtensionApplicationAttribute : Attribute
    {
        public ExtensionApplicationAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }
}
