// Stand-in for Autodesk.AutoCAD.EditorInput.InputPointContext: the cursor point (raw and after object snaps; the
// stand-in snaps nothing, so both are the point typed) and the viewport's transient drawing.
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.EditorInput
{
    public class InputPointContext
    {
        internal InputPointContext(Point3d point, ViewportDraw drawContext) { RawPoint = point; ComputedPoint = point; DrawContext = drawContext; }
        public Point3d RawPoint { get; }
        public Point3d ComputedPoint { get; }
        public ViewportDraw DrawContext { get; }
    }
}
