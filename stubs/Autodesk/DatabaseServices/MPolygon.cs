// Stand-in for Autodesk.AutoCAD.DatabaseServices.MPolygon: a polygon entity of loops (064 keeps a sheet's clip shape
// as one; it is never drawn).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MPolygon : Entity
    {
    }
}
