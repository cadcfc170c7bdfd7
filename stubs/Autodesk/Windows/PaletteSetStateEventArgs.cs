// Stand-in for Autodesk.AutoCAD.Windows.PaletteSetStateEventArgs: a palette set was shown or hidden.
namespace Autodesk.AutoCAD.Windows
{
    public class PaletteSetStateEventArgs : System.EventArgs
    {
        public PaletteSetStateEventArgs(StateEventIndex state) { NewState = state; }
        public StateEventIndex NewState { get; }
    }
}
