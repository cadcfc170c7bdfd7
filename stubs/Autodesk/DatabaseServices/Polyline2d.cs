// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline2d: an old-style 2D polyline.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Polyline2d : Entity
    {
        public Polyline2d() { }
    }
}
