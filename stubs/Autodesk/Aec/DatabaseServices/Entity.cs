// Stand-in for Autodesk.Aec.DatabaseServices.Entity: the base of the architectural entities; a drawing entity
// like any other.
namespace Autodesk.Aec.DatabaseServices
{
    public abstract class Entity : Autodesk.AutoCAD.DatabaseServices.Entity
    {
    }
}
