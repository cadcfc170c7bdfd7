// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentLockMode: the kinds of document lock.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public enum DocumentLockMode
    {
        NotLocked = 0,
        AutoWrite = 1,
        ExclusiveWrite = 2,
        ProtectedAutoWrite = 4,
        Read = 8,
        Write = 16,
    }
}
