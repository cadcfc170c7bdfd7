// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectErasedEventArgs: the object erased (or unerased) in a
// drawing, raised by Database.ObjectErased.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ObjectErasedEventArgs : System.EventArgs
    {
        public ObjectErasedEventArgs(DBObject obj, bool erased) { DBObject = obj; Erased = erased; }
        public DBObject DBObject { get; }
        public bool Erased { get; }
    }
}
