// Stand-in for Autodesk.AutoCAD.DatabaseServices.Viewport: a floating viewport of a paper space layout (whether it is
// on, the model point looked at and the view's centre); nothing is drawn through it.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Viewport : Entity
    {
        private bool on;
        private Point3d viewTarget;
        private Point2d viewCenter;

        public bool On { get => on; set { RecordChange(); on = value; } }
        public Point3d ViewTarget { get => viewTarget; set { RecordChange(); viewTarget = value; } }
        public Point2d ViewCenter { get => viewCenter; set { RecordChange(); viewCenter = value; } }
    }
}
