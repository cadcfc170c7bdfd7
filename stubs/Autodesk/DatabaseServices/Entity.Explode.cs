// Stand-in for Autodesk.AutoCAD.DatabaseServices.Entity (continued): Explode, which breaks an entity into simpler
// ones; an entity that cannot be broken up throws eNotApplicable, as the host does (block references override it).
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class Entity
    {
        public virtual void Explode(DBObjectCollection entitySet) =>
            throw new Exception(ErrorStatus.NotApplicable, "eNotApplicable");
    }
}
