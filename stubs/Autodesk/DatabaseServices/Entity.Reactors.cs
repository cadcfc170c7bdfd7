// Stand-in for the Autodesk.AutoCAD.DatabaseServices.Entity members about what an entity belongs to and how it is
// shown: its persistent reactors (the groups of the drawing that hold it), the transform of a nested entity (the
// stand-in hands out top-level entities only: the identity) and Draw (the stand-in has no display to refresh).
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class Entity
    {
        public ObjectIdCollection GetPersistentReactorIds()
        {
            var ids = new ObjectIdCollection();
            var groups = database?.GroupDictionaryId.Target as DBDictionary;
            if (groups == null) return ids;
            foreach (var entry in groups)
            {
                if (entry.Value.Target is Group group && !group.IsErased && group.Has(ObjectId)) ids.Add(group.ObjectId);
            }
            return ids;
        }

        public Matrix3d CompoundObjectTransform => Matrix3d.Identity;

        public void Draw() { }
    }
}
