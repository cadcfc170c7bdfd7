// Stand-in for Autodesk.AutoCAD.ApplicationServices.Application (continued): the host's COM preferences object.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        public static object Preferences { get; } = new Autodesk.AutoCAD.Interop.AcadPreferences();
    }
}
