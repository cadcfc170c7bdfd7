// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockTableRecord (continued): the block references that insert this
// block, anywhere in the drawing (the stand-in's references are always direct).
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed partial class BlockTableRecord
    {
        public ObjectIdCollection GetBlockReferenceIds(bool directOnly, bool forceValidity)
        {
            var ids = new ObjectIdCollection();
            if (database == null) return ids;
            foreach (var r in database.objects.Values.OfType<BlockReference>().Where(r => !r.erased && r.BlockTableRecord.Target == this))
                ids.Add(r.ObjectId);
            return ids;
        }
    }
}
