// Stand-in for Autodesk.AutoCAD.DatabaseServices.Xline: a construction line infinite both ways.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Xline : Entity
    {
        public Xline() { }
    }
}
