// Stand-in for Autodesk.AutoCAD.ApplicationServices.Application's modeless WPF windows (as on Core.Application).
namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        public static void ShowModelessWindow(System.Windows.Window window) => Core.Application.ShowModelessWindow(window);
    }
}
