// Stand-in for Autodesk.AutoCAD.Runtime.LispFunctionAttribute: marks a method as a LISP function the host
// (stubs/acad) registers; typed as "(name arg ...)" it is called with its arguments in a ResultBuffer.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class LispFunctionAttribute : Attribute
    {
        public LispFunctionAttribute(string globalName) { GlobalName = globalName; }
        public LispFunctionAttribute(string globalName, string localizedNameId) { GlobalName = globalName; LocalizedNameId = localizedNameId; }

        public string GlobalName { get; }
        public string LocalizedNameId { get; }
    }
}
