// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database.ObjectErased: raised when an object of the drawing is
// erased or unerased (DBObject.Erase).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public event ObjectErasedEventHandler ObjectErased;

        internal void RaiseObjectErased(DBObject obj, bool erased) => ObjectErased?.Invoke(this, new ObjectErasedEventArgs(obj, erased));
    }
}
