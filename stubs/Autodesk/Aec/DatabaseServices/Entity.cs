// Stand-in for Autodesk.Aec.DatabaseServices.Entity: the base of the architectural entities, and of the civil ones
// (Autodesk.Civil.DatabaseServices.Entity, which measure along their plan curve); a drawing entity like any other.
namespace Autodesk.Aec.DatabaseServices
{
    public abstract class Entity : Autodesk.AutoCAD.DatabaseServices.Curve
    {
        /// <summary>The name of the object's kind, as the host shows it.</summary>
        [AutodeskHost.HostTransient] public virtual string DisplayName => GetType().Name;
        /// <summary>The object's plan curve; null for objects that have none.</summary>
        [AutodeskHost.HostTransient] public virtual Autodesk.AutoCAD.DatabaseServices.Curve BaseCurve => null;
    }
}
