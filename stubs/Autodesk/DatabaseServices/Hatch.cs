// Stand-in for Autodesk.AutoCAD.DatabaseServices.Hatch: a filled area bounded by loops of other entities.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Hatch : Entity
    {
        public Hatch() { }
    }
}
