// Stand-in for Autodesk.AutoCAD.Windows.PaletteSetMoveEventArgs: a palette set was moved.
namespace Autodesk.AutoCAD.Windows
{
    public class PaletteSetMoveEventArgs : System.EventArgs
    {
        public PaletteSetMoveEventArgs(int x, int y) { X = x; Y = y; }
        public int X { get; }
        public int Y { get; }
    }
}
