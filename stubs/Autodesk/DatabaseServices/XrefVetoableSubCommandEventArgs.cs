// Stand-in for Autodesk.AutoCAD.DatabaseServices.XrefVetoableSubCommandEventArgs: an external-reference sub-command
// about to run (its operation, as the parts name it, xrefOp) that a handler may veto.
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class XrefVetoableSubCommandEventArgs : EventArgs
    {
        public XrefVetoableSubCommandEventArgs(XrefOperation operation) { xrefOp = operation; }
        public XrefOperation xrefOp { get; }
        public bool Vetoed { get; private set; }
        public void Veto() => Vetoed = true;
    }
}
