// Stand-in for Autodesk.AutoCAD.DatabaseServices.Ellipse: an ellipse or elliptical arc.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Ellipse : Entity
    {
        public Ellipse() { }
    }
}
