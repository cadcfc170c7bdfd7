// Stand-in for Autodesk.AutoCAD.EditorInput.Editor.SwitchToPaperSpace / SwitchToModelSpace: the drawing's
// TILEMODE header value (0 in a paper space layout, 1 in model space).
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public void SwitchToPaperSpace() => Document.Database.SetHeaderValue("TILEMODE", "0");
        public void SwitchToModelSpace() => Document.Database.SetHeaderValue("TILEMODE", "1");
    }
}
