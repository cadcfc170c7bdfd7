// Plumbing of the Autodesk host stand-in (no host API): marks a database-object property that is computed
// from others, so the drawing file and transaction roll-back leave it alone.
using System;

namespace AutodeskHost
{
    [AttributeUsage(AttributeTargets.Property, Inherited = false)]
    public sealed class HostTransientAttribute : Attribute { }
}
