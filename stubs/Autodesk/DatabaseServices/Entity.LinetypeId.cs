// Stand-in for Autodesk.AutoCAD.DatabaseServices.Entity (continued): the entity's linetype by record id (the
// stand-in keeps the name, Linetype; ByLayer and ByBlock have no record and give the null id).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class Entity
    {
        [AutodeskHost.HostTransient]
        public ObjectId LinetypeId
        {
            get
            {
                var db = Database ?? HostApplicationServices.WorkingDatabase;
                var table = db?.LinetypeTableId.Target as LinetypeTable;
                return table != null && table.Has(Linetype) ? table[Linetype] : ObjectId.Null;
            }
            set
            {
                if (value.Target is LinetypeTableRecord record) Linetype = record.Name;
                else throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            }
        }
    }
}
