// Stand-in for Autodesk.AutoCAD.EditorInput.PromptForEntityEndingEventHandler: the handler of Editor.PromptForEntityEnding.
namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void PromptForEntityEndingEventHandler(object sender, PromptForEntityEndingEventArgs e);
}
