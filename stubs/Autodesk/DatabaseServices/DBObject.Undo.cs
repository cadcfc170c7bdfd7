// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBObject.IsUndoing: whether the object is being changed by an
// undo. The stand-in has no undo: no object ever is.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class DBObject
    {
        public bool IsUndoing => false;
    }
}
