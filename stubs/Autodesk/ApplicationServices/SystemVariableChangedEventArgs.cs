// Stand-in for Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs: the name of a host variable that
// changed and whether it did.
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public class SystemVariableChangedEventArgs : EventArgs
    {
        internal SystemVariableChangedEventArgs(string name, bool changed) { Name = name; Changed = changed; }
        public string Name { get; }
        public bool Changed { get; }
    }
}
