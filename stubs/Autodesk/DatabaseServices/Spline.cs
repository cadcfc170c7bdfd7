// Stand-in for Autodesk.AutoCAD.DatabaseServices.Spline: a spline curve.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Spline : Entity
    {
        public Spline() { }
    }
}
