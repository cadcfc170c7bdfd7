// Stand-in for Autodesk.AutoCAD.EditorInput.Editor.Rollover: raised when the cursor hovers over an entity. The
// stand-in has no cursor; OnRollover raises it for the entity a caller names.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public event System.EventHandler<RolloverEventArgs> Rollover;

        public void OnRollover(FullSubentityPath path) => Rollover?.Invoke(this, new RolloverEventArgs(path));
    }
}
