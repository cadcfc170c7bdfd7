// Stand-in for Autodesk.AutoCAD.DatabaseServices.XrefOperation: the external-reference sub-commands.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum XrefOperation
    {
        Attach = 0,
        Bind = 1,
        Detach = 2,
        Overlay = 3,
        Path = 4,
        Resolve = 5,
        Unload = 6,
        Reload = 7,
    }
}
