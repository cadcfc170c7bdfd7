// Stand-in for Autodesk.AutoCAD.Interop.Common.AcWindowState: the state of the host's application window (COM).
namespace Autodesk.AutoCAD.Interop.Common
{
    public enum AcWindowState
    {
        acNorm = 1,
        acMin = 2,
        acMax = 3,
    }
}
