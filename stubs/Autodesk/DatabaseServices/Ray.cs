// Stand-in for Autodesk.AutoCAD.DatabaseServices.Ray: a construction line infinite one way.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Ray : Entity
    {
        public Ray() { }
    }
}
