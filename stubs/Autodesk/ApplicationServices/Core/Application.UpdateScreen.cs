// Stand-in for Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen: the stand-in has no screen to
// redraw, so there is nothing to do.
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static void UpdateScreen() { }
    }
}
