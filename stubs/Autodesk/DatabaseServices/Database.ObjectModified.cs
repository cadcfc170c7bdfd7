// Stand-in for the Autodesk.AutoCAD.DatabaseServices.Database events about changed objects: ObjectOpenedForModify
// (an object opened for write in a transaction) and ObjectModified (each object the outermost transaction
// changed, when it commits).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public event ObjectEventHandler ObjectOpenedForModify;
        public event ObjectEventHandler ObjectModified;

        internal void RaiseObjectOpenedForModify(DBObject obj) => ObjectOpenedForModify?.Invoke(this, new ObjectEventArgs(obj));
        internal void RaiseObjectModified(DBObject obj) => ObjectModified?.Invoke(this, new ObjectEventArgs(obj));
    }
}
