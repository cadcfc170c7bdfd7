// Stand-in for Autodesk.AutoCAD.DatabaseServices.OpenMode: how a transaction opens an object.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode
    {
        ForRead = 0,
        ForWrite = 1,
        ForNotify = 2,
    }
}
