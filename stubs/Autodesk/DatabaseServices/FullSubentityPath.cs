// Stand-in for Autodesk.AutoCAD.DatabaseServices.FullSubentityPath: the path of object ids (outermost block
// reference first) to an entity or sub-entity.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct FullSubentityPath
    {
        private readonly ObjectId[] ids;

        public FullSubentityPath(ObjectId[] objectIds) { ids = objectIds ?? new ObjectId[0]; }

        public ObjectId[] GetObjectIds() => (ObjectId[])(ids ?? new ObjectId[0]).Clone();
    }
}
