// Stand-in for Autodesk.AutoCAD.DatabaseServices.FileOpenMode: how Database.ReadDwgFile shares the file (the
// stand-in reads the whole drawing at once, so the file is never held open).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum FileOpenMode
    {
        OpenTryForReadShare = 1,
        OpenForReadAndReadShare = 2,
        OpenForReadAndWriteNoShare = 3,
        OpenForReadAndAllShare = 4,
    }
}
