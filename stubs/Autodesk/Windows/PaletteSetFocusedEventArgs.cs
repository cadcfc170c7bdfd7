// Stand-in for Autodesk.AutoCAD.Windows.PaletteSetFocusedEventArgs: a palette set got the focus.
namespace Autodesk.AutoCAD.Windows
{
    public class PaletteSetFocusedEventArgs : System.EventArgs { }
}
