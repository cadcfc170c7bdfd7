// Stand-in for Autodesk.AutoCAD.EditorInput.PromptForEntityEndingEventArgs: raised by Editor.GetEntity when an
// entity has been picked, before the prompt returns; a handler may put another object in the pick's place.
namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptForEntityEndingEventArgs : System.EventArgs
    {
        internal PromptForEntityEndingEventArgs(PromptEntityResult result) { Result = result; }
        public PromptEntityResult Result { get; private set; }

        public void ReplaceSelectedObject(SelectedObject newValue) =>
            Result = new PromptEntityResult(Result.Status, Result.StringResult, newValue.ObjectId);
    }
}
