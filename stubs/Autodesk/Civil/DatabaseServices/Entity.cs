// Stand-in for Autodesk.Civil.DatabaseServices.Entity: the base of the civil drawing objects (alignments,
// surfaces, survey figures); a drawing entity like any other.
namespace Autodesk.Civil.DatabaseServices
{
    public abstract class Entity : Autodesk.AutoCAD.DatabaseServices.Entity
    {
    }
}
