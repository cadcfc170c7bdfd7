// Stand-in for Autodesk.AutoCAD.Windows.StatusBar: the host window's status bar; the stand-in has no window to
// repaint, so an update only has to be asked for.
namespace Autodesk.AutoCAD.Windows
{
    public class StatusBar
    {
        internal StatusBar() { }
        public void Update() { }
    }
}
