// Stand-in for Autodesk.AutoCAD.EditorInput.Editor.PointToWorld: the drawing point under a point of the screen.
// The stand-in's screen shows the current view on ScreenHeight pixels (as many across as the view's width asks):
// pixel (0, 0) is its top left corner.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public const int ScreenHeight = 1000;

        public Point3d PointToWorld(System.Drawing.Point point, int viewportNumber)
        {
            var view = GetCurrentView();
            double unitsPerPixel = view.Height / ScreenHeight;
            double left = view.CenterPoint.X - view.Width / 2, top = view.CenterPoint.Y + view.Height / 2;
            return new Point3d(left + point.X * unitsPerPixel, top - point.Y * unitsPerPixel, 0);
        }

        public Point3d PointToWorld(System.Drawing.Point point) => PointToWorld(point, 0);
    }
}
