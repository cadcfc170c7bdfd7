// Stand-in for Autodesk.AutoCAD.EditorInput.Editor (its input events and nested picks; see Editor.cs). The
// stand-in raises PointMonitor for each point typed at GetPoint (the cursor is where the point was given, in the
// current view) and PromptForEntityEnding for each entity picked at GetEntity.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public event PointMonitorEventHandler PointMonitor;
        public event PromptForEntityEndingEventHandler PromptForEntityEnding;

        /// <summary>The transient drawing of the last point monitor raised (stand-in only).</summary>
        public ViewportDraw LastMonitorDraw { get; private set; }

        internal void RaisePointMonitor(Point3d point)
        {
            if (PointMonitor == null) return;
            LastMonitorDraw = new ViewportDraw(new GraphicsInterface.Viewport(GetCurrentView().Height));
            PointMonitor(this, new PointMonitorEventArgs(new InputPointContext(point, LastMonitorDraw)));
        }

        internal PromptEntityResult RaisePromptForEntityEnding(PromptEntityResult result)
        {
            if (PromptForEntityEnding == null) return result;
            var e = new PromptForEntityEndingEventArgs(result);
            PromptForEntityEnding(this, e);
            return e.Result;
        }

        /// <summary>The curve of an attached drawing (an xref of the current space) that passes through the pick
        /// point; Error when none does.</summary>
        public PromptNestedEntityResult GetNestedEntity(PromptNestedEntityOptions options)
        {
            var db = Document.Database;
            foreach (var r in SpaceEntities().OfType<BlockReference>())
            {
                var btr = r.BlockTableRecord.GetObject(OpenMode.ForRead) as BlockTableRecord;
                if (btr == null || !btr.IsFromExternalReference) continue;
                var xdb = btr.GetXrefDatabase(false);
                if (xdb == null) continue;
                var ms = (BlockTableRecord)SymbolUtilityServices.GetBlockModelSpaceId(xdb).Target;
                foreach (ObjectId id in ms)
                    if (id.Target is Curve c && !id.IsErased && c.GetClosestPointTo(options.NonInteractivePickPoint, false).DistanceTo(options.NonInteractivePickPoint) < 1e-6)
                        return new PromptNestedEntityResult(PromptStatus.OK, id);
            }
            return new PromptNestedEntityResult(PromptStatus.Error, ObjectId.Null);
        }
    }
}
