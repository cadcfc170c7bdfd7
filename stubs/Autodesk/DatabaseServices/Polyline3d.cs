// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline3d: a 3D polyline.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Polyline3d : Entity
    {
        public Polyline3d() { }
    }
}
