// Stand-in for Autodesk.AutoCAD.DatabaseServices.Entity (continued): the geometric extents (the box the entity
// fills; an entity with none throws, as the host does).
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class Entity
    {
        [AutodeskHost.HostTransient]
        public Extents3d GeometricExtents => Bounds ?? throw new Exception(ErrorStatus.InvalidExtents, "eInvalidExtents");
    }
}
