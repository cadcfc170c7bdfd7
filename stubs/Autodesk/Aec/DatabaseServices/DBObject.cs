// Stand-in for Autodesk.Aec.DatabaseServices.DBObject: the base of the architectural objects; a drawing object
// like any other.
namespace Autodesk.Aec.DatabaseServices
{
    public abstract class DBObject : Autodesk.AutoCAD.DatabaseServices.DBObject
    {
    }
}
