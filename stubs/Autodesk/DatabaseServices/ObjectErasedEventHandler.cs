// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectErasedEventHandler: handler of Database.ObjectErased.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public delegate void ObjectErasedEventHandler(object sender, ObjectErasedEventArgs e);
}
