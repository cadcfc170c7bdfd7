// Stand-in for Autodesk.AutoCAD.GraphicsInterface.ViewportDraw: transient drawing in the current viewport (what a
// point monitor draws beside the cursor).
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class ViewportDraw
    {
        internal ViewportDraw(Viewport viewport) { Viewport = viewport; Geometry = new ViewportGeometry(); }
        public Viewport Viewport { get; }
        public ViewportGeometry Geometry { get; }
    }
}
