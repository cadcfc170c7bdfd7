// Stand-in for Autodesk.AutoCAD.EditorInput.PointMonitorEventArgs: where the cursor is while a point is asked
// for. The stand-in's cursor has no motion of its own: the editor raises PointMonitor once for each point typed
// in answer to GetPoint, before the prompt returns it.
namespace Autodesk.AutoCAD.EditorInput
{
    public class PointMonitorEventArgs : System.EventArgs
    {
        internal PointMonitorEventArgs(InputPointContext context) { Context = context; }
        public InputPointContext Context { get; }
    }
}
