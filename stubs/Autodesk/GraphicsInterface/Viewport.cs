// Stand-in for Autodesk.AutoCAD.GraphicsInterface.Viewport: the viewport being drawn. The stand-in's screen is
// 1000 pixels high with square pixels, showing the current view's height.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class Viewport
    {
        internal const double ScreenPixels = 1000;
        private readonly double viewHeight;
        internal Viewport(double viewHeight) { this.viewHeight = viewHeight; }

        /// <summary>Pixels per drawing unit across and up (the same everywhere in a parallel view).</summary>
        public Point2d GetNumPixelsInUnitSquare(Point3d point)
        {
            double perUnit = ScreenPixels / (viewHeight > 0 ? viewHeight : 1);
            return new Point2d(perUnit, perUnit);
        }
    }
}
