// Stand-in for Autodesk.Civil.DatabaseServices.SectionView: a section view drawn in the drawing, a box from its
// lower-left corner (Location) of the given width and height; its plan curve (and so its bounds) is that box.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class SectionView : Entity
    {
        private Point3d location;
        private double width = 100, height = 50;

        public Point3d Location { get => location; set { RecordChange(); location = value; } }
        public double Width { get => width; set { RecordChange(); width = value; } }
        public double Height { get => height; set { RecordChange(); height = value; } }

        [AutodeskHost.HostTransient] public override Curve BaseCurve
        {
            get
            {
                var box = new Polyline();
                box.AddVertexAt(0, new Point2d(location.X, location.Y), 0, 0, 0);
                box.AddVertexAt(1, new Point2d(location.X + width, location.Y), 0, 0, 0);
                box.AddVertexAt(2, new Point2d(location.X + width, location.Y + height), 0, 0, 0);
                box.AddVertexAt(3, new Point2d(location.X, location.Y + height), 0, 0, 0);
                box.AddVertexAt(4, new Point2d(location.X, location.Y), 0, 0, 0);
                return box;
            }
        }
    }
}
