// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): DeepCloneObjects, which copies entities of
// this drawing (with their extended data) into a block of the same drawing; the mapping gets each original and its copy.
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public void DeepCloneObjects(ObjectIdCollection objectIds, ObjectId owner, IdMapping idMap, bool deferXlation)
        {
            var block = owner.Target as BlockTableRecord ?? throw new Exception(ErrorStatus.InvalidInput, "eInvalidInput: not a block");
            foreach (ObjectId id in objectIds)
            {
                var entity = id.Target as Entity ?? throw new Exception(ErrorStatus.InvalidInput, "eInvalidInput: not an entity");
                idMap.Add(new IdPair(id, block.AppendEntity((Entity)entity.Clone()), true));
            }
        }
    }
}
