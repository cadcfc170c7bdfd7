// Stand-in for Autodesk.AutoCAD.ApplicationServices.Core.Application's modeless WPF windows: the host shows the
// window beside the drawing and returns at once. (WPF does not run under Mono: a plug-in's window can't be made.)
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static void ShowModelessWindow(System.Windows.Window window) => window.Show();
    }
}
