// Stand-in for Autodesk.AutoCAD.ApplicationServices.Core.Application's modeless WPF windows: the host shows the
// window beside the drawing and returns at once. (WPF does not run under Mono: a plug-in's window can't be made.)
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static void ShowModelessWindow(System.Windows.Window window) => window.Show();

        public static void ShowModelessWindow(System.Windows.Window owner, System.Windows.Window window, bool persistSizeAndPosition)
        {
            if (owner != null) window.Owner = owner;
            window.Show();
        }

        /// <summary>Shows the window modally; its dialog result.</summary>
        public static bool? ShowModalWindow(System.Windows.Window window) => window.ShowDialog();
    }
}
