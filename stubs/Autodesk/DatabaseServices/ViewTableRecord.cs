// Stand-in for Autodesk.AutoCAD.DatabaseServices.ViewTableRecord: a view of the drawing (centre, size, direction,
// target and twist), as Editor.GetCurrentView gives it and SetCurrentView takes it.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ViewTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; } = 9.0;
        public double Width { get; set; } = 16.0;
        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;
        public Point3d Target { get; set; } = Point3d.Origin;
        public double ViewTwist { get; set; }

        internal ViewTableRecord CopyView() => new ViewTableRecord
        {
            CenterPoint = CenterPoint, Height = Height, Width = Width, ViewDirection = ViewDirection, Target = Target, ViewTwist = ViewTwist,
        };
    }
}
