// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectEventArgs / ObjectEventHandler: an object of a drawing changed.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ObjectEventArgs : System.EventArgs
    {
        public ObjectEventArgs(DBObject obj) { DBObject = obj; }
        public DBObject DBObject { get; }
    }

    public delegate void ObjectEventHandler(object sender, ObjectEventArgs e);
}
