// Part of the Autodesk host stand-in's program (acad.exe): one registered command or LISP function of a loaded plug-in.
using System;
using System.Reflection;

namespace Acad
{
    public sealed class CommandEntry
    {
        internal CommandEntry(string name, MethodInfo method, bool isLisp) { Name = name; Method = method; IsLisp = isLisp; }

        public string Name { get; }
        public MethodInfo Method { get; }
        public bool IsLisp { get; }
        public Type DeclaringType => Method.DeclaringType;
    }
}
