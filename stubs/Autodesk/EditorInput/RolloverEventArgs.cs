// Stand-in for Autodesk.AutoCAD.EditorInput.RolloverEventArgs: what the cursor hovers over (Editor.Rollover).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public class RolloverEventArgs : System.EventArgs
    {
        public RolloverEventArgs(FullSubentityPath highlighted) { Highlighted = highlighted; }
        public FullSubentityPath Highlighted { get; set; }
    }
}
